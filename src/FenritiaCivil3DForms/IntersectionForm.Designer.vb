<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IntersectionForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(IntersectionForm))
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.OKButton = New System.Windows.Forms.Button
        Me.CancelBtn = New System.Windows.Forms.Button
        Me.SiteCombo = New Fenritia.Civil3D.Controls.SiteComboBox
        Me.Alignment1Combo = New Fenritia.Civil3D.Controls.AlignmentComboBox
        Me.Profile1Combo = New Fenritia.Civil3D.Controls.ProfileComboBox
        Me.Profile2Combo = New Fenritia.Civil3D.Controls.ProfileComboBox
        Me.Alignment2Combo = New Fenritia.Civil3D.Controls.AlignmentComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.PickButton = New System.Windows.Forms.Button
        Me.UpperLeftCheck = New System.Windows.Forms.CheckBox
        Me.UpperRightCheck = New System.Windows.Forms.CheckBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.UpperLeftRadius = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.UpperRightRadius = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.RadiusSetAll = New System.Windows.Forms.Button
        Me.CrossSlopeSetAll = New System.Windows.Forms.Button
        Me.UpperLeftPanel = New System.Windows.Forms.Panel
        Me.UpperLeftSecondarySlopeElev = New Fenritia.Civil3D.Controls.SlopeElevationControl
        Me.UpperLeftPrimarySlopeElev = New Fenritia.Civil3D.Controls.SlopeElevationControl
        Me.PictureBox4 = New System.Windows.Forms.PictureBox
        Me.UpperRightPanel = New System.Windows.Forms.Panel
        Me.UpperRightPrimarySlopeElev = New Fenritia.Civil3D.Controls.SlopeElevationControl
        Me.UpperRightSecondarySlopeElev = New Fenritia.Civil3D.Controls.SlopeElevationControl
        Me.PictureBox5 = New System.Windows.Forms.PictureBox
        Me.LowerLeftPanel = New System.Windows.Forms.Panel
        Me.LowerLeftSecondarySlopeElev = New Fenritia.Civil3D.Controls.SlopeElevationControl
        Me.LowerLeftPrimarySlopeElev = New Fenritia.Civil3D.Controls.SlopeElevationControl
        Me.Label13 = New System.Windows.Forms.Label
        Me.LowerLeftRadius = New System.Windows.Forms.TextBox
        Me.PictureBox6 = New System.Windows.Forms.PictureBox
        Me.LowerLeftCheck = New System.Windows.Forms.CheckBox
        Me.LowerRightPanel = New System.Windows.Forms.Panel
        Me.LowerRightPrimarySlopeElev = New Fenritia.Civil3D.Controls.SlopeElevationControl
        Me.LowerRightSecondarySlopeElev = New Fenritia.Civil3D.Controls.SlopeElevationControl
        Me.Label14 = New System.Windows.Forms.Label
        Me.LowerRightRadius = New System.Windows.Forms.TextBox
        Me.PictureBox7 = New System.Windows.Forms.PictureBox
        Me.LowerRightCheck = New System.Windows.Forms.CheckBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.RadiusAll = New System.Windows.Forms.TextBox
        Me.SlopeAll = New System.Windows.Forms.TextBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.WidthAll = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.WidthSetAll = New System.Windows.Forms.Button
        Me.PictureBox8 = New System.Windows.Forms.PictureBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.PictureBox9 = New System.Windows.Forms.PictureBox
        Me.UpperLeftPanel.SuspendLayout()
        Me.UpperRightPanel.SuspendLayout()
        Me.LowerLeftPanel.SuspendLayout()
        Me.LowerRightPanel.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(215, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Site"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(40, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 20)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Alignment"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(60, 84)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 20)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Profile"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'OKButton
        '
        Me.OKButton.Location = New System.Drawing.Point(836, 632)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(92, 29)
        Me.OKButton.TabIndex = 19
        Me.OKButton.Text = "OK"
        '
        'CancelBtn
        '
        Me.CancelBtn.Location = New System.Drawing.Point(836, 664)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(92, 30)
        Me.CancelBtn.TabIndex = 20
        Me.CancelBtn.Text = "Cancel"
        '
        'SiteCombo
        '
        Me.SiteCombo.Document = Nothing
        Me.SiteCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SiteCombo.Location = New System.Drawing.Point(266, 5)
        Me.SiteCombo.Name = "SiteCombo"
        Me.SiteCombo.Size = New System.Drawing.Size(205, 24)
        Me.SiteCombo.Sorted = True
        Me.SiteCombo.TabIndex = 1
        '
        'Alignment1Combo
        '
        Me.Alignment1Combo.CurrentSite = Nothing
        Me.Alignment1Combo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Alignment1Combo.Location = New System.Drawing.Point(120, 54)
        Me.Alignment1Combo.Name = "Alignment1Combo"
        Me.Alignment1Combo.Size = New System.Drawing.Size(205, 24)
        Me.Alignment1Combo.Sorted = True
        Me.Alignment1Combo.TabIndex = 4
        '
        'Profile1Combo
        '
        Me.Profile1Combo.Alignment = Nothing
        Me.Profile1Combo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Profile1Combo.Location = New System.Drawing.Point(120, 82)
        Me.Profile1Combo.Name = "Profile1Combo"
        Me.Profile1Combo.Size = New System.Drawing.Size(205, 24)
        Me.Profile1Combo.Sorted = True
        Me.Profile1Combo.TabIndex = 6
        '
        'Profile2Combo
        '
        Me.Profile2Combo.Alignment = Nothing
        Me.Profile2Combo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Profile2Combo.Location = New System.Drawing.Point(460, 82)
        Me.Profile2Combo.Name = "Profile2Combo"
        Me.Profile2Combo.Size = New System.Drawing.Size(205, 24)
        Me.Profile2Combo.Sorted = True
        Me.Profile2Combo.TabIndex = 11
        '
        'Alignment2Combo
        '
        Me.Alignment2Combo.CurrentSite = Nothing
        Me.Alignment2Combo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Alignment2Combo.Location = New System.Drawing.Point(460, 54)
        Me.Alignment2Combo.Name = "Alignment2Combo"
        Me.Alignment2Combo.Size = New System.Drawing.Size(205, 24)
        Me.Alignment2Combo.Sorted = True
        Me.Alignment2Combo.TabIndex = 9
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(396, 84)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(52, 20)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Profile"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(376, 56)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(72, 20)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Alignment"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PickButton
        '
        Me.PickButton.Location = New System.Drawing.Point(404, 415)
        Me.PickButton.Name = "PickButton"
        Me.PickButton.Size = New System.Drawing.Size(154, 29)
        Me.PickButton.TabIndex = 29
        Me.PickButton.Text = "Select Graphically..."
        '
        'UpperLeftCheck
        '
        Me.UpperLeftCheck.BackColor = System.Drawing.SystemColors.Window
        Me.UpperLeftCheck.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.UpperLeftCheck.Location = New System.Drawing.Point(420, 350)
        Me.UpperLeftCheck.Name = "UpperLeftCheck"
        Me.UpperLeftCheck.Size = New System.Drawing.Size(15, 15)
        Me.UpperLeftCheck.TabIndex = 25
        Me.UpperLeftCheck.TabStop = False
        '
        'UpperRightCheck
        '
        Me.UpperRightCheck.BackColor = System.Drawing.SystemColors.Window
        Me.UpperRightCheck.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.UpperRightCheck.Location = New System.Drawing.Point(527, 350)
        Me.UpperRightCheck.Name = "UpperRightCheck"
        Me.UpperRightCheck.Size = New System.Drawing.Size(16, 15)
        Me.UpperRightCheck.TabIndex = 26
        Me.UpperRightCheck.TabStop = False
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.SystemColors.Window
        Me.Label11.Location = New System.Drawing.Point(261, 160)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(51, 20)
        Me.Label11.TabIndex = 1
        Me.Label11.Text = "Radius"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'UpperLeftRadius
        '
        Me.UpperLeftRadius.Location = New System.Drawing.Point(317, 158)
        Me.UpperLeftRadius.Name = "UpperLeftRadius"
        Me.UpperLeftRadius.Size = New System.Drawing.Size(62, 22)
        Me.UpperLeftRadius.TabIndex = 2
        Me.UpperLeftRadius.Text = "25"
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.SystemColors.Window
        Me.Label12.Location = New System.Drawing.Point(77, 160)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(51, 20)
        Me.Label12.TabIndex = 1
        Me.Label12.Text = "Radius"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'UpperRightRadius
        '
        Me.UpperRightRadius.Location = New System.Drawing.Point(133, 158)
        Me.UpperRightRadius.Name = "UpperRightRadius"
        Me.UpperRightRadius.Size = New System.Drawing.Size(62, 22)
        Me.UpperRightRadius.TabIndex = 2
        Me.UpperRightRadius.Text = "25"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(368, 36)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(307, 80)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Secondary Roadway"
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(28, 36)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(307, 80)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Primary Roadway"
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.Color.White
        Me.PictureBox2.Location = New System.Drawing.Point(0, 123)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(164, 548)
        Me.PictureBox2.TabIndex = 77
        Me.PictureBox2.TabStop = False
        '
        'RadiusSetAll
        '
        Me.RadiusSetAll.Location = New System.Drawing.Point(865, 54)
        Me.RadiusSetAll.Name = "RadiusSetAll"
        Me.RadiusSetAll.Size = New System.Drawing.Size(62, 25)
        Me.RadiusSetAll.TabIndex = 15
        Me.RadiusSetAll.Text = "Set All"
        '
        'CrossSlopeSetAll
        '
        Me.CrossSlopeSetAll.Location = New System.Drawing.Point(865, 84)
        Me.CrossSlopeSetAll.Name = "CrossSlopeSetAll"
        Me.CrossSlopeSetAll.Size = New System.Drawing.Size(62, 25)
        Me.CrossSlopeSetAll.TabIndex = 18
        Me.CrossSlopeSetAll.Text = "Set All"
        '
        'UpperLeftPanel
        '
        Me.UpperLeftPanel.BackColor = System.Drawing.SystemColors.Window
        Me.UpperLeftPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.UpperLeftSecondarySlopeElev, Me.UpperLeftPrimarySlopeElev, Me.UpperLeftRadius, Me.Label11, Me.PictureBox4})
        Me.UpperLeftPanel.Location = New System.Drawing.Point(0, 128)
        Me.UpperLeftPanel.Name = "UpperLeftPanel"
        Me.UpperLeftPanel.Size = New System.Drawing.Size(430, 262)
        Me.UpperLeftPanel.TabIndex = 21
        '
        'UpperLeftSecondarySlopeElev
        '
        Me.UpperLeftSecondarySlopeElev.BaseElevation = 0
        Me.UpperLeftSecondarySlopeElev.Distance = 0
        Me.UpperLeftSecondarySlopeElev.Elevation = 0
        Me.UpperLeftSecondarySlopeElev.Location = New System.Drawing.Point(188, 5)
        Me.UpperLeftSecondarySlopeElev.Method = CurbReturn.ElevationMethodEnum.BySlope
        Me.UpperLeftSecondarySlopeElev.Name = "UpperLeftSecondarySlopeElev"
        Me.UpperLeftSecondarySlopeElev.Size = New System.Drawing.Size(240, 89)
        Me.UpperLeftSecondarySlopeElev.Slope = -0.02!
        Me.UpperLeftSecondarySlopeElev.TabIndex = 0
        '
        'UpperLeftPrimarySlopeElev
        '
        Me.UpperLeftPrimarySlopeElev.BaseElevation = 0
        Me.UpperLeftPrimarySlopeElev.Distance = 0
        Me.UpperLeftPrimarySlopeElev.Elevation = 0
        Me.UpperLeftPrimarySlopeElev.Location = New System.Drawing.Point(10, 168)
        Me.UpperLeftPrimarySlopeElev.Method = CurbReturn.ElevationMethodEnum.BySlope
        Me.UpperLeftPrimarySlopeElev.Name = "UpperLeftPrimarySlopeElev"
        Me.UpperLeftPrimarySlopeElev.Size = New System.Drawing.Size(241, 94)
        Me.UpperLeftPrimarySlopeElev.Slope = -0.02!
        Me.UpperLeftPrimarySlopeElev.TabIndex = 1
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(251, 94)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(179, 158)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox4.TabIndex = 122
        Me.PictureBox4.TabStop = False
        '
        'UpperRightPanel
        '
        Me.UpperRightPanel.BackColor = System.Drawing.SystemColors.Window
        Me.UpperRightPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.UpperRightPrimarySlopeElev, Me.UpperRightSecondarySlopeElev, Me.Label12, Me.UpperRightRadius, Me.PictureBox5})
        Me.UpperRightPanel.Location = New System.Drawing.Point(507, 123)
        Me.UpperRightPanel.Name = "UpperRightPanel"
        Me.UpperRightPanel.Size = New System.Drawing.Size(473, 267)
        Me.UpperRightPanel.TabIndex = 22
        '
        'UpperRightPrimarySlopeElev
        '
        Me.UpperRightPrimarySlopeElev.BaseElevation = 0
        Me.UpperRightPrimarySlopeElev.Distance = 0
        Me.UpperRightPrimarySlopeElev.Elevation = 0
        Me.UpperRightPrimarySlopeElev.Location = New System.Drawing.Point(205, 178)
        Me.UpperRightPrimarySlopeElev.Method = CurbReturn.ElevationMethodEnum.BySlope
        Me.UpperRightPrimarySlopeElev.Name = "UpperRightPrimarySlopeElev"
        Me.UpperRightPrimarySlopeElev.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.UpperRightPrimarySlopeElev.Size = New System.Drawing.Size(240, 94)
        Me.UpperRightPrimarySlopeElev.Slope = -0.02!
        Me.UpperRightPrimarySlopeElev.TabIndex = 3
        '
        'UpperRightSecondarySlopeElev
        '
        Me.UpperRightSecondarySlopeElev.BaseElevation = 0
        Me.UpperRightSecondarySlopeElev.Distance = 0
        Me.UpperRightSecondarySlopeElev.Elevation = 0
        Me.UpperRightSecondarySlopeElev.Location = New System.Drawing.Point(0, 5)
        Me.UpperRightSecondarySlopeElev.Method = CurbReturn.ElevationMethodEnum.BySlope
        Me.UpperRightSecondarySlopeElev.Name = "UpperRightSecondarySlopeElev"
        Me.UpperRightSecondarySlopeElev.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.UpperRightSecondarySlopeElev.Size = New System.Drawing.Size(241, 94)
        Me.UpperRightSecondarySlopeElev.Slope = -0.02!
        Me.UpperRightSecondarySlopeElev.TabIndex = 0
        '
        'PictureBox5
        '
        Me.PictureBox5.Image = CType(resources.GetObject("PictureBox5.Image"), System.Drawing.Image)
        Me.PictureBox5.Location = New System.Drawing.Point(20, 99)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(185, 158)
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox5.TabIndex = 0
        Me.PictureBox5.TabStop = False
        '
        'LowerLeftPanel
        '
        Me.LowerLeftPanel.BackColor = System.Drawing.SystemColors.Window
        Me.LowerLeftPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.LowerLeftSecondarySlopeElev, Me.LowerLeftPrimarySlopeElev, Me.Label13, Me.LowerLeftRadius, Me.PictureBox6})
        Me.LowerLeftPanel.Location = New System.Drawing.Point(0, 424)
        Me.LowerLeftPanel.Name = "LowerLeftPanel"
        Me.LowerLeftPanel.Size = New System.Drawing.Size(435, 302)
        Me.LowerLeftPanel.TabIndex = 23
        '
        'LowerLeftSecondarySlopeElev
        '
        Me.LowerLeftSecondarySlopeElev.BaseElevation = 0
        Me.LowerLeftSecondarySlopeElev.Distance = 0
        Me.LowerLeftSecondarySlopeElev.Elevation = 0
        Me.LowerLeftSecondarySlopeElev.Location = New System.Drawing.Point(195, 197)
        Me.LowerLeftSecondarySlopeElev.Method = CurbReturn.ElevationMethodEnum.BySlope
        Me.LowerLeftSecondarySlopeElev.Name = "LowerLeftSecondarySlopeElev"
        Me.LowerLeftSecondarySlopeElev.Size = New System.Drawing.Size(240, 94)
        Me.LowerLeftSecondarySlopeElev.Slope = -0.02!
        Me.LowerLeftSecondarySlopeElev.TabIndex = 3
        '
        'LowerLeftPrimarySlopeElev
        '
        Me.LowerLeftPrimarySlopeElev.BaseElevation = 0
        Me.LowerLeftPrimarySlopeElev.Distance = 0
        Me.LowerLeftPrimarySlopeElev.Elevation = 0
        Me.LowerLeftPrimarySlopeElev.Location = New System.Drawing.Point(10, 5)
        Me.LowerLeftPrimarySlopeElev.Method = CurbReturn.ElevationMethodEnum.BySlope
        Me.LowerLeftPrimarySlopeElev.Name = "LowerLeftPrimarySlopeElev"
        Me.LowerLeftPrimarySlopeElev.Size = New System.Drawing.Size(241, 94)
        Me.LowerLeftPrimarySlopeElev.Slope = -0.02!
        Me.LowerLeftPrimarySlopeElev.TabIndex = 0
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.SystemColors.Window
        Me.Label13.Location = New System.Drawing.Point(261, 111)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(51, 20)
        Me.Label13.TabIndex = 1
        Me.Label13.Text = "Radius"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LowerLeftRadius
        '
        Me.LowerLeftRadius.Location = New System.Drawing.Point(317, 109)
        Me.LowerLeftRadius.Name = "LowerLeftRadius"
        Me.LowerLeftRadius.Size = New System.Drawing.Size(62, 22)
        Me.LowerLeftRadius.TabIndex = 2
        Me.LowerLeftRadius.Text = "25"
        '
        'PictureBox6
        '
        Me.PictureBox6.Image = CType(resources.GetObject("PictureBox6.Image"), System.Drawing.Image)
        Me.PictureBox6.Location = New System.Drawing.Point(246, 35)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(194, 172)
        Me.PictureBox6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox6.TabIndex = 0
        Me.PictureBox6.TabStop = False
        '
        'LowerLeftCheck
        '
        Me.LowerLeftCheck.BackColor = System.Drawing.SystemColors.Window
        Me.LowerLeftCheck.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LowerLeftCheck.Location = New System.Drawing.Point(420, 464)
        Me.LowerLeftCheck.Name = "LowerLeftCheck"
        Me.LowerLeftCheck.Size = New System.Drawing.Size(15, 15)
        Me.LowerLeftCheck.TabIndex = 27
        Me.LowerLeftCheck.TabStop = False
        '
        'LowerRightPanel
        '
        Me.LowerRightPanel.BackColor = System.Drawing.SystemColors.Window
        Me.LowerRightPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.LowerRightPrimarySlopeElev, Me.LowerRightSecondarySlopeElev, Me.Label14, Me.LowerRightRadius, Me.PictureBox7})
        Me.LowerRightPanel.Location = New System.Drawing.Point(507, 424)
        Me.LowerRightPanel.Name = "LowerRightPanel"
        Me.LowerRightPanel.Size = New System.Drawing.Size(473, 297)
        Me.LowerRightPanel.TabIndex = 24
        '
        'LowerRightPrimarySlopeElev
        '
        Me.LowerRightPrimarySlopeElev.BaseElevation = 0
        Me.LowerRightPrimarySlopeElev.Distance = 0
        Me.LowerRightPrimarySlopeElev.Elevation = 0
        Me.LowerRightPrimarySlopeElev.Location = New System.Drawing.Point(205, 5)
        Me.LowerRightPrimarySlopeElev.Method = CurbReturn.ElevationMethodEnum.BySlope
        Me.LowerRightPrimarySlopeElev.Name = "LowerRightPrimarySlopeElev"
        Me.LowerRightPrimarySlopeElev.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.LowerRightPrimarySlopeElev.Size = New System.Drawing.Size(239, 94)
        Me.LowerRightPrimarySlopeElev.Slope = -0.02!
        Me.LowerRightPrimarySlopeElev.TabIndex = 0
        '
        'LowerRightSecondarySlopeElev
        '
        Me.LowerRightSecondarySlopeElev.BaseElevation = 0
        Me.LowerRightSecondarySlopeElev.Distance = 0
        Me.LowerRightSecondarySlopeElev.Elevation = 0
        Me.LowerRightSecondarySlopeElev.Location = New System.Drawing.Point(20, 197)
        Me.LowerRightSecondarySlopeElev.Method = CurbReturn.ElevationMethodEnum.BySlope
        Me.LowerRightSecondarySlopeElev.Name = "LowerRightSecondarySlopeElev"
        Me.LowerRightSecondarySlopeElev.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.LowerRightSecondarySlopeElev.Size = New System.Drawing.Size(241, 94)
        Me.LowerRightSecondarySlopeElev.Slope = -0.02!
        Me.LowerRightSecondarySlopeElev.TabIndex = 3
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.SystemColors.Window
        Me.Label14.Location = New System.Drawing.Point(77, 111)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(51, 20)
        Me.Label14.TabIndex = 1
        Me.Label14.Text = "Radius"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LowerRightRadius
        '
        Me.LowerRightRadius.Location = New System.Drawing.Point(133, 109)
        Me.LowerRightRadius.Name = "LowerRightRadius"
        Me.LowerRightRadius.Size = New System.Drawing.Size(62, 22)
        Me.LowerRightRadius.TabIndex = 2
        Me.LowerRightRadius.Text = "25"
        '
        'PictureBox7
        '
        Me.PictureBox7.Image = CType(resources.GetObject("PictureBox7.Image"), System.Drawing.Image)
        Me.PictureBox7.Location = New System.Drawing.Point(36, 25)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(184, 177)
        Me.PictureBox7.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox7.TabIndex = 140
        Me.PictureBox7.TabStop = False
        '
        'LowerRightCheck
        '
        Me.LowerRightCheck.BackColor = System.Drawing.SystemColors.Window
        Me.LowerRightCheck.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LowerRightCheck.Location = New System.Drawing.Point(527, 464)
        Me.LowerRightCheck.Name = "LowerRightCheck"
        Me.LowerRightCheck.Size = New System.Drawing.Size(16, 15)
        Me.LowerRightCheck.TabIndex = 28
        Me.LowerRightCheck.TabStop = False
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.SystemColors.Control
        Me.Label18.Location = New System.Drawing.Point(742, 57)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(52, 19)
        Me.Label18.TabIndex = 13
        Me.Label18.Text = "Radius"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'RadiusAll
        '
        Me.RadiusAll.Location = New System.Drawing.Point(799, 54)
        Me.RadiusAll.Name = "RadiusAll"
        Me.RadiusAll.Size = New System.Drawing.Size(61, 22)
        Me.RadiusAll.TabIndex = 14
        Me.RadiusAll.Text = "25"
        '
        'SlopeAll
        '
        Me.SlopeAll.Location = New System.Drawing.Point(799, 84)
        Me.SlopeAll.Name = "SlopeAll"
        Me.SlopeAll.Size = New System.Drawing.Size(61, 22)
        Me.SlopeAll.TabIndex = 17
        Me.SlopeAll.Text = "-0.02"
        '
        'Label19
        '
        Me.Label19.BackColor = System.Drawing.SystemColors.Control
        Me.Label19.Location = New System.Drawing.Point(707, 86)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(87, 20)
        Me.Label19.TabIndex = 16
        Me.Label19.Text = "Cross Slope"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox3.Controls.AddRange(New System.Windows.Forms.Control() {Me.WidthAll, Me.Label6, Me.WidthSetAll})
        Me.GroupBox3.Location = New System.Drawing.Point(691, 10)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(251, 104)
        Me.GroupBox3.TabIndex = 12
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Set All"
        '
        'WidthAll
        '
        Me.WidthAll.Location = New System.Drawing.Point(108, 17)
        Me.WidthAll.Name = "WidthAll"
        Me.WidthAll.Size = New System.Drawing.Size(61, 22)
        Me.WidthAll.TabIndex = 1
        Me.WidthAll.Text = "12"
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.SystemColors.Control
        Me.Label6.Location = New System.Drawing.Point(51, 20)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(51, 19)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Width"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'WidthSetAll
        '
        Me.WidthSetAll.Location = New System.Drawing.Point(174, 17)
        Me.WidthSetAll.Name = "WidthSetAll"
        Me.WidthSetAll.Size = New System.Drawing.Size(62, 25)
        Me.WidthSetAll.TabIndex = 2
        Me.WidthSetAll.Text = "Set All"
        '
        'PictureBox8
        '
        Me.PictureBox8.BackColor = System.Drawing.SystemColors.Window
        Me.PictureBox8.Location = New System.Drawing.Point(-10, 671)
        Me.PictureBox8.Name = "PictureBox8"
        Me.PictureBox8.Size = New System.Drawing.Size(809, 50)
        Me.PictureBox8.TabIndex = 132
        Me.PictureBox8.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(164, 123)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(660, 553)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 34
        Me.PictureBox1.TabStop = False
        '
        'PictureBox3
        '
        Me.PictureBox3.BackColor = System.Drawing.SystemColors.Window
        Me.PictureBox3.Location = New System.Drawing.Point(824, 123)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(133, 563)
        Me.PictureBox3.TabIndex = 134
        Me.PictureBox3.TabStop = False
        '
        'PictureBox9
        '
        Me.PictureBox9.BackColor = System.Drawing.Color.White
        Me.PictureBox9.Location = New System.Drawing.Point(952, 372)
        Me.PictureBox9.Name = "PictureBox9"
        Me.PictureBox9.Size = New System.Drawing.Size(36, 60)
        Me.PictureBox9.TabIndex = 135
        Me.PictureBox9.TabStop = False
        '
        'IntersectionForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(960, 704)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.LowerLeftCheck, Me.PickButton, Me.LowerRightCheck, Me.UpperRightCheck, Me.UpperLeftCheck, Me.Label19, Me.RadiusAll, Me.Label18, Me.RadiusSetAll, Me.CrossSlopeSetAll, Me.SlopeAll, Me.GroupBox3, Me.LowerLeftPanel, Me.UpperRightPanel, Me.UpperLeftPanel, Me.Profile2Combo, Me.Alignment2Combo, Me.Label4, Me.Label5, Me.Profile1Combo, Me.Alignment1Combo, Me.SiteCombo, Me.CancelBtn, Me.OKButton, Me.Label3, Me.Label2, Me.Label1, Me.GroupBox1, Me.GroupBox2, Me.PictureBox2, Me.LowerRightPanel, Me.PictureBox8, Me.PictureBox1, Me.PictureBox3, Me.PictureBox9})
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "IntersectionForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Intersection Builder"
        Me.UpperLeftPanel.ResumeLayout(False)
        Me.UpperRightPanel.ResumeLayout(False)
        Me.LowerLeftPanel.ResumeLayout(False)
        Me.LowerRightPanel.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents SiteCombo As Fenritia.Civil3D.Controls.SiteComboBox
    Friend WithEvents Alignment1Combo As Fenritia.Civil3D.Controls.AlignmentComboBox
    Friend WithEvents Profile2Combo As Fenritia.Civil3D.Controls.ProfileComboBox
    Friend WithEvents Alignment2Combo As Fenritia.Civil3D.Controls.AlignmentComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Profile1Combo As Fenritia.Civil3D.Controls.ProfileComboBox
    Friend WithEvents PickButton As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents UpperLeftCheck As System.Windows.Forms.CheckBox
    Friend WithEvents UpperRightCheck As System.Windows.Forms.CheckBox
    Friend WithEvents UpperLeftRadius As System.Windows.Forms.TextBox
    Friend WithEvents UpperRightRadius As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents RadiusSetAll As System.Windows.Forms.Button
    Friend WithEvents CrossSlopeSetAll As System.Windows.Forms.Button
    Friend WithEvents UpperLeftPanel As System.Windows.Forms.Panel
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents UpperRightPanel As System.Windows.Forms.Panel
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents LowerLeftRadius As System.Windows.Forms.TextBox
    Friend WithEvents LowerLeftCheck As System.Windows.Forms.CheckBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents LowerRightRadius As System.Windows.Forms.TextBox
    Friend WithEvents LowerRightCheck As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox7 As System.Windows.Forms.PictureBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents LowerLeftPanel As System.Windows.Forms.Panel
    Friend WithEvents LowerRightPanel As System.Windows.Forms.Panel
    Friend WithEvents UpperLeftSecondarySlopeElev As Fenritia.Civil3D.Controls.SlopeElevationControl
    Friend WithEvents PictureBox8 As System.Windows.Forms.PictureBox
    Friend WithEvents UpperLeftPrimarySlopeElev As Fenritia.Civil3D.Controls.SlopeElevationControl
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents LowerLeftPrimarySlopeElev As Fenritia.Civil3D.Controls.SlopeElevationControl
    Friend WithEvents LowerLeftSecondarySlopeElev As Fenritia.Civil3D.Controls.SlopeElevationControl
    Friend WithEvents LowerRightSecondarySlopeElev As Fenritia.Civil3D.Controls.SlopeElevationControl
    Friend WithEvents LowerRightPrimarySlopeElev As Fenritia.Civil3D.Controls.SlopeElevationControl
    Friend WithEvents UpperRightSecondarySlopeElev As Fenritia.Civil3D.Controls.SlopeElevationControl
    Friend WithEvents UpperRightPrimarySlopeElev As Fenritia.Civil3D.Controls.SlopeElevationControl
    Friend WithEvents RadiusAll As System.Windows.Forms.TextBox
    Friend WithEvents SlopeAll As System.Windows.Forms.TextBox
    Friend WithEvents WidthAll As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents WidthSetAll As System.Windows.Forms.Button
    Friend WithEvents PictureBox9 As System.Windows.Forms.PictureBox
End Class
