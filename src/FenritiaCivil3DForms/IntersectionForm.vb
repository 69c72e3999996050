' Collects the settings for curb returns at the intersection of two alignments in a Civil 3D site:
' a primary and a secondary alignment with their profiles and, for up to four corners, a radius
' plus a width and a slope or elevation for each side. Selection changes pass from site to
' alignments to profiles. Each profile change reloads curb-return parameters stored as Xrecords in
' a drawing dictionary and recomputes the base elevations shown in the side controls. Four
' per-corner parameter objects are the shared state: text box and SlopeElevationControl edits are
' copied into them through shared helper methods, and the Pick button fills them from points
' clicked in the drawing. On OK the checked corners' radii are validated, the alignments and
' profiles are captured, and the checked corners' parameter objects are exposed for the caller to
' read after the dialog closes.
Imports System.ComponentModel
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Interop

Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand
Imports Fenritia.Civil3D.Controls

Public Class IntersectionForm
    ''' <summary>
    ''' Assigned only when OK is accepted, so the read-only properties below return Nothing until
    ''' then.
    ''' </summary>
    Private m_PrimaryAlignment As AeccAlignment
    Private m_PrimaryProfile As AeccProfile
    Private m_SecondaryAlignment As AeccAlignment
    Private m_SecondaryProfile As AeccProfile
    Private m_AeccApp As AeccApplication
    ''' <summary>
    ''' One parameter object per corner. The Load handler gives the upper pair the primary
    ''' alignment's left side and the lower pair its right side; the left pair gets the secondary
    ''' alignment's left side. LoadExistingCurbReturns can replace these objects with ones read from
    ''' the drawing.
    ''' </summary>
    Private m_UpperLeft As CurbReturn.CurbReturnParameters
    Private m_UpperRight As CurbReturn.CurbReturnParameters
    Private m_LowerLeft As CurbReturn.CurbReturnParameters
    Private m_LowerRight As CurbReturn.CurbReturnParameters

    ''' <summary>
    ''' Built on OK from the checked corners, in upper-left, upper-right, lower-left, lower-right
    ''' order; Nothing until then.
    ''' </summary>
    Private m_Selected As Array

    ''' <summary>
    ''' While this is True, RadiusChanged ignores radius edits.
    ''' </summary>
    Private m_bSetting As Boolean

    ''' <summary>
    ''' A caller may set the application before the form loads; the Load handler fetches one only
    ''' when this is still Nothing.
    ''' </summary>
    <Browsable(False)> Public Property Application() As Object
        Get
            Return m_AeccApp
        End Get
        Set(ByVal value As Object)
            m_AeccApp = value
        End Set
    End Property
    <Browsable(False)> Public ReadOnly Property PrimaryAlignment() As Object
        Get
            Return m_PrimaryAlignment
        End Get
    End Property
    <Browsable(False)> Public ReadOnly Property PrimaryProfile() As Object
        Get
            Return m_PrimaryProfile
        End Get
    End Property
    <Browsable(False)> Public ReadOnly Property SecondaryAlignment() As Object
        Get
            Return m_SecondaryAlignment
        End Get
    End Property
    <Browsable(False)> Public ReadOnly Property SecondaryProfile() As Object
        Get
            Return m_SecondaryProfile
        End Get
    End Property
    ''' <summary>
    ''' Holds zero to four parameter objects. OK with no corner checked passes the radius test and
    ''' gives an empty array.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property SelectedCurbReturns() As Array
        Get
            Return m_Selected
        End Get
    End Property

    ''' <summary>
    ''' The form is hidden while its combos are filled and the selection handlers run, then shown
    ''' and activated at the end. The four parameter objects are created here with their corner
    ''' locations, before any handler can write to them.
    ''' </summary>
    Private Sub IntersectionForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        'Set form variables
        Me.Hide()

        'Set m_AeccApp (AutoCAD+Civil3D Application object)
        If IsNothing(m_AeccApp) Then
            m_AeccApp = Utilities.GetAeccApplication()
        End If

        'Set member variables
        m_bSetting = False
        m_UpperLeft = New CurbReturn.CurbReturnParameters
        m_UpperLeft.Location = CurbReturn.CurbReturnEnum.MainLeftSecondaryLeft
        m_UpperRight = New CurbReturn.CurbReturnParameters
        m_UpperRight.Location = CurbReturn.CurbReturnEnum.MainLeftSecondaryRight
        m_LowerLeft = New CurbReturn.CurbReturnParameters
        m_LowerLeft.Location = CurbReturn.CurbReturnEnum.MainRightSecondaryLeft
        m_LowerRight = New CurbReturn.CurbReturnParameters
        m_LowerRight.Location = CurbReturn.CurbReturnEnum.MainRightSecondaryRight

        Me.Alignment1Combo.FilterList.Add("Curb Return*")
        Me.Alignment2Combo.FilterList.Add("Curb Return*")

        ' The site combo's items are read right after it gets the active document. With at least
        ' one site, the first is selected, and SiteCombo_SelectedIndexChanged passes it on to the
        ' alignment combos.
        Me.SiteCombo.Document = m_AeccApp.ActiveDocument
        If Me.SiteCombo.Items.Count > 0 Then
            Me.SiteCombo.SelectedItem = Me.SiteCombo.Items(0)
        Else
            ' With no site nothing is selected, so the alignment and profile combos are never
            ' pointed at a site.
            MsgBox("Error: No sites defined in the current drawing.")
        End If

        Me.SiteCombo.Focus()
        Me.Focus()

        Me.Show()
        Activate()

    End Sub

    ''' <summary>
    ''' Both alignment combos get the same site. The first two alignments become primary and
    ''' secondary by default, so ValidData's distinct-alignment test can pass; a site with fewer
    ''' than two leaves them unset.
    ''' </summary>
    Private Sub SiteCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SiteCombo.SelectedIndexChanged
        Me.Alignment1Combo.CurrentSite = Me.SiteCombo.SelectedItem
        Me.Alignment2Combo.CurrentSite = Me.SiteCombo.SelectedItem

        If Me.Alignment1Combo.Items.Count > 1 Then
            Me.Alignment1Combo.SelectedItem = Me.Alignment1Combo.Items(0)
            Me.Alignment2Combo.SelectedItem = Me.Alignment2Combo.Items(1)
        Else
            MsgBox("Error: There must be at least two alignments defined in the selected site.")
        End If

        Me.OKButton.Enabled = ValidData()
    End Sub

    ''' <summary>
    ''' Points the profile combo at the new alignment and picks its first profile. When that
    ''' selection changes, Profile1Combo_SelectedIndexChanged reloads the stored curb returns for
    ''' the new pair.
    ''' </summary>
    Private Sub Alignment1Combo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Alignment1Combo.SelectedIndexChanged
        Me.Profile1Combo.Alignment = Me.Alignment1Combo.SelectedItem

        If Me.Profile1Combo.Items.Count > 0 Then
            Me.Profile1Combo.SelectedItem = Me.Profile1Combo.Items(0)
        End If

        Me.OKButton.Enabled = ValidData()

    End Sub

    ''' <summary>
    ''' Same as for the primary side, but this handler updates both OK and Pick through
    ''' ActivateButtons.
    ''' </summary>
    Private Sub Alignment2Combo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Alignment2Combo.SelectedIndexChanged
        Me.Profile2Combo.Alignment = Me.Alignment2Combo.SelectedItem

        If Me.Profile2Combo.Items.Count > 0 Then
            Me.Profile2Combo.SelectedItem = Me.Profile2Combo.Items(0)
        End If
        ActivateButtons(ValidData())
    End Sub

    ''' <summary>
    ''' Stored curb returns are reloaded before base elevations are recomputed. That order makes the
    ''' elevations use the parameters just loaded, or the defaults when none are stored.
    ''' </summary>
    Private Sub Profile1Combo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Profile1Combo.SelectedIndexChanged
        LoadExistingCurbReturns()
        SetBaseElevations()
        ActivateButtons(ValidData())
    End Sub

    Private Sub Profile2Combo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Profile2Combo.SelectedIndexChanged
        LoadExistingCurbReturns()
        SetBaseElevations()
        ActivateButtons(ValidData())
    End Sub

    ''' <summary>
    ''' Validates the checked corners, captures the current selections and the checked corners'
    ''' parameters, then closes with DialogResult OK.
    ''' </summary>
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        ' Only the radius boxes of checked corners are read. Text that is not a number counts as
        ' no radius and shows the message.
        Dim radius As Double
        ' The radius boxes are only validated here. Each parameter object's Radius was already set
        ' by RadiusChanged, the pick loop or LoadExistingCurbReturns. Example: upper left checked
        ' with text "0" stops here; upper left unchecked with text "abc" does not.
        If (UpperLeftCheck.Checked AndAlso (Not System.Double.TryParse(UpperLeftRadius.Text, radius) OrElse radius <= 0)) _
            OrElse (UpperRightCheck.Checked AndAlso (Not System.Double.TryParse(UpperRightRadius.Text, radius) OrElse radius <= 0)) _
            OrElse (LowerLeftCheck.Checked AndAlso (Not System.Double.TryParse(LowerLeftRadius.Text, radius) OrElse radius <= 0)) _
            OrElse (LowerRightCheck.Checked AndAlso (Not System.Double.TryParse(LowerRightRadius.Text, radius) OrElse radius <= 0)) Then
            MsgBox("Error: You must set a radius greater than zero for all selected curb returns.")
            Exit Sub
        End If

        ' These fields keep the selections as they were at OK.
        m_PrimaryAlignment = Alignment1Combo.SelectedItem
        m_PrimaryProfile = Profile1Combo.SelectedItem
        m_SecondaryAlignment = Alignment2Combo.SelectedItem
        m_SecondaryProfile = Profile2Combo.SelectedItem

        ' Corners are added in a fixed order. With upper right and lower left checked, the array
        ' holds m_UpperRight, then m_LowerLeft.
        Dim alist As New ArrayList
        If UpperLeftCheck.Checked Then
            alist.Add(m_UpperLeft)
        End If

        If UpperRightCheck.Checked Then
            alist.Add(m_UpperRight)
        End If

        If LowerLeftCheck.Checked Then
            alist.Add(m_LowerLeft)
        End If

        If LowerRightCheck.Checked Then
            alist.Add(m_LowerRight)
        End If

        m_Selected = alist.ToArray

        ' DialogResult is set before Close so a caller showing the dialog modally sees OK. Cancel
        ' below leaves m_Selected and the alignment fields as they were.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Sets corners by clicking in the drawing. The signs of each point's offsets from the two
    ''' alignments choose a corner, then a radius is entered for that corner.
    ''' </summary>
    Private Sub PickButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PickButton.Click
        ' The form is hidden so the AutoCAD editor can take point input, and it is shown again
        ' after the loop.
        Me.Hide()

        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
        Dim pdo As PromptDoubleOptions
        Dim pdr As PromptDoubleResult
        Dim ppr As PromptPointResult
        Dim ppo As PromptPointOptions
        Dim station As Double
        Dim primaryOffset As Double
        Dim secondaryOffset As Double

        ppo = New PromptPointOptions(vbCrLf & "Click a point to select the nearest curb return: ")
        ' AllowNone lets Enter end input. Any status other than OK, including Cancel, leaves the
        ' While loop.
        ppo.AllowNone = True

        pdo = New PromptDoubleOptions(vbCrLf & "Enter a radius: ")

        ' All corners are unchecked first, so after picking, the checked corners are the ones
        ' clicked in this session, less any that SetBaseElevations unchecks afterwards.
        SetCheckBoxes(False)

        'Prompt For X/Y and for the Radius
        ppr = ed.GetPoint(ppo)
        While ppr.Status = PromptStatus.OK

            ' Only the offsets from the primary and the secondary alignment are kept; the station
            ' is ignored.
            Alignment1Combo.SelectedItem.StationOffsetEx(ppr.Value.X, ppr.Value.Y, 0.001, station, primaryOffset)
            Alignment2Combo.SelectedItem.StationOffsetEx(ppr.Value.X, ppr.Value.Y, 0.001, station, secondaryOffset)
            ' An offset of exactly zero puts the point on that alignment, which gives no side.
            ' Such a point is rejected and the next point is asked for.
            If secondaryOffset = 0 Or primaryOffset = 0 Then
                MsgBox("Error: Invalid point")
            Else
                ' The radius prompt repeats until it returns OK, so the chosen corner gets a
                ' value.
                Do
                    pdr = ed.GetDouble(pdo)
                Loop While pdr.Status <> PromptStatus.OK

                ' The signs of the two offsets choose the corner: both negative is upper left, a
                ' negative primary offset only upper right, a negative secondary offset only lower
                ' left, otherwise lower right.
                If primaryOffset < 0 Then
                    ' Example: a primary offset of -5 and a secondary offset of 3 select upper
                    ' right, the MainLeftSecondaryRight corner.
                    If secondaryOffset < 0 Then
                        UpperLeftCheck.Checked = True
                        ' The radius goes both into the box, as text, and into the parameters,
                        ' because setting Text does not run RadiusChanged.
                        UpperLeftRadius.Text = pdr.Value
                        m_UpperLeft.Radius = pdr.Value
                    Else
                        UpperRightCheck.Checked = True
                        UpperRightRadius.Text = pdr.Value
                        m_UpperRight.Radius = pdr.Value
                    End If
                Else
                    If secondaryOffset < 0 Then
                        LowerLeftCheck.Checked = True
                        LowerLeftRadius.Text = pdr.Value
                        m_LowerLeft.Radius = pdr.Value
                    Else
                        LowerRightCheck.Checked = True
                        LowerRightRadius.Text = pdr.Value
                        m_LowerRight.Radius = pdr.Value
                    End If
                End If
            End If

            ppr = ed.GetPoint(ppo)
        End While


        ' Base elevations are recomputed for every corner with the new radii; a corner whose curve
        ' cannot be computed is unchecked.
        SetBaseElevations()

        Me.Show()

    End Sub

    ''' <summary>
    ''' This handler also runs when code changes Checked, so SetCheckBoxes and the load and pick
    ''' code enable or disable the panels too.
    ''' </summary>
    Private Sub UpperLeftCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpperLeftCheck.CheckedChanged
        UpperLeftPanel.Enabled = UpperLeftCheck.Checked
    End Sub

    Private Sub UpperRightCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpperRightCheck.CheckedChanged
        UpperRightPanel.Enabled = UpperRightCheck.Checked
    End Sub

    Private Sub LowerLeftCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LowerLeftCheck.CheckedChanged
        LowerLeftPanel.Enabled = LowerLeftCheck.Checked
    End Sub

    Private Sub LowerRightCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LowerRightCheck.CheckedChanged
        LowerRightPanel.Enabled = LowerRightCheck.Checked
    End Sub

    ''' <summary>
    ''' Radius text is taken when the box loses focus, not on each keystroke.
    ''' </summary>
    Private Sub UpperLeftRadius_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpperLeftRadius.Leave
        RadiusChanged(UpperLeftPrimarySlopeElev, UpperLeftSecondarySlopeElev, m_UpperLeft, UpperLeftRadius)
    End Sub

    ''' <summary>
    ''' Primary-side controls pass True and secondary-side controls pass False, so one set of
    ''' helpers writes either side's fields of a corner's parameters. The same pattern repeats for
    ''' every corner below.
    ''' </summary>
    Private Sub UpperLeftPrimarySlopeElev_ElevationChanged(ByVal NewValue As Double) Handles UpperLeftPrimarySlopeElev.ElevationChanged
        ElevationChanged(m_UpperLeft, UpperLeftPrimarySlopeElev, True)
    End Sub

    Private Sub UpperLeftPrimarySlopeElev_SlopeChanged(ByVal NewValue As Double) Handles UpperLeftPrimarySlopeElev.SlopeChanged
        SlopeChanged(m_UpperLeft, UpperLeftPrimarySlopeElev, True)
    End Sub

    Private Sub UpperLeftPrimarySlopeElev_MethodChanged(ByVal NewValue As Integer) Handles UpperLeftPrimarySlopeElev.MethodChanged
        MethodChanged(m_UpperLeft, UpperLeftPrimarySlopeElev, True)
    End Sub

    Private Sub UpperLeftPrimarySlopeElev_DistanceChanged(ByVal NewValue As Double) Handles UpperLeftPrimarySlopeElev.DistanceChanged
        DistanceChanged(m_UpperLeft, UpperLeftPrimarySlopeElev, True)
    End Sub

    Private Sub UpperLeftSecondarySlopeElev_ElevationChanged(ByVal NewValue As Double) Handles UpperLeftSecondarySlopeElev.ElevationChanged
        ElevationChanged(m_UpperLeft, UpperLeftSecondarySlopeElev, False)
    End Sub

    Private Sub UpperLeftSecondarySlopeElev_SlopeChanged(ByVal NewValue As Double) Handles UpperLeftSecondarySlopeElev.SlopeChanged
        SlopeChanged(m_UpperLeft, UpperLeftSecondarySlopeElev, False)
    End Sub

    Private Sub UpperLeftSecondarySlopeElev_MethodChanged(ByVal NewValue As Integer) Handles UpperLeftSecondarySlopeElev.MethodChanged
        MethodChanged(m_UpperLeft, UpperLeftSecondarySlopeElev, False)
    End Sub

    Private Sub UpperLeftSecondarySlopeElev_DistanceChanged(ByVal NewValue As Double) Handles UpperLeftSecondarySlopeElev.DistanceChanged
        DistanceChanged(m_UpperLeft, UpperLeftSecondarySlopeElev, False)
    End Sub

    Private Sub UpperRightRadius_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpperRightRadius.Leave
        RadiusChanged(UpperRightPrimarySlopeElev, UpperRightSecondarySlopeElev, m_UpperRight, UpperRightRadius)
    End Sub

    Private Sub UpperRightPrimarySlopeElev_ElevationChanged(ByVal NewValue As Double) Handles UpperRightPrimarySlopeElev.ElevationChanged
        ElevationChanged(m_UpperRight, UpperRightPrimarySlopeElev, True)
    End Sub

    Private Sub UpperRightPrimarySlopeElev_SlopeChanged(ByVal NewValue As Double) Handles UpperRightPrimarySlopeElev.SlopeChanged
        SlopeChanged(m_UpperRight, UpperRightPrimarySlopeElev, True)
    End Sub

    Private Sub UpperRightPrimarySlopeElev_MethodChanged(ByVal NewValue As Integer) Handles UpperRightPrimarySlopeElev.MethodChanged
        MethodChanged(m_UpperRight, UpperRightPrimarySlopeElev, True)
    End Sub

    Private Sub UpperRightPrimarySlopeElev_DistanceChanged(ByVal NewValue As Double) Handles UpperRightPrimarySlopeElev.DistanceChanged
        DistanceChanged(m_UpperRight, UpperRightPrimarySlopeElev, True)
    End Sub

    Private Sub UpperRightSecondarySlopeElev_ElevationChanged(ByVal NewValue As Double) Handles UpperRightSecondarySlopeElev.ElevationChanged
        ElevationChanged(m_UpperRight, UpperRightSecondarySlopeElev, False)
    End Sub

    Private Sub UpperRightSecondarySlopeElev_SlopeChanged(ByVal NewValue As Double) Handles UpperRightSecondarySlopeElev.SlopeChanged
        SlopeChanged(m_UpperRight, UpperRightSecondarySlopeElev, False)
    End Sub

    Private Sub UpperRightSecondarySlopeElev_MethodChanged(ByVal NewValue As Integer) Handles UpperRightSecondarySlopeElev.MethodChanged
        MethodChanged(m_UpperRight, UpperRightSecondarySlopeElev, False)
    End Sub

    Private Sub UpperRightSecondarySlopeElev_DistanceChanged(ByVal NewValue As Double) Handles UpperRightSecondarySlopeElev.DistanceChanged
        DistanceChanged(m_UpperRight, UpperRightSecondarySlopeElev, False)
    End Sub

    Private Sub LowerLeftRadius_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles LowerLeftRadius.Leave
        RadiusChanged(LowerLeftPrimarySlopeElev, LowerLeftSecondarySlopeElev, m_LowerLeft, LowerLeftRadius)
    End Sub

    Private Sub LowerLeftPrimarySlopeElev_ElevationChanged(ByVal NewValue As Double) Handles LowerLeftPrimarySlopeElev.ElevationChanged
        ElevationChanged(m_LowerLeft, LowerLeftPrimarySlopeElev, True)
    End Sub

    Private Sub LowerLeftPrimarySlopeElev_SlopeChanged(ByVal NewValue As Double) Handles LowerLeftPrimarySlopeElev.SlopeChanged
        SlopeChanged(m_LowerLeft, LowerLeftPrimarySlopeElev, True)
    End Sub

    Private Sub LowerLeftPrimarySlopeElev_MethodChanged(ByVal NewValue As Integer) Handles LowerLeftPrimarySlopeElev.MethodChanged
        MethodChanged(m_LowerLeft, LowerLeftPrimarySlopeElev, True)
    End Sub

    Private Sub LowerLeftPrimarySlopeElev_DistanceChanged(ByVal NewValue As Double) Handles LowerLeftPrimarySlopeElev.DistanceChanged
        DistanceChanged(m_LowerLeft, LowerLeftPrimarySlopeElev, True)
    End Sub

    Private Sub LowerLeftSecondarySlopeElev_ElevationChanged(ByVal NewValue As Double) Handles LowerLeftSecondarySlopeElev.ElevationChanged
        ElevationChanged(m_LowerLeft, LowerLeftSecondarySlopeElev, False)
    End Sub

    Private Sub LowerLeftSecondarySlopeElev_SlopeChanged(ByVal NewValue As Double) Handles LowerLeftSecondarySlopeElev.SlopeChanged
        SlopeChanged(m_LowerLeft, LowerLeftSecondarySlopeElev, False)
    End Sub

    Private Sub LowerLeftSecondarySlopeElev_MethodChanged(ByVal NewValue As Integer) Handles LowerLeftSecondarySlopeElev.MethodChanged
        MethodChanged(m_LowerLeft, LowerLeftSecondarySlopeElev, False)
    End Sub

    Private Sub LowerLeftSecondarySlopeElev_DistanceChanged(ByVal NewValue As Double) Handles LowerLeftSecondarySlopeElev.DistanceChanged
        DistanceChanged(m_LowerLeft, LowerLeftSecondarySlopeElev, False)
    End Sub

    Private Sub LowerRightRadius_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles LowerRightRadius.Leave
        RadiusChanged(LowerRightPrimarySlopeElev, LowerRightSecondarySlopeElev, m_LowerRight, LowerRightRadius)
    End Sub

    Private Sub LowerRightPrimarySlopeElev_ElevationChanged(ByVal NewValue As Double) Handles LowerRightPrimarySlopeElev.ElevationChanged
        ElevationChanged(m_LowerRight, LowerRightPrimarySlopeElev, True)
    End Sub

    Private Sub LowerRightPrimarySlopeElev_SlopeChanged(ByVal NewValue As Double) Handles LowerRightPrimarySlopeElev.SlopeChanged
        SlopeChanged(m_LowerRight, LowerRightPrimarySlopeElev, True)
    End Sub

    Private Sub LowerRightPrimarySlopeElev_MethodChanged(ByVal NewValue As Integer) Handles LowerRightPrimarySlopeElev.MethodChanged
        MethodChanged(m_LowerRight, LowerRightPrimarySlopeElev, True)
    End Sub

    Private Sub LowerRightPrimarySlopeElev_DistanceChanged(ByVal NewValue As Double) Handles LowerRightPrimarySlopeElev.DistanceChanged
        DistanceChanged(m_LowerRight, LowerRightPrimarySlopeElev, True)
    End Sub

    Private Sub LowerRightSecondarySlopeElev_ElevationChanged(ByVal NewValue As Double) Handles LowerRightSecondarySlopeElev.ElevationChanged
        ElevationChanged(m_LowerRight, LowerRightSecondarySlopeElev, False)
    End Sub

    Private Sub LowerRightSecondarySlopeElev_SlopeChanged(ByVal NewValue As Double) Handles LowerRightSecondarySlopeElev.SlopeChanged
        SlopeChanged(m_LowerRight, LowerRightSecondarySlopeElev, False)
    End Sub

    Private Sub LowerRightSecondarySlopeElev_MethodChanged(ByVal NewValue As Integer) Handles LowerRightSecondarySlopeElev.MethodChanged
        MethodChanged(m_LowerRight, LowerRightSecondarySlopeElev, False)
    End Sub

    Private Sub LowerRightSecondarySlopeElev_DistanceChanged(ByVal NewValue As Double) Handles LowerRightSecondarySlopeElev.DistanceChanged
        DistanceChanged(m_LowerRight, LowerRightSecondarySlopeElev, False)
    End Sub

    ''' <summary>
    ''' Applies one radius to all four corners, whether they are checked or not. A parse error or a
    ''' value of zero or less stops before any box changes.
    ''' </summary>
    Private Sub RadiusSetAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadiusSetAll.Click
        Dim radius As Double

        Try
            radius = Double.Parse(Me.RadiusAll.Text)
        Catch
            MsgBox("Invalid radius.  Please enter a number greater than zero.")
            Exit Sub
        End Try

        If radius <= 0 Then
            MsgBox("Invalid radius.  Please enter a number greater than zero.")
            Exit Sub
        End If
        ' Setting Text does not raise Leave, so RadiusChanged is called directly for each corner
        ' to store the radius and recompute that corner's base elevations.
        Me.UpperLeftRadius.Text = Me.RadiusAll.Text
        RadiusChanged(UpperLeftPrimarySlopeElev, UpperLeftSecondarySlopeElev, m_UpperLeft, UpperLeftRadius)
        Me.UpperRightRadius.Text = Me.RadiusAll.Text
        RadiusChanged(UpperRightPrimarySlopeElev, UpperRightSecondarySlopeElev, m_UpperRight, UpperRightRadius)
        Me.LowerLeftRadius.Text = Me.RadiusAll.Text
        RadiusChanged(LowerLeftPrimarySlopeElev, LowerLeftSecondarySlopeElev, m_LowerLeft, LowerLeftRadius)
        Me.LowerRightRadius.Text = Me.RadiusAll.Text
        RadiusChanged(LowerRightPrimarySlopeElev, LowerRightSecondarySlopeElev, m_LowerRight, LowerRightRadius)
    End Sub

    ''' <summary>
    ''' Any number is accepted here, including zero and negatives, unlike radius and width.
    ''' </summary>
    Private Sub CrossSlopeSetAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CrossSlopeSetAll.Click
        Dim slope As Double

        Try
            slope = Double.Parse(Me.SlopeAll.Text)
        Catch
            MsgBox("Invalid slope.")
            Exit Sub
        End Try

        ' For each of the eight side controls, the method is switched to BySlope and stored, then
        ' the slope is set and stored. MethodChanged copies the control's old slope, and the
        ' SlopeChanged call that follows overwrites it with the new one.
        Me.UpperLeftPrimarySlopeElev.Method = CurbReturn.ElevationMethodEnum.BySlope
        MethodChanged(m_UpperLeft, UpperLeftPrimarySlopeElev, True)
        UpperLeftPrimarySlopeElev.Slope = slope
        SlopeChanged(m_UpperLeft, UpperLeftPrimarySlopeElev, True)
        Me.UpperLeftSecondarySlopeElev.Method = CurbReturn.ElevationMethodEnum.BySlope
        MethodChanged(m_UpperLeft, UpperLeftSecondarySlopeElev, False)
        UpperLeftSecondarySlopeElev.Slope = slope
        SlopeChanged(m_UpperLeft, UpperLeftSecondarySlopeElev, False)


        Me.UpperRightPrimarySlopeElev.Method = CurbReturn.ElevationMethodEnum.BySlope
        MethodChanged(m_UpperRight, UpperRightPrimarySlopeElev, True)
        UpperRightPrimarySlopeElev.Slope = slope
        SlopeChanged(m_UpperRight, UpperRightPrimarySlopeElev, True)
        Me.UpperRightSecondarySlopeElev.Method = CurbReturn.ElevationMethodEnum.BySlope
        MethodChanged(m_UpperRight, UpperRightSecondarySlopeElev, False)
        UpperRightSecondarySlopeElev.Slope = slope
        SlopeChanged(m_UpperRight, UpperRightSecondarySlopeElev, False)


        Me.LowerLeftPrimarySlopeElev.Method = CurbReturn.ElevationMethodEnum.BySlope
        MethodChanged(m_LowerLeft, LowerLeftPrimarySlopeElev, True)
        LowerLeftPrimarySlopeElev.Slope = slope
        SlopeChanged(m_LowerLeft, LowerLeftPrimarySlopeElev, True)
        Me.LowerLeftSecondarySlopeElev.Method = CurbReturn.ElevationMethodEnum.BySlope
        MethodChanged(m_LowerLeft, LowerLeftSecondarySlopeElev, False)
        LowerLeftSecondarySlopeElev.Slope = slope
        SlopeChanged(m_LowerLeft, LowerLeftSecondarySlopeElev, False)


        Me.LowerRightPrimarySlopeElev.Method = CurbReturn.ElevationMethodEnum.BySlope
        MethodChanged(m_LowerRight, LowerRightPrimarySlopeElev, True)
        LowerRightPrimarySlopeElev.Slope = slope
        SlopeChanged(m_LowerRight, LowerRightPrimarySlopeElev, True)
        Me.LowerRightSecondarySlopeElev.Method = CurbReturn.ElevationMethodEnum.BySlope
        MethodChanged(m_LowerRight, LowerRightSecondarySlopeElev, False)
        LowerRightSecondarySlopeElev.Slope = slope
        SlopeChanged(m_LowerRight, LowerRightSecondarySlopeElev, False)

    End Sub

    ''' <summary>
    ''' The width must be greater than zero. SetWidths writes only the controls' Distance, so the
    ''' parameter widths follow only if the controls raise DistanceChanged.
    ''' </summary>
    Private Sub WidthSetAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WidthSetAll.Click
        Dim width As Double

        Try
            width = Double.Parse(Me.WidthAll.Text)
        Catch
            MsgBox("Invalid width.  Please enter a number greater than zero.")
            Exit Sub
        End Try

        If width <= 0 Then
            MsgBox("Invalid width.  Please enter a number greater than zero.")
            Exit Sub
        End If
        SetWidths(width)
    End Sub

    ''' <summary>
    ''' Shows at most two decimals, with no trailing zeros and no leading zero: 25.456 becomes
    ''' "25.46", 30 becomes "30" and 0.5 becomes ".5".
    ''' </summary>
    Private Function FormatText(ByVal val As Double) As String
        Return val.ToString("#.##")
    End Function

    ''' <summary>
    ''' Each box that changes state raises CheckedChanged, so the corner panels are enabled or
    ''' disabled to match.
    ''' </summary>
    Private Sub SetCheckBoxes(ByVal Checked As Boolean)
        UpperLeftCheck.Checked = Checked
        UpperRightCheck.Checked = Checked
        LowerLeftCheck.Checked = Checked
        LowerRightCheck.Checked = Checked
    End Sub

    ''' <summary>
    ''' A corner whose curve cannot be computed is unchecked, which also disables its panel. A
    ''' corner that succeeds keeps its check state and is not rechecked.
    ''' </summary>
    Private Sub SetBaseElevations()
        If Not SetBaseElevations(UpperLeftPrimarySlopeElev, UpperLeftSecondarySlopeElev, m_UpperLeft) Then
            UpperLeftCheck.Checked = False
        End If

        If Not SetBaseElevations(UpperRightPrimarySlopeElev, UpperRightSecondarySlopeElev, m_UpperRight) Then
            UpperRightCheck.Checked = False
        End If

        If Not SetBaseElevations(LowerLeftPrimarySlopeElev, LowerLeftSecondarySlopeElev, m_LowerLeft) Then
            LowerLeftCheck.Checked = False
        End If

        If Not SetBaseElevations(LowerRightPrimarySlopeElev, LowerRightSecondarySlopeElev, m_LowerRight) Then
            LowerRightCheck.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Computes the corner's curb return from the current alignment and profile selections and
    ''' gives each side control its base elevation. Returns False with both bases set to 0 when no
    ''' curve results, and returns False without changing the controls when anything throws.
    ''' </summary>
    Private Function SetBaseElevations(ByVal PrimaryCtrl As SlopeElevationControl, _
                                ByVal SecondaryCtrl As SlopeElevationControl, _
                                ByRef params As CurbReturn.CurbReturnParameters) As Boolean
        SetBaseElevations = True

        Try
            ' The roadways are built on each call from the combos, not from the fields captured on
            ' OK, so the result follows the current selection.
            Dim primaryRoadway As New CurbReturn.IntersectionRoadway
            primaryRoadway.Alignment = Alignment1Combo.SelectedItem
            primaryRoadway.Profile = Profile1Combo.SelectedItem

            Dim secondaryRoadway As New CurbReturn.IntersectionRoadway
            secondaryRoadway.Alignment = Alignment2Combo.SelectedItem
            secondaryRoadway.Profile = Profile2Combo.SelectedItem


            Dim cr As New CurbReturn
            cr.Compute(primaryRoadway, secondaryRoadway, params)

            ' No curve data means the two roadways gave no curb return for these parameters.
            If IsNothing(cr.CurveData) Then
                PrimaryCtrl.BaseElevation = 0
                SecondaryCtrl.BaseElevation = 0
                SetBaseElevations = False
            Else
                ' Each side's base is its roadway's centreline elevation at the curve's end; the
                ' control adds slope x width to it.
                PrimaryCtrl.BaseElevation = primaryRoadway.Profile.ElevationAt(cr.CurveData.PCStation)
                ' The PC station is read on the primary profile and the PT station on the
                ' secondary one. Example: a PC station of 120 where the primary profile is at
                ' 101.5 gives the primary control a base of 101.5.
                SecondaryCtrl.BaseElevation = secondaryRoadway.Profile.ElevationAt(cr.CurveData.PTStation)
            End If
        Catch
            SetBaseElevations = False
        End Try

    End Function

    ''' <summary>
    ''' Requires at least two alignments in each combo, two different alignment objects selected
    ''' (compared by reference with Is), and a selected profile in each profile combo.
    ''' </summary>
    Private Function ValidData() As Boolean
        If Alignment1Combo.Items.Count < 2 Then
            Return False
        End If

        If Alignment2Combo.Items.Count < 2 Then
            Return False
        End If

        If Alignment1Combo.SelectedItem Is Alignment2Combo.SelectedItem Then
            Return False
        End If


        If Profile1Combo.SelectedIndex < 0 Then
            Return False
        End If

        If Profile2Combo.SelectedIndex < 0 Then
            Return False
        End If

        ValidData = True
    End Function

    ''' <summary>
    ''' OK and Pick share one enabled state.
    ''' </summary>
    Private Sub ActivateButtons(ByVal Valid As Boolean)
        OKButton.Enabled = Valid
        PickButton.Enabled = Valid
    End Sub

    ''' <summary>
    ''' Tries the corner values 1 to 4 in turn and returns the first curb-return alignment that
    ''' GetCurbReturn finds, or Nothing if it finds none.
    ''' </summary>
    Private Function FindFirstCurbReturn(ByVal Main As AeccAlignment, _
                                     ByVal MainProfile As AeccProfile, _
                                     ByVal Second As AeccAlignment, _
                                     ByVal SecondProfile As AeccProfile) As AeccAlignment
        Dim align As AeccAlignment = Nothing

        For i As Integer = 1 To 4
            align = GetCurbReturn(Main, MainProfile, Second, SecondProfile, i)
            If Not IsNothing(align) Then
                Exit For
            End If
        Next

        Return align

    End Function

    ''' <summary>
    ''' Stores the elevation only when the control is in ByElevation mode. Each side has one
    ''' parameter field shared by slope and elevation, so an elevation edit made in slope mode must
    ''' not overwrite the stored slope. Errors are swallowed and leave the parameters unchanged.
    ''' </summary>
    Private Sub ElevationChanged(ByRef params As CurbReturn.CurbReturnParameters, _
                                 ByVal ctrl As SlopeElevationControl, _
                                 ByVal Primary As Boolean)
        Try
            If ctrl.Method = CurbReturn.ElevationMethodEnum.ByElevation Then
                If Primary Then
                    params.PrimaryElevationParameter = ctrl.Elevation
                Else
                    params.SecondaryElevationParameter = ctrl.Elevation
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of ElevationChanged for slope mode: the slope is stored only when the control's
    ''' method is BySlope, so the shared field keeps the elevation otherwise.
    ''' </summary>
    Private Sub SlopeChanged(ByRef params As CurbReturn.CurbReturnParameters, _
                             ByVal ctrl As SlopeElevationControl, _
                             ByVal Primary As Boolean)
        Try
            If ctrl.Method = CurbReturn.ElevationMethodEnum.BySlope Then
                If Primary Then
                    params.PrimaryElevationParameter = ctrl.Slope
                Else
                    params.SecondaryElevationParameter = ctrl.Slope
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Stores the new method together with the control value that fits it, so the method and the
    ''' shared parameter stay matched after a switch. Example: switching the primary side to BySlope
    ''' while the control shows slope 2 stores BySlope and 2. Any method other than BySlope is
    ''' stored as ByElevation.
    ''' </summary>
    Private Sub MethodChanged(ByRef params As CurbReturn.CurbReturnParameters, _
                              ByVal ctrl As SlopeElevationControl, _
                              ByVal Primary As Boolean)
        Try
            If ctrl.Method = CurbReturn.ElevationMethodEnum.BySlope Then
                If Primary Then
                    params.PrimaryElevationMethod = CurbReturn.ElevationMethodEnum.BySlope
                    params.PrimaryElevationParameter = ctrl.Slope
                Else
                    params.SecondaryElevationMethod = CurbReturn.ElevationMethodEnum.BySlope
                    params.SecondaryElevationParameter = ctrl.Slope
                End If
            Else
                If Primary Then
                    params.PrimaryElevationMethod = CurbReturn.ElevationMethodEnum.ByElevation
                    params.PrimaryElevationParameter = ctrl.Elevation
                Else
                    params.SecondaryElevationMethod = CurbReturn.ElevationMethodEnum.ByElevation
                    params.SecondaryElevationParameter = ctrl.Elevation
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The control's Distance is stored as that side's width, with no range check; errors are
    ''' swallowed.
    ''' </summary>
    Private Sub DistanceChanged(ByRef params As CurbReturn.CurbReturnParameters, _
                                ByVal ctrl As SlopeElevationControl, _
                                ByVal Primary As Boolean)
        Try
            If Primary Then
                params.PrimaryWidth = ctrl.Distance
            Else
                params.SecondaryWidth = ctrl.Distance
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Parses the box, stores the radius when it is greater than zero, and recomputes that corner's
    ''' base elevations. The corner's check box is not changed here, whatever SetBaseElevations
    ''' returns.
    ''' </summary>
    Private Sub RadiusChanged(ByRef PrimaryCtrl As SlopeElevationControl, _
                              ByRef SecondaryCtrl As SlopeElevationControl, _
                               ByRef params As CurbReturn.CurbReturnParameters, _
                               ByVal ctrl As TextBox)

        ' Skipped while m_bSetting is True.
        If m_bSetting Then
            Exit Sub
        End If

        ' Text that is not a number, or a radius not greater than zero, is not kept: params.Radius
        ' keeps its previous value.
        Try
            Dim radius As Double = Double.Parse(ctrl.Text)
            If radius <= 0 Then
                ' A radius of zero or less shows a message. Text that cannot be parsed is dropped
                ' by the empty Catch without a message.
                MsgBox("Error: Radius must be greater than zero.")
                Exit Sub
            End If
            params.Radius = radius
            SetBaseElevations(PrimaryCtrl, SecondaryCtrl, params)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Writes the same Distance to all eight side controls; no DistanceChanged helper is called
    ''' here.
    ''' </summary>
    Private Sub SetWidths(ByVal width As Double)
        UpperLeftPrimarySlopeElev.Distance = width
        UpperLeftSecondarySlopeElev.Distance = width
        UpperRightPrimarySlopeElev.Distance = width
        UpperRightSecondarySlopeElev.Distance = width
        LowerLeftPrimarySlopeElev.Distance = width
        LowerLeftSecondarySlopeElev.Distance = width
        LowerRightPrimarySlopeElev.Distance = width
        LowerRightSecondarySlopeElev.Distance = width
    End Sub

    ''' <summary>
    ''' Curb-return alignments are found by name: CurbReturn.ComputeAlignmentName builds the name
    ''' from the two roadways and the corner, and it is looked up in the selected site's alignments.
    ''' </summary>
    Private Function GetCurbReturn(ByVal Main As AeccAlignment, _
                                   ByVal MainProfile As AeccProfile, _
                                   ByVal Second As AeccAlignment, _
                                   ByVal SecondProfile As AeccProfile, _
                                   ByVal Loc As CurbReturn.CurbReturnEnum) As AeccAlignment
        Dim name As String
        name = CurbReturn.ComputeAlignmentName(Main, MainProfile, Second, SecondProfile, Loc)
        ' LoadExistingCurbReturns guards each call with both a Try and an IsNothing test.
        Return SiteCombo.SelectedItem.Alignments.Item(name)
    End Function

    ''' <summary>
    ''' Gives the radius of the alignment's first entity when that entity is an arc.
    ''' </summary>
    Private Function GetCurbReturnRadius(ByVal align As AeccAlignment) As Double
        If align.Entities.Count < 1 Then
            ' Return Nothing in a Double function yields 0, so an alignment with no entities, or
            ' whose first entity is not an arc, gives a radius of 0.
            Return Nothing
        End If

        If align.Entities.Item(0).Type <> AeccAlignmentEntityType.aeccArc Then
            Return Nothing
        End If

        Dim arc As AeccAlignmentArc = align.Entities.Item(0)
        Return arc.Radius
    End Function

    ''' <summary>
    ''' Pushes one side's stored width, method and value into its control. Whether Slope or
    ''' Elevation receives the shared parameter depends on the stored method.
    ''' </summary>
    Private Sub DisplayValues(ByVal ctrl As SlopeElevationControl, _
                              ByVal params As CurbReturn.CurbReturnParameters, _
                              ByVal primary As Boolean)
        ' The value is set before the method: switching the method raises MethodChanged, which
        ' copies the control's value into the parameters, so the stored value must be shown first.
        If primary Then
            ctrl.Distance = params.PrimaryWidth
            If params.PrimaryElevationMethod = CurbReturn.ElevationMethodEnum.BySlope Then
                ctrl.Slope = params.PrimaryElevationParameter
            Else
                ctrl.Elevation = params.PrimaryElevationParameter
            End If
            ctrl.Method = params.PrimaryElevationMethod
        Else
            ctrl.Distance = params.SecondaryWidth
            If params.SecondaryElevationMethod = CurbReturn.ElevationMethodEnum.BySlope Then
                ctrl.Slope = params.SecondaryElevationParameter
            Else
                ctrl.Elevation = params.SecondaryElevationParameter
            End If
            ctrl.Method = params.SecondaryElevationMethod
        End If
    End Sub

    ''' <summary>
    ''' Loads the parameters of curb returns already in the drawing for the current pair of
    ''' roadways. Each corner's curb-return alignment is found by name, and its parameters come from
    ''' an Xrecord keyed by that alignment's name in the curb-return dictionary.
    ''' </summary>
    Private Sub LoadExistingCurbReturns()
        Dim align As AeccAlignment
        Dim radius As Double
        Dim db As Autodesk.AutoCAD.DatabaseServices.Database

        ' Starting unchecked means the only corners left checked are the ones found in the
        ' drawing, unless none are found.
        SetCheckBoxes(False)

        db = HostApplicationServices.WorkingDatabase
        Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = db.TransactionManager
        Dim trans As Transaction = tm.StartTransaction

        Try
            Dim dict As DBDictionary
            ' The dictionary is opened read-only. If getting it fails, the outer Catch skips all
            ' four corners and the Finally still disposes the transaction.
            Dim id As ObjectId = CurbReturn.GetDictionaryId(db, False)
            dict = trans.GetObject(id, OpenMode.ForRead)

            ' Each corner has its own Try, so a corner with no alignment or no Xrecord is skipped
            ' without stopping the others. A skipped corner keeps the parameter object it had
            ' before.
            Try
                align = GetCurbReturn(Alignment1Combo.SelectedItem, _
                                        Profile1Combo.SelectedItem, _
                                        Alignment2Combo.SelectedItem, _
                                        Profile2Combo.SelectedItem, _
                                        CurbReturn.CurbReturnEnum.MainLeftSecondaryLeft)

                If Not IsNothing(align) Then
                    id = dict.GetAt(align.Name)
                    Dim x As Xrecord = trans.GetObject(id, OpenMode.ForRead)
                    ' The object read from the Xrecord replaces m_UpperLeft, so what OK returns is
                    ' this loaded object plus any later edits.
                    m_UpperLeft = New CurbReturn.CurbReturnParameters(x)
                    UpperLeftCheck.Checked = True
                    ' Checking the box enables the panel. FormatText limits the radius shown to
                    ' two decimals, while the parameters keep the full value.
                    UpperLeftRadius.Text = FormatText(m_UpperLeft.Radius)

                    ' Fills the primary-side and secondary-side controls from the loaded values.
                    DisplayValues(UpperLeftPrimarySlopeElev, m_UpperLeft, True)
                    DisplayValues(UpperLeftSecondarySlopeElev, m_UpperLeft, False)
                End If
            Catch ex As System.Exception
            End Try

            Try
                align = GetCurbReturn(Alignment1Combo.SelectedItem, _
                                        Profile1Combo.SelectedItem, _
                                        Alignment2Combo.SelectedItem, _
                                        Profile2Combo.SelectedItem, _
                                        CurbReturn.CurbReturnEnum.MainLeftSecondaryRight)
                If Not IsNothing(align) Then

                    id = dict.GetAt(align.Name)
                    Dim x As Xrecord = trans.GetObject(id, OpenMode.ForRead)
                    m_UpperRight = New CurbReturn.CurbReturnParameters(x)
                    UpperRightCheck.Checked = True
                    UpperRightRadius.Text = FormatText(m_UpperRight.Radius)

                    DisplayValues(UpperRightPrimarySlopeElev, m_UpperRight, True)
                    DisplayValues(UpperRightSecondarySlopeElev, m_UpperRight, False)

                End If
            Catch ex As System.Exception
            End Try

            Try
                align = GetCurbReturn(Alignment1Combo.SelectedItem, _
                                        Profile1Combo.SelectedItem, _
                                        Alignment2Combo.SelectedItem, _
                                        Profile2Combo.SelectedItem, _
                                        CurbReturn.CurbReturnEnum.MainRightSecondaryLeft)
                If Not IsNothing(align) Then
                    id = dict.GetAt(align.Name)
                    Dim x As Xrecord = trans.GetObject(id, OpenMode.ForRead)
                    m_LowerLeft = New CurbReturn.CurbReturnParameters(x)
                    LowerLeftCheck.Checked = True
                    LowerLeftRadius.Text = FormatText(m_LowerLeft.Radius)
                    DisplayValues(LowerLeftPrimarySlopeElev, m_LowerLeft, True)
                    DisplayValues(LowerLeftSecondarySlopeElev, m_LowerLeft, False)

                End If
            Catch ex As System.Exception
            End Try

            Try
                align = GetCurbReturn(Alignment1Combo.SelectedItem, _
                                        Profile1Combo.SelectedItem, _
                                        Alignment2Combo.SelectedItem, _
                                        Profile2Combo.SelectedItem, _
                                        CurbReturn.CurbReturnEnum.MainRightSecondaryRight)
                If Not IsNothing(align) Then
                    radius = GetCurbReturnRadius(align)
                    id = dict.GetAt(align.Name)
                    Dim x As Xrecord = trans.GetObject(id, OpenMode.ForRead)

                    m_LowerRight = New CurbReturn.CurbReturnParameters(x)
                    LowerRightCheck.Checked = True
                    LowerRightRadius.Text = FormatText(m_LowerRight.Radius)
                    DisplayValues(LowerRightPrimarySlopeElev, m_LowerRight, True)
                    DisplayValues(LowerRightSecondarySlopeElev, m_LowerRight, False)

                End If
            Catch ex As System.Exception
            End Try

            ' The transaction only reads; it is committed here, and the Finally disposes it
            ' whether or not the code got this far.
            trans.Commit()
        Catch
        Finally
            trans.Dispose()
        End Try

        'If no existing curbreturns are chosen, select them by default
        If Not UpperLeftCheck.Checked And Not UpperRightCheck.Checked And
            Not LowerLeftCheck.Checked And Not LowerRightCheck.Checked Then
            ' This default applies only when the current pair has no stored curb returns; a corner
            ' that is found takes its widths from its Xrecord instead.
            SetCheckBoxes(True)
            SetWidths(12)
        End If

    End Sub
End Class
