<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmConfiguracion
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents cmdAceptar As System.Windows.Forms.Button
	Public WithEvents Image1 As System.Windows.Forms.PictureBox
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents Timer1 As System.Windows.Forms.Timer
	Public WithEvents txtMaxLength As System.Windows.Forms.TextBox
	Public WithEvents txtDyno As System.Windows.Forms.TextBox
	Public WithEvents _lblEtiqueta_10 As System.Windows.Forms.Label
	Public WithEvents _lblEtiqueta_0 As System.Windows.Forms.Label
	Public WithEvents _lblEtiqueta_1 As System.Windows.Forms.Label
	Public WithEvents _frame_0 As System.Windows.Forms.GroupBox
	Public WithEvents tab_Machine As System.Windows.Forms.TabPage
	Public WithEvents cmbIdioma As System.Windows.Forms.ComboBox
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Public WithEvents chkApaisado As System.Windows.Forms.CheckBox
	Public WithEvents chkprint_colors As System.Windows.Forms.CheckBox
	Public WithEvents _frame_6 As System.Windows.Forms.GroupBox
	Public WithEvents Frame3 As System.Windows.Forms.GroupBox
	Public WithEvents tab_Options As System.Windows.Forms.TabPage
	Public WithEvents tab_Colours As System.Windows.Forms.TabPage
	Public WithEvents pestaña As System.Windows.Forms.TabControl
	Public WithEvents chkInvert As System.Windows.Forms.CheckBox
	Friend WithEvents txtThickness As System.Windows.Forms.TextBox
	Friend WithEvents Label9 As System.Windows.Forms.Label
	Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
	Public WithEvents optDetailed As System.Windows.Forms.RadioButton
	Public WithEvents optScreenshot As System.Windows.Forms.RadioButton
	Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
	Public WithEvents optEvery As System.Windows.Forms.RadioButton
	Public WithEvents optMaximum As System.Windows.Forms.RadioButton
	Public WithEvents chkTemperature As System.Windows.Forms.CheckBox
	Public WithEvents lblSpeedConf As System.Windows.Forms.Label
	Public WithEvents txtSpeedConf As System.Windows.Forms.TextBox
	Public WithEvents _frame_TC As System.Windows.Forms.GroupBox
	Public WithEvents Label10 As System.Windows.Forms.Label
	Public WithEvents cmbOffset As System.Windows.Forms.ComboBox
	Public WithEvents chkAutoSave As System.Windows.Forms.CheckBox
	Public WithEvents cmbCOM As System.Windows.Forms.ComboBox
	Public WithEvents Label15 As System.Windows.Forms.Label
	Public WithEvents Label14 As System.Windows.Forms.Label
	Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
	Public WithEvents txtLoadCellDelay As System.Windows.Forms.TextBox
	Public WithEvents lblLoadCellDelay As System.Windows.Forms.Label
	Public WithEvents txtFilter As System.Windows.Forms.TextBox
	Public WithEvents lblFilter As System.Windows.Forms.Label
	Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
	Public WithEvents txtPeakThreshold As System.Windows.Forms.TextBox
	Public WithEvents lblPeakThreshold As System.Windows.Forms.Label
	Public WithEvents lblRPMConf As System.Windows.Forms.Label
	Public WithEvents txtRPMConf As System.Windows.Forms.TextBox
	Public WithEvents Label17 As System.Windows.Forms.Label
	Public WithEvents cmbVel As System.Windows.Forms.ComboBox
	Public WithEvents Label12 As System.Windows.Forms.Label
	Public WithEvents cmbForce As System.Windows.Forms.ComboBox
	Public WithEvents Label19 As System.Windows.Forms.Label
	Public WithEvents cmbTemp As System.Windows.Forms.ComboBox
	Friend WithEvents Label21 As System.Windows.Forms.Label
	Friend WithEvents txtBackground As System.Windows.Forms.TextBox
	Friend WithEvents txtDotLinesColour As System.Windows.Forms.TextBox
	Friend WithEvents Label20 As System.Windows.Forms.Label
	Public WithEvents chkMultiSpeedColour As System.Windows.Forms.CheckBox
	Friend WithEvents txtTempColor As System.Windows.Forms.TextBox
	Friend WithEvents Label22 As System.Windows.Forms.Label
	Public WithEvents GroupBox2 As System.Windows.Forms.GroupBox
	Public WithEvents cmdTestMin As System.Windows.Forms.Button
	Public WithEvents cmdTestMax As System.Windows.Forms.Button
	Public WithEvents txtMinPWM As System.Windows.Forms.TextBox
	Public WithEvents Label8 As System.Windows.Forms.Label
	Public WithEvents txtMaxRPM As System.Windows.Forms.TextBox
	Public WithEvents Label7 As System.Windows.Forms.Label
	Public WithEvents chkShowZeroFPV As System.Windows.Forms.CheckBox
	Public WithEvents chkShowCirclesPFV As System.Windows.Forms.CheckBox
	Public WithEvents chkChangeDir As System.Windows.Forms.CheckBox
	Friend WithEvents txtBDC As System.Windows.Forms.TextBox
	Friend WithEvents txtMiddle As System.Windows.Forms.TextBox
	Friend WithEvents txtTDC As System.Windows.Forms.TextBox
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents _frame_2 As System.Windows.Forms.GroupBox
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Public WithEvents lblSensorLength As System.Windows.Forms.Label
	Public WithEvents txtSensorLength As System.Windows.Forms.TextBox
	Public WithEvents txtTChazard As System.Windows.Forms.TextBox
	Public WithEvents txtTCwarning As System.Windows.Forms.TextBox
	Public WithEvents Label5 As System.Windows.Forms.Label
	Public WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents txtTCcold As System.Windows.Forms.TextBox
	Public WithEvents lblLabel10 As System.Windows.Forms.Label
	Public WithEvents chkWaitStableSpeed As System.Windows.Forms.CheckBox
	Friend WithEvents grd As System.Windows.Forms.DataGridView
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfiguracion))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtMaxLength = New System.Windows.Forms.TextBox
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.Image1 = New System.Windows.Forms.PictureBox
        Me.pestaña = New System.Windows.Forms.TabControl
        Me.tab_Machine = New System.Windows.Forms.TabPage
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.txtBDC = New System.Windows.Forms.TextBox
        Me.txtMiddle = New System.Windows.Forms.TextBox
        Me.txtTDC = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdTestMin = New System.Windows.Forms.Button
        Me.cmdTestMax = New System.Windows.Forms.Button
        Me.txtMinPWM = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtMaxRPM = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me._frame_TC = New System.Windows.Forms.GroupBox
        Me.txtTCcold = New System.Windows.Forms.TextBox
        Me.lblLabel10 = New System.Windows.Forms.Label
        Me.txtTChazard = New System.Windows.Forms.TextBox
        Me.txtTCwarning = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.cmbOffset = New System.Windows.Forms.ComboBox
        Me._frame_0 = New System.Windows.Forms.GroupBox
        Me.chkInvert = New System.Windows.Forms.CheckBox
        Me.txtDyno = New System.Windows.Forms.TextBox
        Me._lblEtiqueta_10 = New System.Windows.Forms.Label
        Me._lblEtiqueta_0 = New System.Windows.Forms.Label
        Me._lblEtiqueta_1 = New System.Windows.Forms.Label
        Me._frame_2 = New System.Windows.Forms.GroupBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.lblSensorLength = New System.Windows.Forms.Label
        Me.txtSensorLength = New System.Windows.Forms.TextBox
        Me.tab_Options = New System.Windows.Forms.TabPage
        Me.GroupBox7 = New System.Windows.Forms.GroupBox
        Me.chkWaitStableSpeed = New System.Windows.Forms.CheckBox
        Me.chkChangeDir = New System.Windows.Forms.CheckBox
        Me.chkShowCirclesPFV = New System.Windows.Forms.CheckBox
        Me.chkShowZeroFPV = New System.Windows.Forms.CheckBox
        Me.txtPeakThreshold = New System.Windows.Forms.TextBox
        Me.lblPeakThreshold = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.txtLoadCellDelay = New System.Windows.Forms.TextBox
        Me.lblLoadCellDelay = New System.Windows.Forms.Label
        Me.txtFilter = New System.Windows.Forms.TextBox
        Me.lblFilter = New System.Windows.Forms.Label
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.optEvery = New System.Windows.Forms.RadioButton
        Me.optMaximum = New System.Windows.Forms.RadioButton
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.optDetailed = New System.Windows.Forms.RadioButton
        Me.optScreenshot = New System.Windows.Forms.RadioButton
        Me.Frame2 = New System.Windows.Forms.GroupBox
        Me.chkAutoSave = New System.Windows.Forms.CheckBox
        Me.cmbCOM = New System.Windows.Forms.ComboBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.cmbIdioma = New System.Windows.Forms.ComboBox
        Me._frame_6 = New System.Windows.Forms.GroupBox
        Me.chkTemperature = New System.Windows.Forms.CheckBox
        Me.chkApaisado = New System.Windows.Forms.CheckBox
        Me.chkprint_colors = New System.Windows.Forms.CheckBox
        Me.Frame3 = New System.Windows.Forms.GroupBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.cmbTemp = New System.Windows.Forms.ComboBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.cmbVel = New System.Windows.Forms.ComboBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.cmbForce = New System.Windows.Forms.ComboBox
        Me.tab_Colours = New System.Windows.Forms.TabPage
        Me.txtTempColor = New System.Windows.Forms.TextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.chkMultiSpeedColour = New System.Windows.Forms.CheckBox
        Me.txtDotLinesColour = New System.Windows.Forms.TextBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.txtBackground = New System.Windows.Forms.TextBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.txtThickness = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.grd = New System.Windows.Forms.DataGridView
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblSpeedConf = New System.Windows.Forms.Label
        Me.txtSpeedConf = New System.Windows.Forms.TextBox
        Me.cmdAceptar = New System.Windows.Forms.Button
        Me.lblRPMConf = New System.Windows.Forms.Label
        Me.txtRPMConf = New System.Windows.Forms.TextBox
        Me.Frame1.SuspendLayout()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pestaña.SuspendLayout()
        Me.tab_Machine.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me._frame_TC.SuspendLayout()
        Me._frame_0.SuspendLayout()
        Me._frame_2.SuspendLayout()
        Me.tab_Options.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.Frame2.SuspendLayout()
        Me._frame_6.SuspendLayout()
        Me.Frame3.SuspendLayout()
        Me.tab_Colours.SuspendLayout()
        CType(Me.grd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtMaxLength
        '
        Me.txtMaxLength.AcceptsReturn = True
        Me.txtMaxLength.BackColor = System.Drawing.SystemColors.Window
        Me.txtMaxLength.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMaxLength.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMaxLength.Location = New System.Drawing.Point(102, 50)
        Me.txtMaxLength.MaxLength = 0
        Me.txtMaxLength.Name = "txtMaxLength"
        Me.txtMaxLength.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMaxLength.Size = New System.Drawing.Size(43, 20)
        Me.txtMaxLength.TabIndex = 1
        Me.txtMaxLength.Text = "0"
        Me.txtMaxLength.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ToolTip1.SetToolTip(Me.txtMaxLength, "Maximo tiempo en segundos")
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.Image1)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(14, 3)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(549, 92)
        Me.Frame1.TabIndex = 0
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "SHOCK ANALYZER V2.0"
        '
        'Image1
        '
        Me.Image1.BackColor = System.Drawing.Color.Black
        Me.Image1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.Image = CType(resources.GetObject("Image1.Image"), System.Drawing.Image)
        Me.Image1.Location = New System.Drawing.Point(10, 20)
        Me.Image1.Name = "Image1"
        Me.Image1.Size = New System.Drawing.Size(535, 66)
        Me.Image1.TabIndex = 0
        Me.Image1.TabStop = False
        '
        'pestaña
        '
        Me.pestaña.Controls.Add(Me.tab_Machine)
        Me.pestaña.Controls.Add(Me.tab_Options)
        Me.pestaña.Controls.Add(Me.tab_Colours)
        Me.pestaña.ItemSize = New System.Drawing.Size(42, 18)
        Me.pestaña.Location = New System.Drawing.Point(8, 102)
        Me.pestaña.Name = "pestaña"
        Me.pestaña.SelectedIndex = 1
        Me.pestaña.Size = New System.Drawing.Size(559, 336)
        Me.pestaña.TabIndex = 1
        '
        'tab_Machine
        '
        Me.tab_Machine.Controls.Add(Me.GroupBox2)
        Me.tab_Machine.Controls.Add(Me._frame_TC)
        Me.tab_Machine.Controls.Add(Me._frame_0)
        Me.tab_Machine.Controls.Add(Me._frame_2)
        Me.tab_Machine.Location = New System.Drawing.Point(4, 22)
        Me.tab_Machine.Name = "tab_Machine"
        Me.tab_Machine.Size = New System.Drawing.Size(551, 310)
        Me.tab_Machine.TabIndex = 0
        Me.tab_Machine.Text = "Machine"
        Me.tab_Machine.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox2.Controls.Add(Me.txtBDC)
        Me.GroupBox2.Controls.Add(Me.txtMiddle)
        Me.GroupBox2.Controls.Add(Me.txtTDC)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.cmdTestMin)
        Me.GroupBox2.Controls.Add(Me.cmdTestMax)
        Me.GroupBox2.Controls.Add(Me.txtMinPWM)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.txtMaxRPM)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupBox2.Location = New System.Drawing.Point(12, 215)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBox2.Size = New System.Drawing.Size(539, 92)
        Me.GroupBox2.TabIndex = 37
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Tag = "141"
        Me.GroupBox2.Text = "Variable Speed Drive (Open Loop)"
        '
        'txtBDC
        '
        Me.txtBDC.BackColor = System.Drawing.Color.Black
        Me.txtBDC.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBDC.ForeColor = System.Drawing.Color.Lime
        Me.txtBDC.Location = New System.Drawing.Point(431, 59)
        Me.txtBDC.Name = "txtBDC"
        Me.txtBDC.Size = New System.Drawing.Size(59, 20)
        Me.txtBDC.TabIndex = 51
        Me.txtBDC.Text = "0"
        Me.txtBDC.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtMiddle
        '
        Me.txtMiddle.BackColor = System.Drawing.Color.Black
        Me.txtMiddle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMiddle.ForeColor = System.Drawing.Color.Lime
        Me.txtMiddle.Location = New System.Drawing.Point(431, 39)
        Me.txtMiddle.Name = "txtMiddle"
        Me.txtMiddle.Size = New System.Drawing.Size(59, 20)
        Me.txtMiddle.TabIndex = 50
        Me.txtMiddle.Text = "0"
        Me.txtMiddle.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtTDC
        '
        Me.txtTDC.BackColor = System.Drawing.Color.Black
        Me.txtTDC.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTDC.ForeColor = System.Drawing.Color.Lime
        Me.txtTDC.Location = New System.Drawing.Point(431, 19)
        Me.txtTDC.Name = "txtTDC"
        Me.txtTDC.Size = New System.Drawing.Size(59, 20)
        Me.txtTDC.TabIndex = 49
        Me.txtTDC.Text = "0"
        Me.txtTDC.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(396, 60)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 13)
        Me.Label3.TabIndex = 48
        Me.Label3.Text = "BDC"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(387, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 13)
        Me.Label2.TabIndex = 47
        Me.Label2.Text = "Middle"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(396, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(29, 13)
        Me.Label1.TabIndex = 46
        Me.Label1.Text = "TDC"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdTestMin
        '
        Me.cmdTestMin.BackColor = System.Drawing.Color.Green
        Me.cmdTestMin.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdTestMin.ForeColor = System.Drawing.Color.White
        Me.cmdTestMin.Location = New System.Drawing.Point(237, 53)
        Me.cmdTestMin.Name = "cmdTestMin"
        Me.cmdTestMin.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdTestMin.Size = New System.Drawing.Size(50, 25)
        Me.cmdTestMin.TabIndex = 45
        Me.cmdTestMin.Tag = "146"
        Me.cmdTestMin.Text = "Test"
        Me.cmdTestMin.UseVisualStyleBackColor = False
        '
        'cmdTestMax
        '
        Me.cmdTestMax.BackColor = System.Drawing.Color.Green
        Me.cmdTestMax.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdTestMax.ForeColor = System.Drawing.Color.White
        Me.cmdTestMax.Location = New System.Drawing.Point(237, 25)
        Me.cmdTestMax.Name = "cmdTestMax"
        Me.cmdTestMax.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdTestMax.Size = New System.Drawing.Size(50, 25)
        Me.cmdTestMax.TabIndex = 44
        Me.cmdTestMax.Tag = "146"
        Me.cmdTestMax.Text = "Test"
        Me.cmdTestMax.UseVisualStyleBackColor = False
        '
        'txtMinPWM
        '
        Me.txtMinPWM.AcceptsReturn = True
        Me.txtMinPWM.BackColor = System.Drawing.SystemColors.Window
        Me.txtMinPWM.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMinPWM.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMinPWM.Location = New System.Drawing.Point(167, 56)
        Me.txtMinPWM.MaxLength = 0
        Me.txtMinPWM.Name = "txtMinPWM"
        Me.txtMinPWM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMinPWM.Size = New System.Drawing.Size(56, 20)
        Me.txtMinPWM.TabIndex = 27
        Me.txtMinPWM.Text = "0"
        Me.txtMinPWM.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.SystemColors.Control
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(13, 60)
        Me.Label8.Name = "Label8"
        Me.Label8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label8.Size = New System.Drawing.Size(54, 13)
        Me.Label8.TabIndex = 28
        Me.Label8.Tag = "158"
        Me.Label8.Text = "Min PWM"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMaxRPM
        '
        Me.txtMaxRPM.AcceptsReturn = True
        Me.txtMaxRPM.BackColor = System.Drawing.SystemColors.Window
        Me.txtMaxRPM.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMaxRPM.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMaxRPM.Location = New System.Drawing.Point(167, 28)
        Me.txtMaxRPM.MaxLength = 0
        Me.txtMaxRPM.Name = "txtMaxRPM"
        Me.txtMaxRPM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMaxRPM.Size = New System.Drawing.Size(56, 20)
        Me.txtMaxRPM.TabIndex = 6
        Me.txtMaxRPM.Text = "0"
        Me.txtMaxRPM.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.SystemColors.Control
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(13, 32)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label7.Size = New System.Drawing.Size(89, 13)
        Me.Label7.TabIndex = 26
        Me.Label7.Tag = "140"
        Me.Label7.Text = "Max Output RPM"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_frame_TC
        '
        Me._frame_TC.BackColor = System.Drawing.SystemColors.Control
        Me._frame_TC.Controls.Add(Me.txtTCcold)
        Me._frame_TC.Controls.Add(Me.lblLabel10)
        Me._frame_TC.Controls.Add(Me.txtTChazard)
        Me._frame_TC.Controls.Add(Me.txtTCwarning)
        Me._frame_TC.Controls.Add(Me.Label5)
        Me._frame_TC.Controls.Add(Me.Label4)
        Me._frame_TC.Controls.Add(Me.Label10)
        Me._frame_TC.Controls.Add(Me.cmbOffset)
        Me._frame_TC.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frame_TC.Location = New System.Drawing.Point(278, 93)
        Me._frame_TC.Name = "_frame_TC"
        Me._frame_TC.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frame_TC.Size = New System.Drawing.Size(269, 116)
        Me._frame_TC.TabIndex = 36
        Me._frame_TC.TabStop = False
        Me._frame_TC.Tag = ""
        Me._frame_TC.Text = "Thermocouple"
        '
        'txtTCcold
        '
        Me.txtTCcold.AcceptsReturn = True
        Me.txtTCcold.BackColor = System.Drawing.SystemColors.Window
        Me.txtTCcold.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTCcold.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTCcold.Location = New System.Drawing.Point(133, 46)
        Me.txtTCcold.MaxLength = 0
        Me.txtTCcold.Name = "txtTCcold"
        Me.txtTCcold.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTCcold.Size = New System.Drawing.Size(43, 20)
        Me.txtTCcold.TabIndex = 13
        Me.txtTCcold.Text = "0"
        Me.txtTCcold.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblLabel10
        '
        Me.lblLabel10.AutoSize = True
        Me.lblLabel10.BackColor = System.Drawing.SystemColors.Control
        Me.lblLabel10.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLabel10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLabel10.Location = New System.Drawing.Point(24, 49)
        Me.lblLabel10.Name = "lblLabel10"
        Me.lblLabel10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLabel10.Size = New System.Drawing.Size(57, 13)
        Me.lblLabel10.TabIndex = 35
        Me.lblLabel10.Tag = ""
        Me.lblLabel10.Text = "Cold Level"
        Me.lblLabel10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTChazard
        '
        Me.txtTChazard.AcceptsReturn = True
        Me.txtTChazard.BackColor = System.Drawing.SystemColors.Window
        Me.txtTChazard.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTChazard.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTChazard.Location = New System.Drawing.Point(133, 90)
        Me.txtTChazard.MaxLength = 0
        Me.txtTChazard.Name = "txtTChazard"
        Me.txtTChazard.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTChazard.Size = New System.Drawing.Size(43, 20)
        Me.txtTChazard.TabIndex = 15
        Me.txtTChazard.Text = "0"
        Me.txtTChazard.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtTCwarning
        '
        Me.txtTCwarning.AcceptsReturn = True
        Me.txtTCwarning.BackColor = System.Drawing.SystemColors.Window
        Me.txtTCwarning.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtTCwarning.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTCwarning.Location = New System.Drawing.Point(133, 67)
        Me.txtTCwarning.MaxLength = 0
        Me.txtTCwarning.Name = "txtTCwarning"
        Me.txtTCwarning.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtTCwarning.Size = New System.Drawing.Size(43, 20)
        Me.txtTCwarning.TabIndex = 14
        Me.txtTCwarning.Text = "0"
        Me.txtTCwarning.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(24, 91)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(99, 13)
        Me.Label5.TabIndex = 33
        Me.Label5.Tag = ""
        Me.Label5.Text = "Hazard Level (stop)"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(24, 70)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(76, 13)
        Me.Label4.TabIndex = 32
        Me.Label4.Tag = ""
        Me.Label4.Text = "Warning Level"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.SystemColors.Control
        Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(24, 22)
        Me.Label10.Name = "Label10"
        Me.Label10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label10.Size = New System.Drawing.Size(67, 13)
        Me.Label10.TabIndex = 31
        Me.Label10.Tag = "160"
        Me.Label10.Text = "Offset Adjust"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbOffset
        '
        Me.cmbOffset.BackColor = System.Drawing.SystemColors.Window
        Me.cmbOffset.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbOffset.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOffset.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbOffset.Location = New System.Drawing.Point(133, 19)
        Me.cmbOffset.Name = "cmbOffset"
        Me.cmbOffset.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbOffset.Size = New System.Drawing.Size(56, 21)
        Me.cmbOffset.TabIndex = 12
        '
        '_frame_0
        '
        Me._frame_0.BackColor = System.Drawing.SystemColors.Control
        Me._frame_0.Controls.Add(Me.chkInvert)
        Me._frame_0.Controls.Add(Me.txtMaxLength)
        Me._frame_0.Controls.Add(Me.txtDyno)
        Me._frame_0.Controls.Add(Me._lblEtiqueta_10)
        Me._frame_0.Controls.Add(Me._lblEtiqueta_0)
        Me._frame_0.Controls.Add(Me._lblEtiqueta_1)
        Me._frame_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frame_0.Location = New System.Drawing.Point(10, 7)
        Me._frame_0.Name = "_frame_0"
        Me._frame_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frame_0.Size = New System.Drawing.Size(537, 81)
        Me._frame_0.TabIndex = 6
        Me._frame_0.TabStop = False
        Me._frame_0.Tag = "71"
        Me._frame_0.Text = "Machine"
        '
        'chkInvert
        '
        Me.chkInvert.BackColor = System.Drawing.SystemColors.Control
        Me.chkInvert.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkInvert.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkInvert.Location = New System.Drawing.Point(208, 53)
        Me.chkInvert.Name = "chkInvert"
        Me.chkInvert.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkInvert.Size = New System.Drawing.Size(116, 15)
        Me.chkInvert.TabIndex = 2
        Me.chkInvert.Tag = "109"
        Me.chkInvert.Text = "Invert Load Cell"
        Me.chkInvert.UseVisualStyleBackColor = False
        Me.chkInvert.Visible = False
        '
        'txtDyno
        '
        Me.txtDyno.AcceptsReturn = True
        Me.txtDyno.BackColor = System.Drawing.SystemColors.Window
        Me.txtDyno.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDyno.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDyno.Location = New System.Drawing.Point(78, 19)
        Me.txtDyno.MaxLength = 0
        Me.txtDyno.Name = "txtDyno"
        Me.txtDyno.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDyno.Size = New System.Drawing.Size(396, 20)
        Me.txtDyno.TabIndex = 0
        '
        '_lblEtiqueta_10
        '
        Me._lblEtiqueta_10.AutoSize = True
        Me._lblEtiqueta_10.BackColor = System.Drawing.SystemColors.Control
        Me._lblEtiqueta_10.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEtiqueta_10.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblEtiqueta_10.Location = New System.Drawing.Point(151, 53)
        Me._lblEtiqueta_10.Name = "_lblEtiqueta_10"
        Me._lblEtiqueta_10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEtiqueta_10.Size = New System.Drawing.Size(24, 13)
        Me._lblEtiqueta_10.TabIndex = 15
        Me._lblEtiqueta_10.Text = "sec"
        '
        '_lblEtiqueta_0
        '
        Me._lblEtiqueta_0.AutoSize = True
        Me._lblEtiqueta_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblEtiqueta_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEtiqueta_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblEtiqueta_0.Location = New System.Drawing.Point(11, 53)
        Me._lblEtiqueta_0.Name = "_lblEtiqueta_0"
        Me._lblEtiqueta_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEtiqueta_0.Size = New System.Drawing.Size(87, 13)
        Me._lblEtiqueta_0.TabIndex = 14
        Me._lblEtiqueta_0.Tag = "27"
        Me._lblEtiqueta_0.Text = "Max Test Length"
        Me._lblEtiqueta_0.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_lblEtiqueta_1
        '
        Me._lblEtiqueta_1.AutoSize = True
        Me._lblEtiqueta_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblEtiqueta_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblEtiqueta_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblEtiqueta_1.Location = New System.Drawing.Point(11, 22)
        Me._lblEtiqueta_1.Name = "_lblEtiqueta_1"
        Me._lblEtiqueta_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblEtiqueta_1.Size = New System.Drawing.Size(61, 13)
        Me._lblEtiqueta_1.TabIndex = 7
        Me._lblEtiqueta_1.Tag = "37"
        Me._lblEtiqueta_1.Text = "Dyno name"
        Me._lblEtiqueta_1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_frame_2
        '
        Me._frame_2.BackColor = System.Drawing.SystemColors.Control
        Me._frame_2.Controls.Add(Me.Label6)
        Me._frame_2.Controls.Add(Me.lblSensorLength)
        Me._frame_2.Controls.Add(Me.txtSensorLength)
        Me._frame_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frame_2.Location = New System.Drawing.Point(12, 93)
        Me._frame_2.Name = "_frame_2"
        Me._frame_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frame_2.Size = New System.Drawing.Size(260, 116)
        Me._frame_2.TabIndex = 3
        Me._frame_2.TabStop = False
        Me._frame_2.Tag = "8"
        Me._frame_2.Text = "Sensor Length"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(147, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(23, 13)
        Me.Label6.TabIndex = 28
        Me.Label6.Text = "mm"
        '
        'lblSensorLength
        '
        Me.lblSensorLength.AutoSize = True
        Me.lblSensorLength.BackColor = System.Drawing.SystemColors.Control
        Me.lblSensorLength.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSensorLength.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSensorLength.Location = New System.Drawing.Point(6, 31)
        Me.lblSensorLength.Name = "lblSensorLength"
        Me.lblSensorLength.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSensorLength.Size = New System.Drawing.Size(76, 13)
        Me.lblSensorLength.TabIndex = 27
        Me.lblSensorLength.Tag = "8"
        Me.lblSensorLength.Text = "Sensor Length"
        Me.lblSensorLength.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSensorLength
        '
        Me.txtSensorLength.AcceptsReturn = True
        Me.txtSensorLength.BackColor = System.Drawing.SystemColors.Window
        Me.txtSensorLength.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSensorLength.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSensorLength.Location = New System.Drawing.Point(101, 28)
        Me.txtSensorLength.MaxLength = 0
        Me.txtSensorLength.Name = "txtSensorLength"
        Me.txtSensorLength.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSensorLength.Size = New System.Drawing.Size(43, 20)
        Me.txtSensorLength.TabIndex = 3
        Me.txtSensorLength.Text = "100"
        Me.txtSensorLength.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'tab_Options
        '
        Me.tab_Options.Controls.Add(Me.GroupBox7)
        Me.tab_Options.Controls.Add(Me.GroupBox3)
        Me.tab_Options.Controls.Add(Me.GroupBox6)
        Me.tab_Options.Controls.Add(Me.GroupBox5)
        Me.tab_Options.Controls.Add(Me.Frame2)
        Me.tab_Options.Controls.Add(Me._frame_6)
        Me.tab_Options.Controls.Add(Me.Frame3)
        Me.tab_Options.Location = New System.Drawing.Point(4, 22)
        Me.tab_Options.Name = "tab_Options"
        Me.tab_Options.Size = New System.Drawing.Size(551, 310)
        Me.tab_Options.TabIndex = 1
        Me.tab_Options.Text = "Options"
        Me.tab_Options.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox7.Controls.Add(Me.chkWaitStableSpeed)
        Me.GroupBox7.Controls.Add(Me.chkChangeDir)
        Me.GroupBox7.Controls.Add(Me.chkShowCirclesPFV)
        Me.GroupBox7.Controls.Add(Me.chkShowZeroFPV)
        Me.GroupBox7.Controls.Add(Me.txtPeakThreshold)
        Me.GroupBox7.Controls.Add(Me.lblPeakThreshold)
        Me.GroupBox7.Location = New System.Drawing.Point(366, 108)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(180, 186)
        Me.GroupBox7.TabIndex = 6
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Tag = "201"
        Me.GroupBox7.Text = "Avanzado"
        '
        'chkWaitStableSpeed
        '
        Me.chkWaitStableSpeed.BackColor = System.Drawing.SystemColors.Control
        Me.chkWaitStableSpeed.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkWaitStableSpeed.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkWaitStableSpeed.Location = New System.Drawing.Point(13, 112)
        Me.chkWaitStableSpeed.Name = "chkWaitStableSpeed"
        Me.chkWaitStableSpeed.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkWaitStableSpeed.Size = New System.Drawing.Size(154, 16)
        Me.chkWaitStableSpeed.TabIndex = 8
        Me.chkWaitStableSpeed.Tag = ""
        Me.chkWaitStableSpeed.Text = "Wait Until Speed is Stable"
        Me.chkWaitStableSpeed.UseVisualStyleBackColor = False
        '
        'chkChangeDir
        '
        Me.chkChangeDir.AutoSize = True
        Me.chkChangeDir.BackColor = System.Drawing.SystemColors.Control
        Me.chkChangeDir.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkChangeDir.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkChangeDir.Location = New System.Drawing.Point(13, 89)
        Me.chkChangeDir.Name = "chkChangeDir"
        Me.chkChangeDir.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkChangeDir.Size = New System.Drawing.Size(170, 17)
        Me.chkChangeDir.TabIndex = 7
        Me.chkChangeDir.Tag = ""
        Me.chkChangeDir.Text = "Change Dir when loading tests"
        Me.chkChangeDir.UseVisualStyleBackColor = False
        '
        'chkShowCirclesPFV
        '
        Me.chkShowCirclesPFV.AutoSize = True
        Me.chkShowCirclesPFV.BackColor = System.Drawing.SystemColors.Control
        Me.chkShowCirclesPFV.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkShowCirclesPFV.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkShowCirclesPFV.Location = New System.Drawing.Point(13, 66)
        Me.chkShowCirclesPFV.Name = "chkShowCirclesPFV"
        Me.chkShowCirclesPFV.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkShowCirclesPFV.Size = New System.Drawing.Size(152, 17)
        Me.chkShowCirclesPFV.TabIndex = 5
        Me.chkShowCirclesPFV.Tag = ""
        Me.chkShowCirclesPFV.Text = "Show Circles at PFV graph"
        Me.chkShowCirclesPFV.UseVisualStyleBackColor = False
        '
        'chkShowZeroFPV
        '
        Me.chkShowZeroFPV.AutoSize = True
        Me.chkShowZeroFPV.BackColor = System.Drawing.SystemColors.Control
        Me.chkShowZeroFPV.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkShowZeroFPV.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkShowZeroFPV.Location = New System.Drawing.Point(13, 43)
        Me.chkShowZeroFPV.Name = "chkShowZeroFPV"
        Me.chkShowZeroFPV.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkShowZeroFPV.Size = New System.Drawing.Size(149, 17)
        Me.chkShowZeroFPV.TabIndex = 4
        Me.chkShowZeroFPV.Tag = ""
        Me.chkShowZeroFPV.Text = "Start PFV graph from Zero"
        Me.chkShowZeroFPV.UseVisualStyleBackColor = False
        '
        'txtPeakThreshold
        '
        Me.txtPeakThreshold.AcceptsReturn = True
        Me.txtPeakThreshold.BackColor = System.Drawing.SystemColors.Window
        Me.txtPeakThreshold.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPeakThreshold.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPeakThreshold.Location = New System.Drawing.Point(111, 16)
        Me.txtPeakThreshold.MaxLength = 0
        Me.txtPeakThreshold.Name = "txtPeakThreshold"
        Me.txtPeakThreshold.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPeakThreshold.Size = New System.Drawing.Size(56, 20)
        Me.txtPeakThreshold.TabIndex = 3
        Me.txtPeakThreshold.Text = "0"
        Me.txtPeakThreshold.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblPeakThreshold
        '
        Me.lblPeakThreshold.AutoSize = True
        Me.lblPeakThreshold.BackColor = System.Drawing.SystemColors.Control
        Me.lblPeakThreshold.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPeakThreshold.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPeakThreshold.Location = New System.Drawing.Point(10, 19)
        Me.lblPeakThreshold.Name = "lblPeakThreshold"
        Me.lblPeakThreshold.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPeakThreshold.Size = New System.Drawing.Size(82, 13)
        Me.lblPeakThreshold.TabIndex = 1
        Me.lblPeakThreshold.Tag = "203"
        Me.lblPeakThreshold.Text = "Peak Threshold"
        Me.lblPeakThreshold.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox3.Controls.Add(Me.txtLoadCellDelay)
        Me.GroupBox3.Controls.Add(Me.lblLoadCellDelay)
        Me.GroupBox3.Controls.Add(Me.txtFilter)
        Me.GroupBox3.Controls.Add(Me.lblFilter)
        Me.GroupBox3.Location = New System.Drawing.Point(366, 11)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(180, 96)
        Me.GroupBox3.TabIndex = 5
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Tag = "199"
        Me.GroupBox3.Text = "Filter"
        '
        'txtLoadCellDelay
        '
        Me.txtLoadCellDelay.AcceptsReturn = True
        Me.txtLoadCellDelay.BackColor = System.Drawing.SystemColors.Window
        Me.txtLoadCellDelay.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLoadCellDelay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLoadCellDelay.Location = New System.Drawing.Point(111, 59)
        Me.txtLoadCellDelay.MaxLength = 0
        Me.txtLoadCellDelay.Name = "txtLoadCellDelay"
        Me.txtLoadCellDelay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLoadCellDelay.Size = New System.Drawing.Size(56, 20)
        Me.txtLoadCellDelay.TabIndex = 3
        Me.txtLoadCellDelay.Text = "0"
        Me.txtLoadCellDelay.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblLoadCellDelay
        '
        Me.lblLoadCellDelay.AutoSize = True
        Me.lblLoadCellDelay.BackColor = System.Drawing.SystemColors.Control
        Me.lblLoadCellDelay.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLoadCellDelay.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLoadCellDelay.Location = New System.Drawing.Point(10, 62)
        Me.lblLoadCellDelay.Name = "lblLoadCellDelay"
        Me.lblLoadCellDelay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLoadCellDelay.Size = New System.Drawing.Size(81, 13)
        Me.lblLoadCellDelay.TabIndex = 2
        Me.lblLoadCellDelay.Tag = "200"
        Me.lblLoadCellDelay.Text = "Load Cell Delay"
        Me.lblLoadCellDelay.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtFilter
        '
        Me.txtFilter.AcceptsReturn = True
        Me.txtFilter.BackColor = System.Drawing.SystemColors.Window
        Me.txtFilter.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFilter.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFilter.Location = New System.Drawing.Point(111, 27)
        Me.txtFilter.MaxLength = 0
        Me.txtFilter.Name = "txtFilter"
        Me.txtFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFilter.Size = New System.Drawing.Size(56, 20)
        Me.txtFilter.TabIndex = 1
        Me.txtFilter.Text = "0"
        Me.txtFilter.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblFilter
        '
        Me.lblFilter.AutoSize = True
        Me.lblFilter.BackColor = System.Drawing.SystemColors.Control
        Me.lblFilter.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFilter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFilter.Location = New System.Drawing.Point(10, 31)
        Me.lblFilter.Name = "lblFilter"
        Me.lblFilter.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFilter.Size = New System.Drawing.Size(29, 13)
        Me.lblFilter.TabIndex = 0
        Me.lblFilter.Tag = "72"
        Me.lblFilter.Text = "Filter"
        Me.lblFilter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox6
        '
        Me.GroupBox6.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox6.Controls.Add(Me.optEvery)
        Me.GroupBox6.Controls.Add(Me.optMaximum)
        Me.GroupBox6.Location = New System.Drawing.Point(177, 108)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(183, 74)
        Me.GroupBox6.TabIndex = 4
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Tag = "149"
        Me.GroupBox6.Text = "Peak Values"
        '
        'optEvery
        '
        Me.optEvery.AutoSize = True
        Me.optEvery.BackColor = System.Drawing.SystemColors.Control
        Me.optEvery.Cursor = System.Windows.Forms.Cursors.Default
        Me.optEvery.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optEvery.Location = New System.Drawing.Point(57, 42)
        Me.optEvery.Name = "optEvery"
        Me.optEvery.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optEvery.Size = New System.Drawing.Size(77, 17)
        Me.optEvery.TabIndex = 1
        Me.optEvery.Tag = "163"
        Me.optEvery.Text = "Every Turn"
        Me.optEvery.UseVisualStyleBackColor = False
        '
        'optMaximum
        '
        Me.optMaximum.AutoSize = True
        Me.optMaximum.BackColor = System.Drawing.SystemColors.Control
        Me.optMaximum.Cursor = System.Windows.Forms.Cursors.Default
        Me.optMaximum.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optMaximum.Location = New System.Drawing.Point(57, 19)
        Me.optMaximum.Name = "optMaximum"
        Me.optMaximum.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optMaximum.Size = New System.Drawing.Size(69, 17)
        Me.optMaximum.TabIndex = 0
        Me.optMaximum.Tag = "162"
        Me.optMaximum.Text = "Maximum"
        Me.optMaximum.UseVisualStyleBackColor = False
        '
        'GroupBox5
        '
        Me.GroupBox5.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox5.Controls.Add(Me.optDetailed)
        Me.GroupBox5.Controls.Add(Me.optScreenshot)
        Me.GroupBox5.Location = New System.Drawing.Point(12, 108)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(159, 74)
        Me.GroupBox5.TabIndex = 1
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Tag = "120"
        Me.GroupBox5.Text = "Report Type:"
        '
        'optDetailed
        '
        Me.optDetailed.AutoSize = True
        Me.optDetailed.BackColor = System.Drawing.SystemColors.Control
        Me.optDetailed.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDetailed.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optDetailed.Location = New System.Drawing.Point(57, 42)
        Me.optDetailed.Name = "optDetailed"
        Me.optDetailed.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optDetailed.Size = New System.Drawing.Size(64, 17)
        Me.optDetailed.TabIndex = 1
        Me.optDetailed.Tag = "122"
        Me.optDetailed.Text = "Detailed"
        Me.optDetailed.UseVisualStyleBackColor = False
        '
        'optScreenshot
        '
        Me.optScreenshot.AutoSize = True
        Me.optScreenshot.BackColor = System.Drawing.SystemColors.Control
        Me.optScreenshot.Cursor = System.Windows.Forms.Cursors.Default
        Me.optScreenshot.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optScreenshot.Location = New System.Drawing.Point(57, 19)
        Me.optScreenshot.Name = "optScreenshot"
        Me.optScreenshot.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optScreenshot.Size = New System.Drawing.Size(79, 17)
        Me.optScreenshot.TabIndex = 0
        Me.optScreenshot.Tag = "121"
        Me.optScreenshot.Text = "Screenshot"
        Me.optScreenshot.UseVisualStyleBackColor = False
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.chkAutoSave)
        Me.Frame2.Controls.Add(Me.cmbCOM)
        Me.Frame2.Controls.Add(Me.Label15)
        Me.Frame2.Controls.Add(Me.Label14)
        Me.Frame2.Controls.Add(Me.cmbIdioma)
        Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame2.Location = New System.Drawing.Point(177, 11)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(183, 96)
        Me.Frame2.TabIndex = 3
        Me.Frame2.TabStop = False
        Me.Frame2.Tag = "161"
        Me.Frame2.Text = "Program"
        '
        'chkAutoSave
        '
        Me.chkAutoSave.BackColor = System.Drawing.SystemColors.Control
        Me.chkAutoSave.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkAutoSave.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkAutoSave.Location = New System.Drawing.Point(12, 74)
        Me.chkAutoSave.Name = "chkAutoSave"
        Me.chkAutoSave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkAutoSave.Size = New System.Drawing.Size(149, 16)
        Me.chkAutoSave.TabIndex = 4
        Me.chkAutoSave.Tag = "138"
        Me.chkAutoSave.Text = "Auto Save"
        Me.chkAutoSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.chkAutoSave.UseVisualStyleBackColor = False
        '
        'cmbCOM
        '
        Me.cmbCOM.BackColor = System.Drawing.SystemColors.Window
        Me.cmbCOM.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbCOM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCOM.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbCOM.Location = New System.Drawing.Point(84, 46)
        Me.cmbCOM.Name = "cmbCOM"
        Me.cmbCOM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbCOM.Size = New System.Drawing.Size(95, 21)
        Me.cmbCOM.TabIndex = 3
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.BackColor = System.Drawing.SystemColors.Control
        Me.Label15.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label15.Location = New System.Drawing.Point(9, 49)
        Me.Label15.Name = "Label15"
        Me.Label15.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label15.Size = New System.Drawing.Size(53, 13)
        Me.Label15.TabIndex = 2
        Me.Label15.Tag = "123"
        Me.Label15.Text = "COM Port"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.BackColor = System.Drawing.SystemColors.Control
        Me.Label14.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label14.Location = New System.Drawing.Point(9, 22)
        Me.Label14.Name = "Label14"
        Me.Label14.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label14.Size = New System.Drawing.Size(55, 13)
        Me.Label14.TabIndex = 0
        Me.Label14.Tag = "73"
        Me.Label14.Text = "Language"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbIdioma
        '
        Me.cmbIdioma.BackColor = System.Drawing.SystemColors.Window
        Me.cmbIdioma.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbIdioma.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbIdioma.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbIdioma.Location = New System.Drawing.Point(84, 19)
        Me.cmbIdioma.Name = "cmbIdioma"
        Me.cmbIdioma.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbIdioma.Size = New System.Drawing.Size(95, 21)
        Me.cmbIdioma.TabIndex = 1
        '
        '_frame_6
        '
        Me._frame_6.BackColor = System.Drawing.SystemColors.Control
        Me._frame_6.Controls.Add(Me.chkTemperature)
        Me._frame_6.Controls.Add(Me.chkApaisado)
        Me._frame_6.Controls.Add(Me.chkprint_colors)
        Me._frame_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frame_6.Location = New System.Drawing.Point(12, 11)
        Me._frame_6.Name = "_frame_6"
        Me._frame_6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frame_6.Size = New System.Drawing.Size(159, 96)
        Me._frame_6.TabIndex = 0
        Me._frame_6.TabStop = False
        Me._frame_6.Tag = "29"
        Me._frame_6.Text = "Print"
        '
        'chkTemperature
        '
        Me.chkTemperature.BackColor = System.Drawing.SystemColors.Control
        Me.chkTemperature.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkTemperature.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTemperature.Location = New System.Drawing.Point(36, 60)
        Me.chkTemperature.Name = "chkTemperature"
        Me.chkTemperature.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkTemperature.Size = New System.Drawing.Size(117, 16)
        Me.chkTemperature.TabIndex = 2
        Me.chkTemperature.Tag = ""
        Me.chkTemperature.Text = "Print Temperature"
        Me.chkTemperature.UseVisualStyleBackColor = False
        '
        'chkApaisado
        '
        Me.chkApaisado.BackColor = System.Drawing.SystemColors.Control
        Me.chkApaisado.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkApaisado.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkApaisado.Location = New System.Drawing.Point(36, 38)
        Me.chkApaisado.Name = "chkApaisado"
        Me.chkApaisado.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkApaisado.Size = New System.Drawing.Size(117, 16)
        Me.chkApaisado.TabIndex = 1
        Me.chkApaisado.Tag = "36"
        Me.chkApaisado.Text = "Landscape"
        Me.chkApaisado.UseVisualStyleBackColor = False
        '
        'chkprint_colors
        '
        Me.chkprint_colors.BackColor = System.Drawing.SystemColors.Control
        Me.chkprint_colors.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkprint_colors.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkprint_colors.Location = New System.Drawing.Point(36, 19)
        Me.chkprint_colors.Name = "chkprint_colors"
        Me.chkprint_colors.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkprint_colors.Size = New System.Drawing.Size(117, 16)
        Me.chkprint_colors.TabIndex = 0
        Me.chkprint_colors.Tag = "35"
        Me.chkprint_colors.Text = "Colour printer"
        Me.chkprint_colors.UseVisualStyleBackColor = False
        '
        'Frame3
        '
        Me.Frame3.BackColor = System.Drawing.SystemColors.Control
        Me.Frame3.Controls.Add(Me.Label19)
        Me.Frame3.Controls.Add(Me.cmbTemp)
        Me.Frame3.Controls.Add(Me.Label17)
        Me.Frame3.Controls.Add(Me.cmbVel)
        Me.Frame3.Controls.Add(Me.Label12)
        Me.Frame3.Controls.Add(Me.cmbForce)
        Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame3.Location = New System.Drawing.Point(12, 188)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame3.Size = New System.Drawing.Size(348, 106)
        Me.Frame3.TabIndex = 2
        Me.Frame3.TabStop = False
        Me.Frame3.Tag = "3"
        Me.Frame3.Text = "Units"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.BackColor = System.Drawing.SystemColors.Control
        Me.Label19.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label19.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label19.Location = New System.Drawing.Point(39, 68)
        Me.Label19.Name = "Label19"
        Me.Label19.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label19.Size = New System.Drawing.Size(67, 13)
        Me.Label19.TabIndex = 7
        Me.Label19.Tag = "75"
        Me.Label19.Text = "Temperature"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbTemp
        '
        Me.cmbTemp.BackColor = System.Drawing.SystemColors.Window
        Me.cmbTemp.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbTemp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTemp.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbTemp.Items.AddRange(New Object() {"ºC", "ºF"})
        Me.cmbTemp.Location = New System.Drawing.Point(165, 68)
        Me.cmbTemp.Name = "cmbTemp"
        Me.cmbTemp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbTemp.Size = New System.Drawing.Size(76, 21)
        Me.cmbTemp.TabIndex = 6
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.BackColor = System.Drawing.SystemColors.Control
        Me.Label17.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label17.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label17.Location = New System.Drawing.Point(39, 40)
        Me.Label17.Name = "Label17"
        Me.Label17.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label17.Size = New System.Drawing.Size(86, 13)
        Me.Label17.TabIndex = 5
        Me.Label17.Tag = "77"
        Me.Label17.Text = "Position / Speed"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbVel
        '
        Me.cmbVel.BackColor = System.Drawing.SystemColors.Window
        Me.cmbVel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbVel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbVel.Items.AddRange(New Object() {"m/s", "mm/s", "inches/s"})
        Me.cmbVel.Location = New System.Drawing.Point(165, 40)
        Me.cmbVel.Name = "cmbVel"
        Me.cmbVel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbVel.Size = New System.Drawing.Size(75, 21)
        Me.cmbVel.TabIndex = 4
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.SystemColors.Control
        Me.Label12.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(39, 13)
        Me.Label12.Name = "Label12"
        Me.Label12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label12.Size = New System.Drawing.Size(34, 13)
        Me.Label12.TabIndex = 3
        Me.Label12.Tag = "57"
        Me.Label12.Text = "Force"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbForce
        '
        Me.cmbForce.BackColor = System.Drawing.SystemColors.Window
        Me.cmbForce.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbForce.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbForce.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbForce.Items.AddRange(New Object() {"Newton (N)", "Kilo (Kg)", "Pound (Lb)"})
        Me.cmbForce.Location = New System.Drawing.Point(165, 13)
        Me.cmbForce.Name = "cmbForce"
        Me.cmbForce.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbForce.Size = New System.Drawing.Size(76, 21)
        Me.cmbForce.TabIndex = 2
        '
        'tab_Colours
        '
        Me.tab_Colours.Controls.Add(Me.txtTempColor)
        Me.tab_Colours.Controls.Add(Me.Label22)
        Me.tab_Colours.Controls.Add(Me.chkMultiSpeedColour)
        Me.tab_Colours.Controls.Add(Me.txtDotLinesColour)
        Me.tab_Colours.Controls.Add(Me.Label20)
        Me.tab_Colours.Controls.Add(Me.txtBackground)
        Me.tab_Colours.Controls.Add(Me.Label21)
        Me.tab_Colours.Controls.Add(Me.txtThickness)
        Me.tab_Colours.Controls.Add(Me.Label9)
        Me.tab_Colours.Controls.Add(Me.grd)
        Me.tab_Colours.Location = New System.Drawing.Point(4, 22)
        Me.tab_Colours.Name = "tab_Colours"
        Me.tab_Colours.Size = New System.Drawing.Size(551, 310)
        Me.tab_Colours.TabIndex = 2
        Me.tab_Colours.Text = "Colours"
        Me.tab_Colours.UseVisualStyleBackColor = True
        '
        'txtTempColor
        '
        Me.txtTempColor.Location = New System.Drawing.Point(432, 255)
        Me.txtTempColor.Name = "txtTempColor"
        Me.txtTempColor.ReadOnly = True
        Me.txtTempColor.Size = New System.Drawing.Size(62, 20)
        Me.txtTempColor.TabIndex = 33
        Me.txtTempColor.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(270, 258)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(94, 13)
        Me.Label22.TabIndex = 32
        Me.Label22.Tag = ""
        Me.Label22.Text = "Temperature Color"
        '
        'chkMultiSpeedColour
        '
        Me.chkMultiSpeedColour.BackColor = System.Drawing.SystemColors.Control
        Me.chkMultiSpeedColour.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkMultiSpeedColour.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkMultiSpeedColour.Location = New System.Drawing.Point(270, 216)
        Me.chkMultiSpeedColour.Name = "chkMultiSpeedColour"
        Me.chkMultiSpeedColour.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkMultiSpeedColour.Size = New System.Drawing.Size(260, 38)
        Me.chkMultiSpeedColour.TabIndex = 31
        Me.chkMultiSpeedColour.Tag = ""
        Me.chkMultiSpeedColour.Text = "Use a different colour for each speed (Multi-Speed tests)"
        Me.chkMultiSpeedColour.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.chkMultiSpeedColour.UseVisualStyleBackColor = False
        Me.chkMultiSpeedColour.Visible = False
        '
        'txtDotLinesColour
        '
        Me.txtDotLinesColour.Location = New System.Drawing.Point(171, 281)
        Me.txtDotLinesColour.Name = "txtDotLinesColour"
        Me.txtDotLinesColour.ReadOnly = True
        Me.txtDotLinesColour.Size = New System.Drawing.Size(62, 20)
        Me.txtDotLinesColour.TabIndex = 30
        Me.txtDotLinesColour.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(9, 284)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(100, 13)
        Me.Label20.TabIndex = 29
        Me.Label20.Tag = ""
        Me.Label20.Text = "Dotted Lines Colour"
        '
        'txtBackground
        '
        Me.txtBackground.Location = New System.Drawing.Point(171, 255)
        Me.txtBackground.Name = "txtBackground"
        Me.txtBackground.ReadOnly = True
        Me.txtBackground.Size = New System.Drawing.Size(62, 20)
        Me.txtBackground.TabIndex = 28
        Me.txtBackground.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(9, 258)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(98, 13)
        Me.Label21.TabIndex = 27
        Me.Label21.Tag = ""
        Me.Label21.Text = "Background Colour"
        '
        'txtThickness
        '
        Me.txtThickness.Location = New System.Drawing.Point(171, 233)
        Me.txtThickness.Name = "txtThickness"
        Me.txtThickness.Size = New System.Drawing.Size(33, 20)
        Me.txtThickness.TabIndex = 25
        Me.txtThickness.Text = "1"
        Me.txtThickness.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(9, 236)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(156, 13)
        Me.Label9.TabIndex = 24
        Me.Label9.Tag = "124"
        Me.Label9.Text = "Line thickness (Average mode):"
        '
        'grd
        '
        Me.grd.AllowUserToAddRows = False
        Me.grd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grd.Location = New System.Drawing.Point(3, 3)
        Me.grd.Name = "grd"
        Me.grd.Size = New System.Drawing.Size(545, 207)
        Me.grd.TabIndex = 22
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 300
        '
        'lblSpeedConf
        '
        Me.lblSpeedConf.AutoSize = True
        Me.lblSpeedConf.BackColor = System.Drawing.SystemColors.Control
        Me.lblSpeedConf.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSpeedConf.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSpeedConf.Location = New System.Drawing.Point(463, 449)
        Me.lblSpeedConf.Name = "lblSpeedConf"
        Me.lblSpeedConf.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSpeedConf.Size = New System.Drawing.Size(33, 13)
        Me.lblSpeedConf.TabIndex = 0
        Me.lblSpeedConf.Tag = ""
        Me.lblSpeedConf.Text = "mm/s"
        Me.lblSpeedConf.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSpeedConf.Visible = False
        '
        'txtSpeedConf
        '
        Me.txtSpeedConf.AcceptsReturn = True
        Me.txtSpeedConf.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.txtSpeedConf.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSpeedConf.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSpeedConf.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtSpeedConf.Location = New System.Drawing.Point(507, 444)
        Me.txtSpeedConf.MaxLength = 0
        Me.txtSpeedConf.Name = "txtSpeedConf"
        Me.txtSpeedConf.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSpeedConf.Size = New System.Drawing.Size(56, 22)
        Me.txtSpeedConf.TabIndex = 2
        Me.txtSpeedConf.Text = "0"
        Me.txtSpeedConf.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtSpeedConf.Visible = False
        '
        'cmdAceptar
        '
        Me.cmdAceptar.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdAceptar.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdAceptar.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAceptar.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAceptar.Image = CType(resources.GetObject("cmdAceptar.Image"), System.Drawing.Image)
        Me.cmdAceptar.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdAceptar.Location = New System.Drawing.Point(246, 444)
        Me.cmdAceptar.Name = "cmdAceptar"
        Me.cmdAceptar.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAceptar.Size = New System.Drawing.Size(73, 50)
        Me.cmdAceptar.TabIndex = 4
        Me.cmdAceptar.Tag = "79"
        Me.cmdAceptar.Text = "&Aceptar"
        Me.cmdAceptar.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdAceptar.UseVisualStyleBackColor = False
        '
        'lblRPMConf
        '
        Me.lblRPMConf.AutoSize = True
        Me.lblRPMConf.BackColor = System.Drawing.SystemColors.Control
        Me.lblRPMConf.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRPMConf.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRPMConf.Location = New System.Drawing.Point(463, 477)
        Me.lblRPMConf.Name = "lblRPMConf"
        Me.lblRPMConf.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblRPMConf.Size = New System.Drawing.Size(31, 13)
        Me.lblRPMConf.TabIndex = 1
        Me.lblRPMConf.Tag = ""
        Me.lblRPMConf.Text = "RPM"
        Me.lblRPMConf.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblRPMConf.Visible = False
        '
        'txtRPMConf
        '
        Me.txtRPMConf.AcceptsReturn = True
        Me.txtRPMConf.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.txtRPMConf.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRPMConf.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRPMConf.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txtRPMConf.Location = New System.Drawing.Point(507, 472)
        Me.txtRPMConf.MaxLength = 0
        Me.txtRPMConf.Name = "txtRPMConf"
        Me.txtRPMConf.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRPMConf.Size = New System.Drawing.Size(56, 22)
        Me.txtRPMConf.TabIndex = 3
        Me.txtRPMConf.Text = "0"
        Me.txtRPMConf.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtRPMConf.Visible = False
        '
        'frmConfiguracion
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(572, 502)
        Me.Controls.Add(Me.lblRPMConf)
        Me.Controls.Add(Me.txtRPMConf)
        Me.Controls.Add(Me.lblSpeedConf)
        Me.Controls.Add(Me.txtSpeedConf)
        Me.Controls.Add(Me.cmdAceptar)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.pestaña)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfiguracion"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "47"
        Me.Text = "Configuration"
        Me.Frame1.ResumeLayout(False)
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pestaña.ResumeLayout(False)
        Me.tab_Machine.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me._frame_TC.ResumeLayout(False)
        Me._frame_TC.PerformLayout()
        Me._frame_0.ResumeLayout(False)
        Me._frame_0.PerformLayout()
        Me._frame_2.ResumeLayout(False)
        Me._frame_2.PerformLayout()
        Me.tab_Options.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.Frame2.ResumeLayout(False)
        Me.Frame2.PerformLayout()
        Me._frame_6.ResumeLayout(False)
        Me.Frame3.ResumeLayout(False)
        Me.Frame3.PerformLayout()
        Me.tab_Colours.ResumeLayout(False)
        Me.tab_Colours.PerformLayout()
        CType(Me.grd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
