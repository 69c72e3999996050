Namespace Controls
Partial Class SlopeElevationControl
    Inherits System.Windows.Forms.UserControl

    'SlopeElevationControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents SlopeButton As System.Windows.Forms.Button
    Friend WithEvents SlopeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ElevEdit As System.Windows.Forms.TextBox
    Friend WithEvents ElevRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SlopeEdit As System.Windows.Forms.TextBox
    Friend WithEvents ElevButton As System.Windows.Forms.Button
    Friend WithEvents DistanceControl1 As DistanceControl

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(SlopeElevationControl))
        Me.SlopeButton = New System.Windows.Forms.Button
        Me.SlopeRadio = New System.Windows.Forms.RadioButton
        Me.ElevEdit = New System.Windows.Forms.TextBox
        Me.ElevRadio = New System.Windows.Forms.RadioButton
        Me.SlopeEdit = New System.Windows.Forms.TextBox
        Me.ElevButton = New System.Windows.Forms.Button
        Me.DistanceControl1 = New DistanceControl
        Me.SuspendLayout()
        '
        'SlopeButton
        '
        Me.SlopeButton.Image = CType(resources.GetObject("SlopeButton.Image"), System.Drawing.Bitmap)
        Me.SlopeButton.Location = New System.Drawing.Point(168, 24)
        Me.SlopeButton.Name = "SlopeButton"
        Me.SlopeButton.Size = New System.Drawing.Size(24, 20)
        Me.SlopeButton.TabIndex = 103
        '
        'SlopeRadio
        '
        Me.SlopeRadio.BackColor = System.Drawing.SystemColors.Control
        Me.SlopeRadio.Checked = True
        Me.SlopeRadio.Location = New System.Drawing.Point(0, 24)
        Me.SlopeRadio.Name = "SlopeRadio"
        Me.SlopeRadio.Size = New System.Drawing.Size(104, 20)
        Me.SlopeRadio.TabIndex = 101
        Me.SlopeRadio.TabStop = True
        Me.SlopeRadio.Text = "Cross Slope"
        Me.SlopeRadio.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ElevEdit
        '
        Me.ElevEdit.Location = New System.Drawing.Point(104, 48)
        Me.ElevEdit.Name = "ElevEdit"
        Me.ElevEdit.Size = New System.Drawing.Size(64, 22)
        Me.ElevEdit.TabIndex = 105
        Me.ElevEdit.Text = "0"
        '
        'ElevRadio
        '
        Me.ElevRadio.BackColor = System.Drawing.SystemColors.Control
        Me.ElevRadio.Location = New System.Drawing.Point(0, 48)
        Me.ElevRadio.Name = "ElevRadio"
        Me.ElevRadio.Size = New System.Drawing.Size(104, 20)
        Me.ElevRadio.TabIndex = 104
        Me.ElevRadio.Text = "Elevation"
        Me.ElevRadio.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'SlopeEdit
        '
        Me.SlopeEdit.Location = New System.Drawing.Point(104, 24)
        Me.SlopeEdit.Name = "SlopeEdit"
        Me.SlopeEdit.Size = New System.Drawing.Size(64, 22)
        Me.SlopeEdit.TabIndex = 102
        Me.SlopeEdit.Text = "-0.02"
        '
        'ElevButton
        '
        Me.ElevButton.Image = CType(resources.GetObject("ElevButton.Image"), System.Drawing.Bitmap)
        Me.ElevButton.Location = New System.Drawing.Point(168, 48)
        Me.ElevButton.Name = "ElevButton"
        Me.ElevButton.Size = New System.Drawing.Size(24, 20)
        Me.ElevButton.TabIndex = 106
        '
        'DistanceControl1
        '
        Me.DistanceControl1.Distance = 0
        Me.DistanceControl1.FormatString = Nothing
        Me.DistanceControl1.Label = "Width"
        Me.DistanceControl1.Location = New System.Drawing.Point(60, 0)
        Me.DistanceControl1.Name = "DistanceControl1"
        Me.DistanceControl1.Size = New System.Drawing.Size(132, 24)
        Me.DistanceControl1.TabIndex = 100
        '
        'SlopeElevationControl
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.DistanceControl1, Me.SlopeButton, Me.SlopeRadio, Me.ElevEdit, Me.ElevRadio, Me.SlopeEdit, Me.ElevButton})
        Me.Name = "SlopeElevationControl"
        Me.Size = New System.Drawing.Size(196, 72)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
