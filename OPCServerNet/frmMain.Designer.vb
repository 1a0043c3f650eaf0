<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.butStart = New System.Windows.Forms.Button()
        Me.butStop = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tolServer = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.PlcStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tolTotalNum = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tolRunTime = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.grdData = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column5 = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.grpPara = New System.Windows.Forms.GroupBox()
        Me.cmbDataArea = New System.Windows.Forms.ComboBox()
        Me.txtRemotePort = New System.Windows.Forms.TextBox()
        Me.txtRemoteIP = New System.Windows.Forms.TextBox()
        Me.txtLocalIP = New System.Windows.Forms.TextBox()
        Me.chkAutoRun = New System.Windows.Forms.CheckBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtWriteCnt = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtWriteAdd = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtReadCnt = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtReadAdd = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtLocalPort = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.butToTray = New System.Windows.Forms.Button()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RestoreToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.timLoad = New System.Windows.Forms.Timer(Me.components)
        Me.timRestore = New System.Windows.Forms.Timer(Me.components)
        Me.StatusStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.grdData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.grpPara.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 500
        '
        'butStart
        '
        Me.butStart.Location = New System.Drawing.Point(376, 22)
        Me.butStart.Name = "butStart"
        Me.butStart.Size = New System.Drawing.Size(80, 28)
        Me.butStart.TabIndex = 4
        Me.butStart.Text = "Run"
        Me.butStart.UseVisualStyleBackColor = True
        '
        'butStop
        '
        Me.butStop.Location = New System.Drawing.Point(376, 77)
        Me.butStop.Name = "butStop"
        Me.butStop.Size = New System.Drawing.Size(80, 28)
        Me.butStop.TabIndex = 5
        Me.butStop.Text = "Stop"
        Me.butStop.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.tolServer, Me.ToolStripStatusLabel2, Me.PlcStatusLabel, Me.tolTotalNum, Me.tolRunTime})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 264)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(483, 22)
        Me.StatusStrip1.TabIndex = 13
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(36, 17)
        Me.ToolStripStatusLabel1.Text = "Server:"
        '
        'tolServer
        '
        Me.tolServer.AutoSize = False
        Me.tolServer.ForeColor = System.Drawing.Color.Blue
        Me.tolServer.Name = "tolServer"
        Me.tolServer.Size = New System.Drawing.Size(100, 17)
        Me.tolServer.Text = "waiting……"
        Me.tolServer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(32, 17)
        Me.ToolStripStatusLabel2.Text = "PLC："
        '
        'PlcStatusLabel
        '
        Me.PlcStatusLabel.AutoSize = False
        Me.PlcStatusLabel.ForeColor = System.Drawing.Color.Blue
        Me.PlcStatusLabel.Name = "PlcStatusLabel"
        Me.PlcStatusLabel.Size = New System.Drawing.Size(100, 17)
        Me.PlcStatusLabel.Text = "waiting……"
        Me.PlcStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tolTotalNum
        '
        Me.tolTotalNum.AutoSize = False
        Me.tolTotalNum.ForeColor = System.Drawing.Color.Black
        Me.tolTotalNum.Name = "tolTotalNum"
        Me.tolTotalNum.Size = New System.Drawing.Size(120, 17)
        Me.tolTotalNum.Text = "TotoalNum:"
        '
        'tolRunTime
        '
        Me.tolRunTime.AutoSize = False
        Me.tolRunTime.Name = "tolRunTime"
        Me.tolRunTime.Size = New System.Drawing.Size(90, 17)
        Me.tolRunTime.Text = "runtime："
        Me.tolRunTime.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(3, 1)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(480, 261)
        Me.TabControl1.TabIndex = 14
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.grdData)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(472, 235)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Lists"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'grdData
        '
        Me.grdData.AllowUserToAddRows = False
        Me.grdData.AllowUserToDeleteRows = False
        Me.grdData.AllowUserToResizeColumns = False
        Me.grdData.AllowUserToResizeRows = False
        Me.grdData.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.grdData.ColumnHeadersHeight = 21
        Me.grdData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.grdData.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column6, Me.Column3, Me.Column4, Me.Column5, Me.Column7})
        Me.grdData.Location = New System.Drawing.Point(2, 3)
        Me.grdData.Name = "grdData"
        Me.grdData.RowHeadersWidth = 5
        Me.grdData.RowTemplate.Height = 23
        Me.grdData.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.grdData.Size = New System.Drawing.Size(467, 230)
        Me.grdData.TabIndex = 0
        '
        'Column1
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Column1.DefaultCellStyle = DataGridViewCellStyle2
        Me.Column1.HeaderText = "NO."
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column1.Width = 40
        '
        'Column2
        '
        Me.Column2.HeaderText = "TagName"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        Me.Column2.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Column6
        '
        Me.Column6.HeaderText = "Operation"
        Me.Column6.Name = "Column6"
        Me.Column6.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Column3
        '
        Me.Column3.HeaderText = "TagValue"
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        Me.Column3.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column3.Width = 80
        '
        'Column4
        '
        Me.Column4.HeaderText = "Write PLC"
        Me.Column4.Name = "Column4"
        Me.Column4.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column4.Width = 80
        '
        'Column5
        '
        Me.Column5.HeaderText = "Commit"
        Me.Column5.Name = "Column5"
        Me.Column5.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column5.Width = 40
        '
        'Column7
        '
        Me.Column7.HeaderText = ""
        Me.Column7.Name = "Column7"
        Me.Column7.ReadOnly = True
        Me.Column7.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column7.Width = 5
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.grpPara)
        Me.TabPage2.Controls.Add(Me.butStop)
        Me.TabPage2.Controls.Add(Me.butToTray)
        Me.TabPage2.Controls.Add(Me.butStart)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(472, 235)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Setting"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'grpPara
        '
        Me.grpPara.Controls.Add(Me.cmbDataArea)
        Me.grpPara.Controls.Add(Me.txtRemotePort)
        Me.grpPara.Controls.Add(Me.txtRemoteIP)
        Me.grpPara.Controls.Add(Me.txtLocalIP)
        Me.grpPara.Controls.Add(Me.chkAutoRun)
        Me.grpPara.Controls.Add(Me.Label13)
        Me.grpPara.Controls.Add(Me.txtWriteCnt)
        Me.grpPara.Controls.Add(Me.Label14)
        Me.grpPara.Controls.Add(Me.txtWriteAdd)
        Me.grpPara.Controls.Add(Me.Label12)
        Me.grpPara.Controls.Add(Me.txtReadCnt)
        Me.grpPara.Controls.Add(Me.Label11)
        Me.grpPara.Controls.Add(Me.txtReadAdd)
        Me.grpPara.Controls.Add(Me.Label10)
        Me.grpPara.Controls.Add(Me.Label8)
        Me.grpPara.Controls.Add(Me.Label9)
        Me.grpPara.Controls.Add(Me.Label7)
        Me.grpPara.Controls.Add(Me.txtLocalPort)
        Me.grpPara.Controls.Add(Me.Label6)
        Me.grpPara.Location = New System.Drawing.Point(10, 8)
        Me.grpPara.Name = "grpPara"
        Me.grpPara.Size = New System.Drawing.Size(350, 212)
        Me.grpPara.TabIndex = 20
        Me.grpPara.TabStop = False
        '
        'cmbDataArea
        '
        Me.cmbDataArea.FormattingEnabled = True
        Me.cmbDataArea.Items.AddRange(New Object() {"DM", "CIO", "EM"})
        Me.cmbDataArea.Location = New System.Drawing.Point(75, 177)
        Me.cmbDataArea.Name = "cmbDataArea"
        Me.cmbDataArea.Size = New System.Drawing.Size(96, 20)
        Me.cmbDataArea.TabIndex = 10
        '
        'txtRemotePort
        '
        Me.txtRemotePort.Location = New System.Drawing.Point(102, 137)
        Me.txtRemotePort.Name = "txtRemotePort"
        Me.txtRemotePort.Size = New System.Drawing.Size(54, 21)
        Me.txtRemotePort.TabIndex = 6
        Me.txtRemotePort.Text = "1"
        Me.txtRemotePort.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtRemoteIP
        '
        Me.txtRemoteIP.Location = New System.Drawing.Point(71, 99)
        Me.txtRemoteIP.Name = "txtRemoteIP"
        Me.txtRemoteIP.Size = New System.Drawing.Size(100, 21)
        Me.txtRemoteIP.TabIndex = 4
        Me.txtRemoteIP.Text = "192.168.249.1"
        Me.txtRemoteIP.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtLocalIP
        '
        Me.txtLocalIP.Location = New System.Drawing.Point(71, 21)
        Me.txtLocalIP.Name = "txtLocalIP"
        Me.txtLocalIP.Size = New System.Drawing.Size(100, 21)
        Me.txtLocalIP.TabIndex = 0
        Me.txtLocalIP.Text = "203.0.113.15"
        Me.txtLocalIP.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chkAutoRun
        '
        Me.chkAutoRun.AutoSize = True
        Me.chkAutoRun.Checked = True
        Me.chkAutoRun.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAutoRun.Location = New System.Drawing.Point(194, 180)
        Me.chkAutoRun.Name = "chkAutoRun"
        Me.chkAutoRun.Size = New System.Drawing.Size(126, 16)
        Me.chkAutoRun.TabIndex = 19
        Me.chkAutoRun.Text = "Auto Start When Run"
        Me.chkAutoRun.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(192, 140)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(77, 12)
        Me.Label13.TabIndex = 18
        Me.Label13.Text = "Write Length:"
        '
        'txtWriteCnt
        '
        Me.txtWriteCnt.Location = New System.Drawing.Point(281, 135)
        Me.txtWriteCnt.Name = "txtWriteCnt"
        Me.txtWriteCnt.Size = New System.Drawing.Size(54, 21)
        Me.txtWriteCnt.TabIndex = 17
        Me.txtWriteCnt.Text = "1"
        Me.txtWriteCnt.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(192, 104)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(89, 12)
        Me.Label14.TabIndex = 16
        Me.Label14.Text = "Write Address:"
        '
        'txtWriteAdd
        '
        Me.txtWriteAdd.Location = New System.Drawing.Point(281, 99)
        Me.txtWriteAdd.Name = "txtWriteAdd"
        Me.txtWriteAdd.Size = New System.Drawing.Size(54, 21)
        Me.txtWriteAdd.TabIndex = 15
        Me.txtWriteAdd.Text = "2"
        Me.txtWriteAdd.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(192, 62)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(71, 12)
        Me.Label12.TabIndex = 14
        Me.Label12.Text = "Read Length:"
        '
        'txtReadCnt
        '
        Me.txtReadCnt.Location = New System.Drawing.Point(281, 57)
        Me.txtReadCnt.Name = "txtReadCnt"
        Me.txtReadCnt.Size = New System.Drawing.Size(54, 21)
        Me.txtReadCnt.TabIndex = 13
        Me.txtReadCnt.Text = "1"
        Me.txtReadCnt.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(192, 26)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(83, 12)
        Me.Label11.TabIndex = 12
        Me.Label11.Text = "Read Address:"
        '
        'txtReadAdd
        '
        Me.txtReadAdd.Location = New System.Drawing.Point(281, 21)
        Me.txtReadAdd.Name = "txtReadAdd"
        Me.txtReadAdd.Size = New System.Drawing.Size(54, 21)
        Me.txtReadAdd.TabIndex = 11
        Me.txtReadAdd.Text = "1"
        Me.txtReadAdd.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(12, 182)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(65, 12)
        Me.Label10.TabIndex = 9
        Me.Label10.Text = "Data Area:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(13, 140)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(59, 12)
        Me.Label8.TabIndex = 7
        Me.Label8.Text = "PLC Port:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(13, 104)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(47, 12)
        Me.Label9.TabIndex = 5
        Me.Label9.Text = "PLC IP"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(13, 62)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(71, 12)
        Me.Label7.TabIndex = 3
        Me.Label7.Text = "Server Port:"
        '
        'txtLocalPort
        '
        Me.txtLocalPort.Location = New System.Drawing.Point(102, 59)
        Me.txtLocalPort.Name = "txtLocalPort"
        Me.txtLocalPort.Size = New System.Drawing.Size(54, 21)
        Me.txtLocalPort.TabIndex = 2
        Me.txtLocalPort.Text = "1"
        Me.txtLocalPort.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(13, 26)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(59, 12)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Server IP:"
        '
        'butToTray
        '
        Me.butToTray.Location = New System.Drawing.Point(376, 188)
        Me.butToTray.Name = "butToTray"
        Me.butToTray.Size = New System.Drawing.Size(80, 28)
        Me.butToTray.TabIndex = 15
        Me.butToTray.Text = "ToTray"
        Me.butToTray.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RestoreToolStripMenuItem, Me.ToolStripMenuItem1, Me.ExitToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(122, 54)
        '
        'RestoreToolStripMenuItem
        '
        Me.RestoreToolStripMenuItem.Name = "RestoreToolStripMenuItem"
        Me.RestoreToolStripMenuItem.Size = New System.Drawing.Size(121, 22)
        Me.RestoreToolStripMenuItem.Text = "Restore"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(118, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(121, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon1.Text = "Easy OPC Server"
        Me.NotifyIcon1.Visible = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(483, 286)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Easy OPC Server"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        CType(Me.grdData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.grpPara.ResumeLayout(False)
        Me.grpPara.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents butStart As System.Windows.Forms.Button
    Friend WithEvents butStop As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents tolRunTime As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tolTotalNum As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tolServer As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents grdData As System.Windows.Forms.DataGridView
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtRemotePort As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtRemoteIP As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtLocalPort As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtLocalIP As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtReadCnt As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtReadAdd As System.Windows.Forms.TextBox
    Friend WithEvents cmbDataArea As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtWriteCnt As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtWriteAdd As System.Windows.Forms.TextBox
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents RestoreToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents butToTray As System.Windows.Forms.Button
    Friend WithEvents chkAutoRun As System.Windows.Forms.CheckBox
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column5 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents Column7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents grpPara As System.Windows.Forms.GroupBox
    Friend WithEvents timLoad As System.Windows.Forms.Timer
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents PlcStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents timRestore As System.Windows.Forms.Timer

End Class
