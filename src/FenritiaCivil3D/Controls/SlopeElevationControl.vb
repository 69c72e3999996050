' Edits a linked slope and elevation pair measured from a base elevation over a horizontal
' distance, with one of the two values entered and the other derived. Radio buttons choose which
' value is entered, and Calculate derives the other (elevation = base + distance × slope). Every
' property setter stores its value, recalculates, refreshes the text boxes through DisplayValues
' and then raises its change event, so listeners always see both values already updated. The edit
' boxes commit on Leave, and the pick buttons hide the parent form so the user can read slope or
' elevation from points picked in the AutoCAD drawing.
Imports System.ComponentModel

Namespace Controls
Public Class SlopeElevationControl

    Public Delegate Sub BaseElevationChangedEventHandler(ByVal NewValue As Double)
    Public Delegate Sub DistanceChangedEventHandler(ByVal NewValue As Double)
    Public Delegate Sub SlopeChangedEventHandler(ByVal NewValue As Double)
    Public Delegate Sub ElevationChangedEventHandler(ByVal NewValue As Double)
    Public Delegate Sub MethodChangedEventHandler(ByVal NewValue As Int32)
    Public Delegate Sub DisplayUpdatedEventHandler()

    Public Event BaseElevationChanged As BaseElevationChangedEventHandler
    Public Event DistanceChanged As DistanceChangedEventHandler
    Public Event SlopeChanged As SlopeChangedEventHandler
    Public Event ElevationChanged As ElevationChangedEventHandler
    Public Event MethodChanged As MethodChangedEventHandler
    Public Event DisplayUpdated As DisplayUpdatedEventHandler

    Private m_BaseElevation As Double
    Private m_Slope, m_Elevation As Double
    Private m_FormatString As String
    ''' <summary>
    ''' True while DisplayValues writes the text boxes, so the Leave handlers and a nested
    ''' DisplayValues ignore text the control wrote itself.
    ''' </summary>
    Private m_bSetting As Boolean

    Public Sub New()
        InitializeComponent()

        ' Set first so the distance control and every later DisplayValues call already have a
        ' format.
        FormatString = "#.##"
        m_BaseElevation = 0.0
        Distance = 12.0
        Slope = -2.0 / 100.0

        m_bSetting = False

        ' Setting the radio raises CheckedChanged only if its state changes, so the two explicit
        ' calls below sync the enabled boxes and buttons either way.
        SlopeRadio.Checked = True    ' Cross slope is selected
        SlopeChecked()
        ElevChecked()
        Arrange()

    End Sub

    ' Display-only properties in Settings pane

    <DefaultValue(0), Browsable(True), Category("Misc"), Description("The base elevation for slope/elevation calculations.")> _
    Public Property BaseElevation() As Double
        Get
            Return m_BaseElevation
        End Get
        Set(ByVal Value As Double)
            m_BaseElevation = Value
            RaiseEvent BaseElevationChanged(Value)
            ' Keeps the derived value consistent with the new base.
            Calculate()
        End Set
    End Property


    <DefaultValue(12), Browsable(True), Category("Misc"), _
        Description("The value for the Distance edit box.  Also used for slope/elevation calculations.")> _
    Public Property Distance() As Double
        Get
            ' The distance lives only in the child control; there is no backing field here.
            Return DistanceControl1.Distance
        End Get
        Set(ByVal Value As Double)
            DistanceControl1.Distance = Value
            RaiseEvent DistanceChanged(Value)
            Calculate()
        End Set
    End Property

    ' Settable and gettable properties

    <DefaultValue(-2.0 / 100.0), Browsable(True), Category("Misc"), Description("The value in the Slope edit box")> _
    Public Property Slope() As Double
        Get
            Return m_Slope
        End Get
        Set(ByVal Value As Double)
            m_Slope = Value
            ' In slope mode the elevation follows the slope; the Elevation setter then skips its
            ' own derivation because ElevRadio is unchecked, so the two setters do not call each
            ' other in a loop.
            If SlopeRadio.Checked Then
                Elevation = CalculateElevation()
            End If
            DisplayValues()
            RaiseEvent SlopeChanged(Value)
        End Set
    End Property

    ''' <summary>
    ''' The default -0.24 is the elevation the defaults produce: 0 + 12 × -0.02.
    ''' </summary>
    <DefaultValue(-0.24), Browsable(True), Category("Misc"), Description("The value in the Elevation edit box")> _
    Public Property Elevation() As Double
        Get
            Return m_Elevation
        End Get
        Set(ByVal Value As Double)
            m_Elevation = Value
            ' In elevation mode the slope follows, e.g. elevation 99.76, base 100, distance 12
            ' gives slope -0.02.
            If ElevRadio.Checked Then
                Slope = CalculateSlope()
            End If
            DisplayValues()
            RaiseEvent ElevationChanged(Value)
        End Set
    End Property

    <DefaultValue("#.##"), Browsable(True), Category("Layout"), Description("The format string used to display numeric values.")> _
    Public Property FormatString() As String
        Get
            Return m_FormatString
        End Get
        Set(ByVal value As String)
            m_FormatString = value
            DistanceControl1.FormatString = value
            DisplayValues()
        End Set
    End Property

    <Browsable(False), DefaultValue(CurbReturn.ElevationMethodEnum.BySlope)> _
    Public Property Method() As CurbReturn.ElevationMethodEnum
        Get
            If SlopeRadio.Checked Then
                Return CurbReturn.ElevationMethodEnum.BySlope
            Else
                Return CurbReturn.ElevationMethodEnum.ByElevation
            End If
        End Get
        Set(ByVal Value As CurbReturn.ElevationMethodEnum)
            ' Checking a radio raises CheckedChanged, whose handler updates the enabled controls
            ' and raises MethodChanged.
            If Value = CurbReturn.ElevationMethodEnum.BySlope Then
                SlopeRadio.Checked = True
            Else
                ElevRadio.Checked = True
            End If
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property SelectedParameter() As Double
        Get
            ' Returns whichever value the user enters in the current mode, not the derived one.
            If SlopeRadio.Checked Then
                Return Slope
            Else
                Return Elevation
            End If
        End Get
    End Property

    Private Sub Calculate()
        ' Elevation mode is any state where SlopeRadio is unchecked.
        If SlopeRadio.Checked Then
            Elevation = CalculateElevation()
        Else
            Slope = CalculateSlope()
        End If
        DisplayValues()
    End Sub

    ' Event handlers for display objects in the Settings pane

    Private Sub DistanceControl1_DistanceChanged(ByVal NewValue As Double) _
    Handles DistanceControl1.DistanceChanged
        ' The Distance getter reads the child control, which already holds the new value, so
        ' recalculating here is enough.
        Calculate()
        RaiseEvent DistanceChanged(NewValue)
    End Sub

    Private Sub SlopeEdit_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SlopeEdit.Leave
        ' An empty box leaves the stored slope unchanged.
        If SlopeEdit.Text = "" Then
            Return
        End If
        If m_bSetting Then
            Return
        End If
        ' The box shows two decimals: text left as shown keeps the exact slope, so -0.0125 shown
        ' as "-.01" stays -0.0125.
        If SlopeEdit.Text = Format(m_Slope) Then
            Return
        End If
        Try
            ' VB converts the string to Double here; text that is not a number throws
            ' InvalidCastException.
            Slope = SlopeEdit.Text
            RaiseEvent SlopeChanged(Slope)
        Catch ex As System.InvalidCastException
            MsgBox("Error: You must enter a number.")
            ' Selects the bad text and returns focus so the user can retype it at once.
            SlopeEdit.Select(0, SlopeEdit.Text.Length)
            SlopeEdit.Focus()
        End Try
    End Sub

    Private Sub ElevEdit_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElevEdit.Leave
        If ElevEdit.Text = "" Then
            Return
        End If
        If m_bSetting Then
            Return
        End If
        ' As with the slope box, unedited text keeps the unrounded stored elevation.
        If ElevEdit.Text = Format(m_Elevation) Then
            Return
        End If
        Try
            Elevation = ElevEdit.Text
            RaiseEvent ElevationChanged(Elevation)
        Catch ex As System.InvalidCastException
            MsgBox("Error: You must enter a number.")
            ElevEdit.Select(0, ElevEdit.Text.Length)
            ElevEdit.Focus()
        End Try
    End Sub

    Private Sub SlopeElevationControl_BackColorChanged(ByVal sender As Object, ByVal  e As System.EventArgs) Handles Me.BackColorChanged
        ' Radio buttons are repainted with the control's own background.
        SlopeRadio.BackColor = Me.BackColor
        ElevRadio.BackColor = Me.BackColor
    End Sub

    Private Sub SlopeChecked()
        Dim Checked As Boolean
        Checked = SlopeRadio.Checked
        ' Only the chosen mode's edit box and pick button are enabled; the other value is
        ' display-only.
        SlopeEdit.Enabled = Checked
        SlopeButton.Enabled = Checked
        If Checked Then
            ' Unchecks the other radio explicitly so that only one mode is ever active.
            ElevRadio.Checked = False
        End If
        If Checked Then
            RaiseEvent MethodChanged(CurbReturn.ElevationMethodEnum.BySlope)
        End If
    End Sub

    Private Sub ElevChecked()
        Dim Checked As Boolean
        Checked = ElevRadio.Checked
        ElevEdit.Enabled = Checked
        ElevButton.Enabled = Checked
        If Checked Then
            SlopeRadio.Checked = False
        End If
        If Checked Then
            RaiseEvent MethodChanged(CurbReturn.ElevationMethodEnum.ByElevation)
        End If
    End Sub

    Private Sub SlopeRadio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SlopeRadio.CheckedChanged
        SlopeChecked()
    End Sub

    Private Sub ElevRadio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElevRadio.CheckedChanged
        ElevChecked()
    End Sub

    Private Sub SlopeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SlopeButton.Click
        Dim PtResult As Autodesk.AutoCAD.EditorInput.PromptPointResult
        Dim PP_opts As Autodesk.AutoCAD.EditorInput.PromptPointOptions

        ' Hidden so the user can pick points in the drawing; it is shown again after the prompts
        ' end.
        Me.ParentForm.Hide()

        Dim ed As Autodesk.AutoCAD.EditorInput.Editor
        ed = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager().MdiActiveDocument.Editor

        PP_opts = New Autodesk.AutoCAD.EditorInput.PromptPointOptions(vbCrLf + "Start point: ")
        PP_opts.AllowNone = False

        Dim dist As Double
        PtResult = ed.GetPoint(PP_opts)
        If PtResult.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
            ' Converting to 2D on the XY plane through the origin drops Z, so dist is the plan
            ' distance while each Z is kept separately.
            Dim Point As New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0)
            Dim Vector As New Autodesk.AutoCAD.Geometry.Vector3d(0, 0, 1)
            Dim plane As New Autodesk.AutoCAD.Geometry.Plane(Point, Vector)

            Dim pt1, pt2 As Autodesk.AutoCAD.Geometry.Point2d

            pt1 = PtResult.Value.Convert2d(plane)

            Dim PT1Zvalue As Double = PtResult.Value.Z

            Dim PT2Zvalue As Double
            ' Re-prompts for the end point while it coincides with the start within 1e-8;
            ' cancelling the end prompt leaves the slope unchanged.
            Do
                PP_opts.Message = vbCrLf + "End point: "

                PtResult = ed.GetPoint(PP_opts)
                If PtResult.Status <> Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                    Exit Do
                End If

                pt2 = PtResult.Value.Convert2d(plane)
                dist = pt1.GetDistanceTo(pt2)
                If dist < 0.00000001 Then
                    ed.WriteMessage("Error: invalid point.")
                Else
                    PT2Zvalue = PtResult.Value.Z
                    ' Start Z 10.0, end Z 9.8, distance in plan 10 gives slope -0.02.
                    Me.Slope = (PT2Zvalue - PT1Zvalue) / dist
                End If
            Loop While dist < 0.00000001

            ' Raised once a start point was picked, even if the end prompt was cancelled.
            RaiseEvent SlopeChanged(Slope)
        End If

        Me.ParentForm.Show()
    End Sub

    Private Sub ElevButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElevButton.Click
        Dim PtResult As Autodesk.AutoCAD.EditorInput.PromptPointResult
        Dim PP_opts As Autodesk.AutoCAD.EditorInput.PromptPointOptions

        Me.ParentForm.Hide()

        Dim ed As Autodesk.AutoCAD.EditorInput.Editor
        ed = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager().MdiActiveDocument.Editor

        PP_opts = New Autodesk.AutoCAD.EditorInput.PromptPointOptions(vbCrLf + "Click a point to retrieve the elevation: ")
        PP_opts.AllowNone = False
        PtResult = ed.GetPoint(PP_opts)
        If PtResult.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
            ' Uses the picked point's Z; in elevation mode the setter also derives the slope from
            ' it.
            Me.Elevation = PtResult.Value.Z
        End If

        Me.ParentForm.Show()
    End Sub

    Private Sub SlopeElevationControl_RightToLeftChanged(ByVal sender As Object, ByVal  e As System.EventArgs) Handles Me.RightToLeftChanged
        ' Re-lays out the mirrored or normal rows.
        Arrange()
    End Sub

    Private Sub SlopeElevationControl_SizeChanged(ByVal sender As Object, ByVal  e As System.EventArgs) Handles Me.SizeChanged
        Arrange()
    End Sub

    Private Sub Arrange()
        Dim EditWidth As Int32
        ' The 4 pixels are the two 2-pixel gaps HorizontalPosition adds; e.g. width 200, radio 60,
        ' button 24 gives edit boxes 112 wide.
        EditWidth = Width - SlopeRadio.Width - SlopeButton.Width - 4

        ' Sized so the distance control's own edit box is as wide as the slope and elevation boxes
        ' and lines up with them.
        DistanceControl1.Width = EditWidth + DistanceControl1.LabelWidth + DistanceControl1.Button.Width + 4
        SlopeEdit.Width = EditWidth
        ElevEdit.Width = EditWidth

        If RightToLeft <> RightToLeft.No Then
            ' Mirrored layout is built from the left: button, then edit box, then radio on each
            ' row.
            DistanceControl1.Location = New Point(0, 0)
            SlopeButton.Location = VerticalPosition(DistanceControl1)
            SlopeEdit.Location = HorizontalPosition(SlopeButton)
            ' The numeric boxes stay left-to-right with right-aligned text so numbers still read
            ' normally.
            SlopeEdit.RightToLeft = RightToLeft.No
            SlopeEdit.TextAlign = HorizontalAlignment.Right
            SlopeRadio.Location = HorizontalPosition(SlopeEdit)

            ElevButton.Location = VerticalPosition(SlopeButton)
            ElevEdit.Location = HorizontalPosition(ElevButton)
            ElevEdit.RightToLeft = RightToLeft.No
            ElevEdit.TextAlign = HorizontalAlignment.Right
            ElevRadio.Location = HorizontalPosition(ElevEdit)
        Else
            ' Right-aligned, so with the width above its edit box lines up above the slope and
            ' elevation boxes.
            DistanceControl1.Location = New Point(Width - DistanceControl1.Width, 0)

            ' The slope row starts 2 pixels below the distance control.
            SlopeRadio.Location = New Point(0, DistanceControl1.Location.Y + DistanceControl1.Height + 2)
            SlopeEdit.Location = HorizontalPosition(SlopeRadio)
            SlopeButton.Location = HorizontalPosition(SlopeEdit)

            ElevRadio.Location = VerticalPosition(SlopeRadio)
            ElevEdit.Location = HorizontalPosition(ElevRadio)
            ElevButton.Location = HorizontalPosition(ElevEdit)
        End If

        SetTabOrder()
    End Sub

    Private Sub SetTabOrder()
        ' In right-to-left mode the rows are mirrored and keep the same indices, so Tab still moves
        ' across the screen in reading order: the slope row from the right, then the elevation row.
        If RightToLeft <> RightToLeft.No Then
            DistanceControl1.TabIndex = 100
            SlopeRadio.TabIndex = 101
            SlopeEdit.TabIndex = 102
            SlopeButton.TabIndex = 103
            ElevRadio.TabIndex = 104
            ElevEdit.TabIndex = 105
            ElevButton.TabIndex = 106
        Else
            DistanceControl1.TabIndex = 100
            SlopeRadio.TabIndex = 101
            SlopeEdit.TabIndex = 102
            SlopeButton.TabIndex = 103
            ElevRadio.TabIndex = 104
            ElevEdit.TabIndex = 105
            ElevButton.TabIndex = 106
        End If
    End Sub

    Private Sub DisplayValues()
        ' Guards against re-entry while the text boxes are being written.
        If m_bSetting Then
            Return
        End If
        m_bSetting = True
        SlopeEdit.Text = Format(m_Slope)
        ElevEdit.Text = Format(m_Elevation)
        m_bSetting = False
        RaiseEvent DisplayUpdated()
    End Sub

    Private Function CalculateSlope() As Double
        ' A zero distance gives slope 0 instead of an infinite or NaN Double result.
        If Distance = 0.0 Then
            Return 0
        End If
        Return (m_Elevation - m_BaseElevation) / Distance
    End Function

    Private Function CalculateElevation() As Double
        ' e.g. base 100, distance 12, slope -0.02 gives 99.76.
        Return m_BaseElevation + Distance * m_Slope
    End Function

    Private Function Format(ByVal Value As Double) As String
        ' Shadows VB's Format function inside this class and applies the current FormatString,
        ' e.g. -0.02 with "#.##" gives "-.02".
        Return Value.ToString(m_FormatString)
    End Function

    Private Function VerticalPosition(ByVal ctrl As Windows.Forms.Control) As Point
        ' Position directly below ctrl with a 4-pixel gap.
        Return New Point(ctrl.Location.X, ctrl.Location.Y + ctrl.Height + 4)
    End Function

    Private Function HorizontalPosition(ByVal ctrl As Windows.Forms.Control) As Point
        ' Position directly to the right of ctrl with a 2-pixel gap.
        Return New Point(ctrl.Location.X + ctrl.Width + 2, ctrl.Location.Y)
    End Function
End Class
End Namespace
