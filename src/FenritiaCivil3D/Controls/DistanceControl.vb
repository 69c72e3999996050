Namespace Controls
''' <summary>
''' A labelled distance edit box with a pick button, laid out label, text box, button. The
''' distance is typed in or measured in plan between two points picked in the drawing.
''' </summary>
Public Class DistanceControl
    Inherits UserControl

    ''' <summary>
    ''' Raised only when the user changes the distance, by leaving the text box with a number in it
    ''' or by picking two points. Setting Distance from code does not raise it.
    ''' </summary>
    Public Event DistanceChanged(ByVal NewValue As Double)

    Private DistanceLabel As System.Windows.Forms.Label
    Private WithEvents DistanceEdit As System.Windows.Forms.TextBox
    Private WithEvents PickButton As System.Windows.Forms.Button

    Private m_Distance As Double
    Private m_FormatString As String

    ''' <summary>
    ''' The default size is 132 x 24: a 40 wide label, a 64 wide text box and a 24 wide button
    ''' with 2 pixel gaps, the sizes SlopeElevationControl's layout expects.
    ''' </summary>
    Public Sub New()
        DistanceLabel = New System.Windows.Forms.Label
        DistanceEdit = New System.Windows.Forms.TextBox
        PickButton = New System.Windows.Forms.Button
        SuspendLayout()

        DistanceLabel.Name = "DistanceLabel"
        DistanceLabel.Size = New Size(40, 20)
        DistanceLabel.TextAlign = ContentAlignment.MiddleRight
        DistanceLabel.TabIndex = 0

        DistanceEdit.Name = "DistanceEdit"
        DistanceEdit.Size = New Size(64, 22)
        DistanceEdit.TabIndex = 1

        PickButton.Name = "PickButton"
        PickButton.Size = New Size(24, 20)
        PickButton.TabIndex = 2

        Controls.AddRange(New Control() {DistanceLabel, DistanceEdit, PickButton})
        Name = "DistanceControl"
        Size = New Size(132, 24)
        ResumeLayout(False)

        Arrange()
    End Sub

    ''' <summary>
    ''' Setting shows the value in the text box with FormatString and raises no event.
    ''' </summary>
    Public Property Distance() As Double
        Get
            Return m_Distance
        End Get
        Set(ByVal Value As Double)
            m_Distance = Value
            DistanceEdit.Text = Value.ToString(m_FormatString)
        End Set
    End Property

    ''' <summary>
    ''' The format used to show Distance. It applies from the next time Distance is set.
    ''' </summary>
    Public Property FormatString() As String
        Get
            Return m_FormatString
        End Get
        Set(ByVal value As String)
            m_FormatString = value
        End Set
    End Property

    ''' <summary>
    ''' The text of the label left of the text box.
    ''' </summary>
    Public Property Label() As String
        Get
            Return DistanceLabel.Text
        End Get
        Set(ByVal value As String)
            DistanceLabel.Text = value
        End Set
    End Property

    Public ReadOnly Property LabelWidth() As Integer
        Get
            Return DistanceLabel.Width
        End Get
    End Property

    ''' <summary>
    ''' The pick button, right of the text box.
    ''' </summary>
    Public ReadOnly Property Button() As System.Windows.Forms.Button
        Get
            Return PickButton
        End Get
    End Property

    Private Sub DistanceEdit_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DistanceEdit.Leave
        ' An empty box is skipped, as in SlopeElevationControl: the "#.##" format shows zero as
        ' an empty string.
        If DistanceEdit.Text = "" Then
            Return
        End If
        ' Text left as shown keeps the exact distance, for example a picked one.
        If DistanceEdit.Text = m_Distance.ToString(m_FormatString) Then
            Return
        End If
        Try
            ' VB converts the string to Double here; text that is not a number throws
            ' InvalidCastException.
            Distance = DistanceEdit.Text
            RaiseEvent DistanceChanged(Distance)
        Catch ex As System.InvalidCastException
            MsgBox("Error: You must enter a number.")
            DistanceEdit.Select(0, DistanceEdit.Text.Length)
            DistanceEdit.Focus()
        End Try
    End Sub

    Private Sub PickButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PickButton.Click
        Dim PtResult As Autodesk.AutoCAD.EditorInput.PromptPointResult
        Dim PP_opts As Autodesk.AutoCAD.EditorInput.PromptPointOptions

        ' The host form is hidden so the user can pick in the drawing. The control must sit on a
        ' form, because ParentForm is used without a check.
        Me.ParentForm.Hide()

        Dim ed As Autodesk.AutoCAD.EditorInput.Editor
        ed = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor

        PP_opts = New Autodesk.AutoCAD.EditorInput.PromptPointOptions(vbCrLf + "Start point: ")
        PP_opts.AllowNone = False

        PtResult = ed.GetPoint(PP_opts)
        If PtResult.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
            ' Convert2d onto the XY plane drops Z, so the distance is measured in plan.
            Dim Point As New Autodesk.AutoCAD.Geometry.Point3d(0, 0, 0)
            Dim Vector As New Autodesk.AutoCAD.Geometry.Vector3d(0, 0, 1)
            Dim plane As New Autodesk.AutoCAD.Geometry.Plane(Point, Vector)

            Dim pt1, pt2 As Autodesk.AutoCAD.Geometry.Point2d

            pt1 = PtResult.Value.Convert2d(plane)

            PP_opts.Message = vbCrLf + "End point: "
            PtResult = ed.GetPoint(PP_opts)
            ' A cancelled end point leaves the distance unchanged.
            If PtResult.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                pt2 = PtResult.Value.Convert2d(plane)
                Distance = pt1.GetDistanceTo(pt2)
                RaiseEvent DistanceChanged(Distance)
            End If
        End If

        Me.ParentForm.Show()
    End Sub

    Private Sub DistanceControl_RightToLeftChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.RightToLeftChanged
        Arrange()
    End Sub

    Private Sub DistanceControl_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        Arrange()
    End Sub

    ''' <summary>
    ''' The text box takes the width left over by the label and the button. Right-to-left mirrors
    ''' the row, as SlopeElevationControl mirrors its own rows, so the text box and button stay in
    ''' line with the slope and elevation boxes and buttons below; the text box itself stays
    ''' left-to-right with text aligned right, so numbers read normally.
    ''' </summary>
    Private Sub Arrange()
        Dim EditWidth As Int32
        EditWidth = Width - DistanceLabel.Width - PickButton.Width - 4
        If EditWidth < 0 Then
            EditWidth = 0
        End If
        DistanceEdit.Width = EditWidth

        If RightToLeft <> RightToLeft.No Then
            PickButton.Location = New Point(0, 0)
            DistanceEdit.Location = New Point(PickButton.Width + 2, 0)
            DistanceEdit.RightToLeft = RightToLeft.No
            DistanceEdit.TextAlign = HorizontalAlignment.Right
            DistanceLabel.Location = New Point(DistanceEdit.Location.X + EditWidth + 2, 0)
        Else
            DistanceLabel.Location = New Point(0, 0)
            DistanceEdit.Location = New Point(DistanceLabel.Width + 2, 0)
            PickButton.Location = New Point(DistanceEdit.Location.X + EditWidth + 2, 0)
        End If
    End Sub
End Class
End Namespace
