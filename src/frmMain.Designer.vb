<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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

    Friend WithEvents mnuMain As System.Windows.Forms.MenuStrip
    Friend WithEvents mnFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnSaveMulti As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnExportExcel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnExportSpeed As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnComments As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnRemove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnRemoveAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnZoomIn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnZoomOut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnZoomReset As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnMultiColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnTest As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnStart As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnMoveToPos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnConfig As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnLoadCell As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnAutoPort As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnUsers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnUnregister As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlOptions As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents optX_FP As System.Windows.Forms.RadioButton
    Friend WithEvents optX_FVP As System.Windows.Forms.RadioButton
    Friend WithEvents optX_FV As System.Windows.Forms.RadioButton
    Friend WithEvents optX_FPT As System.Windows.Forms.RadioButton
    Friend WithEvents optX_FVT As System.Windows.Forms.RadioButton
    Friend WithEvents optX_PFV As System.Windows.Forms.RadioButton
    Friend WithEvents chkAverage As System.Windows.Forms.CheckBox
    Friend WithEvents chkAverageLoops As System.Windows.Forms.CheckBox
    Friend WithEvents chkWidth As System.Windows.Forms.CheckBox
    Friend WithEvents chkThermocouple As System.Windows.Forms.CheckBox
    Friend WithEvents chkSpring As System.Windows.Forms.CheckBox
    Friend WithEvents chkCompensate As System.Windows.Forms.CheckBox
    Friend WithEvents chkInvert As System.Windows.Forms.CheckBox
    Friend WithEvents chkMulticolor As System.Windows.Forms.CheckBox
    Friend WithEvents cmbViewSpeed As System.Windows.Forms.ComboBox
    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents cmdUsers As System.Windows.Forms.Button
    Friend WithEvents picConnection As System.Windows.Forms.PictureBox
    Friend WithEvents grd As System.Windows.Forms.DataGridView
    Friend WithEvents graph As System.Windows.Forms.PictureBox
    Friend WithEvents graph2 As System.Windows.Forms.PictureBox
    Friend WithEvents picLineV As System.Windows.Forms.PictureBox
    Friend WithEvents picLineH As System.Windows.Forms.PictureBox
    Friend WithEvents picLineH2 As System.Windows.Forms.PictureBox
    Friend WithEvents txtLabel As System.Windows.Forms.TextBox
    Friend WithEvents estado As System.Windows.Forms.StatusBar
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBarPanel2 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBarPanel3 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents tmrReadCommData As System.Windows.Forms.Timer
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.mnuMain = New System.Windows.Forms.MenuStrip
        Me.mnFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.mnImport = New System.Windows.Forms.ToolStripMenuItem
        Me.mnSave = New System.Windows.Forms.ToolStripMenuItem
        Me.mnSaveMulti = New System.Windows.Forms.ToolStripMenuItem
        Me.mnExportExcel = New System.Windows.Forms.ToolStripMenuItem
        Me.mnExportSpeed = New System.Windows.Forms.ToolStripMenuItem
        Me.mnComments = New System.Windows.Forms.ToolStripMenuItem
        Me.mnRemove = New System.Windows.Forms.ToolStripMenuItem
        Me.mnRemoveAll = New System.Windows.Forms.ToolStripMenuItem
        Me.mnExit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnView = New System.Windows.Forms.ToolStripMenuItem
        Me.mnZoomIn = New System.Windows.Forms.ToolStripMenuItem
        Me.mnZoomOut = New System.Windows.Forms.ToolStripMenuItem
        Me.mnZoomReset = New System.Windows.Forms.ToolStripMenuItem
        Me.mnMultiColor = New System.Windows.Forms.ToolStripMenuItem
        Me.mnTest = New System.Windows.Forms.ToolStripMenuItem
        Me.mnStart = New System.Windows.Forms.ToolStripMenuItem
        Me.mnMoveToPos = New System.Windows.Forms.ToolStripMenuItem
        Me.mnTools = New System.Windows.Forms.ToolStripMenuItem
        Me.mnConfig = New System.Windows.Forms.ToolStripMenuItem
        Me.mnLoadCell = New System.Windows.Forms.ToolStripMenuItem
        Me.mnAutoPort = New System.Windows.Forms.ToolStripMenuItem
        Me.mnUsers = New System.Windows.Forms.ToolStripMenuItem
        Me.mnUnregister = New System.Windows.Forms.ToolStripMenuItem
        Me.pnlOptions = New System.Windows.Forms.FlowLayoutPanel
        Me.optX_FP = New System.Windows.Forms.RadioButton
        Me.optX_FVP = New System.Windows.Forms.RadioButton
        Me.optX_FV = New System.Windows.Forms.RadioButton
        Me.optX_FPT = New System.Windows.Forms.RadioButton
        Me.optX_FVT = New System.Windows.Forms.RadioButton
        Me.optX_PFV = New System.Windows.Forms.RadioButton
        Me.chkAverage = New System.Windows.Forms.CheckBox
        Me.chkAverageLoops = New System.Windows.Forms.CheckBox
        Me.chkWidth = New System.Windows.Forms.CheckBox
        Me.chkThermocouple = New System.Windows.Forms.CheckBox
        Me.chkSpring = New System.Windows.Forms.CheckBox
        Me.chkCompensate = New System.Windows.Forms.CheckBox
        Me.chkInvert = New System.Windows.Forms.CheckBox
        Me.chkMulticolor = New System.Windows.Forms.CheckBox
        Me.cmbViewSpeed = New System.Windows.Forms.ComboBox
        Me.cmdStart = New System.Windows.Forms.Button
        Me.cmdUsers = New System.Windows.Forms.Button
        Me.picConnection = New System.Windows.Forms.PictureBox
        Me.grd = New System.Windows.Forms.DataGridView
        Me.graph = New System.Windows.Forms.PictureBox
        Me.graph2 = New System.Windows.Forms.PictureBox
        Me.picLineV = New System.Windows.Forms.PictureBox
        Me.picLineH = New System.Windows.Forms.PictureBox
        Me.picLineH2 = New System.Windows.Forms.PictureBox
        Me.txtLabel = New System.Windows.Forms.TextBox
        Me.estado = New System.Windows.Forms.StatusBar
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel2 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel3 = New System.Windows.Forms.StatusBarPanel
        Me.tmrReadCommData = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.grd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.graph, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.graph2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLineV, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLineH, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLineH2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picConnection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnuMain.SuspendLayout()
        Me.pnlOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnFile, Me.mnView, Me.mnTest, Me.mnTools})
        Me.mnuMain.Name = "mnuMain"
        '
        'mnFile
        '
        Me.mnFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnOpen, Me.mnImport, Me.mnSave, Me.mnSaveMulti, Me.mnExportExcel, Me.mnExportSpeed, Me.mnComments, Me.mnRemove, Me.mnRemoveAll, Me.mnExit})
        Me.mnFile.Name = "mnFile"
        Me.mnFile.Text = "&File"
        '
        'mnOpen
        '
        Me.mnOpen.Name = "mnOpen"
        Me.mnOpen.Text = "&Open..."
        '
        'mnImport
        '
        Me.mnImport.Name = "mnImport"
        Me.mnImport.Text = "&Import CSV..."
        '
        'mnSave
        '
        Me.mnSave.Name = "mnSave"
        Me.mnSave.Text = "&Save"
        '
        'mnSaveMulti
        '
        Me.mnSaveMulti.Name = "mnSaveMulti"
        Me.mnSaveMulti.Text = "Save all (&MULTI)"
        '
        'mnExportExcel
        '
        Me.mnExportExcel.Name = "mnExportExcel"
        Me.mnExportExcel.Text = "Export to &Excel..."
        '
        'mnExportSpeed
        '
        Me.mnExportSpeed.Name = "mnExportSpeed"
        Me.mnExportSpeed.Text = "Export speed-&force..."
        '
        'mnComments
        '
        Me.mnComments.Name = "mnComments"
        Me.mnComments.Text = "&Comments..."
        '
        'mnRemove
        '
        Me.mnRemove.Name = "mnRemove"
        Me.mnRemove.Text = "&Remove test"
        '
        'mnRemoveAll
        '
        Me.mnRemoveAll.Name = "mnRemoveAll"
        Me.mnRemoveAll.Text = "Remove &all tests"
        '
        'mnExit
        '
        Me.mnExit.Name = "mnExit"
        Me.mnExit.Text = "E&xit"
        '
        'mnView
        '
        Me.mnView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnZoomIn, Me.mnZoomOut, Me.mnZoomReset, Me.mnMultiColor})
        Me.mnView.Name = "mnView"
        Me.mnView.Text = "&View"
        '
        'mnZoomIn
        '
        Me.mnZoomIn.Name = "mnZoomIn"
        Me.mnZoomIn.Text = "Zoom &in"
        '
        'mnZoomOut
        '
        Me.mnZoomOut.Name = "mnZoomOut"
        Me.mnZoomOut.Text = "Zoom &out"
        '
        'mnZoomReset
        '
        Me.mnZoomReset.Name = "mnZoomReset"
        Me.mnZoomReset.Text = "&Reset zoom"
        '
        'mnMultiColor
        '
        Me.mnMultiColor.Name = "mnMultiColor"
        Me.mnMultiColor.Text = "&Multicolour"
        Me.mnMultiColor.CheckOnClick = True
        '
        'mnTest
        '
        Me.mnTest.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnStart, Me.mnMoveToPos})
        Me.mnTest.Name = "mnTest"
        Me.mnTest.Text = "&Test"
        '
        'mnStart
        '
        Me.mnStart.Name = "mnStart"
        Me.mnStart.Text = "&Start test"
        Me.mnStart.ShortcutKeys = System.Windows.Forms.Keys.F5
        '
        'mnMoveToPos
        '
        Me.mnMoveToPos.Name = "mnMoveToPos"
        Me.mnMoveToPos.Text = "&Move to position"
        '
        'mnTools
        '
        Me.mnTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnConfig, Me.mnLoadCell, Me.mnUsers, Me.mnAutoPort, Me.mnUnregister})
        Me.mnTools.Name = "mnTools"
        Me.mnTools.Text = "T&ools"
        '
        'mnConfig
        '
        Me.mnConfig.Name = "mnConfig"
        Me.mnConfig.Text = "&Configuration..."
        '
        'mnLoadCell
        '
        Me.mnLoadCell.Name = "mnLoadCell"
        Me.mnLoadCell.Text = "&Load cell..."
        '
        'mnUsers
        '
        Me.mnUsers.Name = "mnUsers"
        Me.mnUsers.Text = "&Users..."
        '
        'mnAutoPort
        '
        Me.mnAutoPort.Name = "mnAutoPort"
        Me.mnAutoPort.Text = "&Detect port..."
        '
        'mnUnregister
        '
        Me.mnUnregister.Name = "mnUnregister"
        Me.mnUnregister.Text = "&Unregister .shkx files"
        '
        'pnlOptions
        '
        Me.pnlOptions.Controls.AddRange(New System.Windows.Forms.Control() {Me.optX_FP, Me.optX_FVP, Me.optX_FV, Me.optX_FPT, Me.optX_FVT, Me.optX_PFV, Me.chkAverage, Me.chkAverageLoops, Me.chkWidth, Me.chkThermocouple, Me.chkSpring, Me.chkCompensate, Me.chkInvert, Me.chkMulticolor, Me.cmbViewSpeed, Me.cmdStart, Me.cmdUsers, Me.picConnection})
        Me.pnlOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlOptions.Name = "pnlOptions"
        Me.pnlOptions.Size = New System.Drawing.Size(1100, 58)
        '
        'optX_FP
        '
        Me.optX_FP.AutoSize = True
        Me.optX_FP.Name = "optX_FP"
        Me.optX_FP.Text = "F-P"
        '
        'optX_FVP
        '
        Me.optX_FVP.AutoSize = True
        Me.optX_FVP.Name = "optX_FVP"
        Me.optX_FVP.Text = "F-|V|"
        '
        'optX_FV
        '
        Me.optX_FV.AutoSize = True
        Me.optX_FV.Name = "optX_FV"
        Me.optX_FV.Text = "F-V"
        '
        'optX_FPT
        '
        Me.optX_FPT.AutoSize = True
        Me.optX_FPT.Name = "optX_FPT"
        Me.optX_FPT.Text = "F-P-t"
        '
        'optX_FVT
        '
        Me.optX_FVT.AutoSize = True
        Me.optX_FVT.Name = "optX_FVT"
        Me.optX_FVT.Text = "F-V-t"
        '
        'optX_PFV
        '
        Me.optX_PFV.AutoSize = True
        Me.optX_PFV.Name = "optX_PFV"
        Me.optX_PFV.Text = "Peak F-V"
        '
        'chkAverage
        '
        Me.chkAverage.AutoSize = True
        Me.chkAverage.Name = "chkAverage"
        Me.chkAverage.Text = "Average"
        '
        'chkAverageLoops
        '
        Me.chkAverageLoops.AutoSize = True
        Me.chkAverageLoops.Name = "chkAverageLoops"
        Me.chkAverageLoops.Text = "Average loops"
        '
        'chkWidth
        '
        Me.chkWidth.AutoSize = True
        Me.chkWidth.Name = "chkWidth"
        Me.chkWidth.Text = "Stretch"
        '
        'chkThermocouple
        '
        Me.chkThermocouple.AutoSize = True
        Me.chkThermocouple.Name = "chkThermocouple"
        Me.chkThermocouple.Text = "Temperature"
        '
        'chkSpring
        '
        Me.chkSpring.AutoSize = True
        Me.chkSpring.Name = "chkSpring"
        Me.chkSpring.Text = "Spring"
        '
        'chkCompensate
        '
        Me.chkCompensate.AutoSize = True
        Me.chkCompensate.Name = "chkCompensate"
        Me.chkCompensate.Text = "Compensate"
        '
        'chkInvert
        '
        Me.chkInvert.AutoSize = True
        Me.chkInvert.Name = "chkInvert"
        Me.chkInvert.Text = "Invert cell"
        '
        'chkMulticolor
        '
        Me.chkMulticolor.AutoSize = True
        Me.chkMulticolor.Name = "chkMulticolor"
        Me.chkMulticolor.Text = "Multicolour"
        '
        'cmbViewSpeed
        '
        Me.cmbViewSpeed.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbViewSpeed.Name = "cmbViewSpeed"
        Me.cmbViewSpeed.Size = New System.Drawing.Size(110, 21)
        '
        'cmdStart
        '
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Text = "Start test"
        Me.cmdStart.AutoSize = True
        '
        'cmdUsers
        '
        Me.cmdUsers.Name = "cmdUsers"
        Me.cmdUsers.Text = "Users"
        Me.cmdUsers.AutoSize = True
        '
        'picConnection
        '
        Me.picConnection.BackColor = System.Drawing.Color.Red
        Me.picConnection.Name = "picConnection"
        Me.picConnection.Size = New System.Drawing.Size(22, 22)
        '
        'grd
        '
        Me.grd.AllowUserToAddRows = False
        Me.grd.AllowUserToDeleteRows = False
        Me.grd.Dock = System.Windows.Forms.DockStyle.Top
        Me.grd.Name = "grd"
        Me.grd.RowHeadersWidth = 24
        Me.grd.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.grd.Size = New System.Drawing.Size(1100, 150)
        '
        'graph2
        '
        Me.graph2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.graph2.Name = "graph2"
        Me.graph2.Size = New System.Drawing.Size(1100, 110)
        '
        'graph
        '
        Me.graph.Dock = System.Windows.Forms.DockStyle.Fill
        Me.graph.Name = "graph"
        '
        'picLineV
        '
        Me.picLineV.BackColor = System.Drawing.Color.Red
        Me.picLineV.Name = "picLineV"
        Me.picLineV.Visible = False
        '
        'picLineH
        '
        Me.picLineH.BackColor = System.Drawing.Color.Red
        Me.picLineH.Name = "picLineH"
        Me.picLineH.Visible = False
        '
        'picLineH2
        '
        Me.picLineH2.BackColor = System.Drawing.Color.Red
        Me.picLineH2.Name = "picLineH2"
        Me.picLineH2.Visible = False
        '
        'txtLabel
        '
        Me.txtLabel.Multiline = True
        Me.txtLabel.Name = "txtLabel"
        Me.txtLabel.ReadOnly = True
        Me.txtLabel.Visible = False
        '
        'estado
        '
        Me.estado.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1, Me.StatusBarPanel2, Me.StatusBarPanel3})
        Me.estado.Name = "estado"
        Me.estado.ShowPanels = True
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.Name = "StatusBarPanel1"
        Me.StatusBarPanel1.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        '
        'StatusBarPanel2
        '
        Me.StatusBarPanel2.Name = "StatusBarPanel2"
        Me.StatusBarPanel2.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        '
        'StatusBarPanel3
        '
        Me.StatusBarPanel3.Name = "StatusBarPanel3"
        Me.StatusBarPanel3.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        '
        'tmrReadCommData
        '
        Me.tmrReadCommData.Interval = 100
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(1100, 700)
        Me.Controls.Add(Me.txtLabel)
        Me.Controls.Add(Me.picLineV)
        Me.Controls.Add(Me.picLineH)
        Me.Controls.Add(Me.picLineH2)
        Me.Controls.Add(Me.graph)
        Me.Controls.Add(Me.graph2)
        Me.Controls.Add(Me.grd)
        Me.Controls.Add(Me.pnlOptions)
        Me.Controls.Add(Me.estado)
        Me.Controls.Add(Me.mnuMain)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.mnuMain
        Me.Name = "frmMain"
        Me.Text = "ShockAnalyzer"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.grd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.graph, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.graph2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLineV, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLineH, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLineH2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picConnection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        Me.pnlOptions.ResumeLayout(False)
        Me.pnlOptions.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
