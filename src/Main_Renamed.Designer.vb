<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main_Renamed
#Region "Windows フォーム デザイナで生成されたコード "

	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub
	'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Windows フォーム デザイナで必要です。
	Private components As System.ComponentModel.IContainer
	Public WithEvents Timer1 As System.Windows.Forms.Timer
	Public WithEvents PortNumber As System.Windows.Forms.ComboBox
	Public WithEvents TimeOut As System.Windows.Forms.Timer
	Public WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
	Public WithEvents LabelMsg As System.Windows.Forms.Label
	Public WithEvents LabelPortSelect As System.Windows.Forms.Label
	'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
	'Windows フォーム デザイナを使用して変更できます。
	'コード エディタを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main_Renamed))
		Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
		Me.PortNumber = New System.Windows.Forms.ComboBox
		Me.TimeOut = New System.Windows.Forms.Timer(Me.components)
		Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
		Me.LabelMsg = New System.Windows.Forms.Label
		Me.LabelPortSelect = New System.Windows.Forms.Label
		Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
		Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
		Me.CheckBoxBootLoader = New System.Windows.Forms.CheckBox
		Me.CheckBoxDSP = New System.Windows.Forms.CheckBox
		Me.CheckBoxEEPROM = New System.Windows.Forms.CheckBox
		Me.CheckBoxCPU = New System.Windows.Forms.CheckBox
		Me.ButtonFolder = New System.Windows.Forms.Button
		Me.ButtonGo = New System.Windows.Forms.Button
		Me.ButtonExit = New System.Windows.Forms.Button
		Me.LabelFolderName = New System.Windows.Forms.Label
		Me.ButtonRead = New System.Windows.Forms.Button
		Me.TimerPortOpen = New System.Windows.Forms.Timer(Me.components)
		Me.gbxOptionBox = New System.Windows.Forms.GroupBox
		Me.labRFE2PEnd = New System.Windows.Forms.Label
		Me.labRFE2PStart = New System.Windows.Forms.Label
		Me.CheckBoxRFE2P = New System.Windows.Forms.CheckBox
		Me.Label2 = New System.Windows.Forms.Label
		Me.Label1 = New System.Windows.Forms.Label
		Me.cbxContinue = New System.Windows.Forms.CheckBox
		Me.gbxContinueOption = New System.Windows.Forms.GroupBox
		Me.txtContinueDisplay = New System.Windows.Forms.TextBox
		Me.btnE2PHex = New System.Windows.Forms.Button
		Me.Button1 = New System.Windows.Forms.Button
		Me.gbxOptionBox.SuspendLayout()
		Me.gbxContinueOption.SuspendLayout()
		Me.SuspendLayout()
		'
		'PortNumber
		'
		Me.PortNumber.BackColor = System.Drawing.SystemColors.Window
		Me.PortNumber.Cursor = System.Windows.Forms.Cursors.Default
		Me.PortNumber.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.PortNumber.ForeColor = System.Drawing.SystemColors.WindowText
		Me.PortNumber.Location = New System.Drawing.Point(14, 81)
		Me.PortNumber.Name = "PortNumber"
		Me.PortNumber.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.PortNumber.Size = New System.Drawing.Size(140, 23)
		Me.PortNumber.TabIndex = 3
		'
		'TimeOut
		'
		Me.TimeOut.Interval = 3000
		'
		'ProgressBar1
		'
		Me.ProgressBar1.Location = New System.Drawing.Point(12, 266)
		Me.ProgressBar1.MarqueeAnimationSpeed = 1
		Me.ProgressBar1.Name = "ProgressBar1"
		Me.ProgressBar1.Size = New System.Drawing.Size(327, 21)
		Me.ProgressBar1.TabIndex = 11
		'
		'LabelMsg
		'
		Me.LabelMsg.BackColor = System.Drawing.SystemColors.Control
		Me.LabelMsg.Cursor = System.Windows.Forms.Cursors.Default
		Me.LabelMsg.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LabelMsg.Location = New System.Drawing.Point(12, 235)
		Me.LabelMsg.Name = "LabelMsg"
		Me.LabelMsg.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LabelMsg.Size = New System.Drawing.Size(281, 17)
		Me.LabelMsg.TabIndex = 10
		'
		'LabelPortSelect
		'
		Me.LabelPortSelect.BackColor = System.Drawing.SystemColors.Control
		Me.LabelPortSelect.Cursor = System.Windows.Forms.Cursors.Default
		Me.LabelPortSelect.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.LabelPortSelect.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LabelPortSelect.Location = New System.Drawing.Point(11, 53)
		Me.LabelPortSelect.Name = "LabelPortSelect"
		Me.LabelPortSelect.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LabelPortSelect.Size = New System.Drawing.Size(145, 21)
		Me.LabelPortSelect.TabIndex = 2
		Me.LabelPortSelect.Text = "Port Select"
		'
		'FolderBrowserDialog1
		'
		Me.FolderBrowserDialog1.ShowNewFolderButton = False
		'
		'SerialPort1
		'
		Me.SerialPort1.BaudRate = 38400
		Me.SerialPort1.WriteTimeout = 3000
		'
		'CheckBoxBootLoader
		'
		Me.CheckBoxBootLoader.BackColor = System.Drawing.SystemColors.Control
		Me.CheckBoxBootLoader.Cursor = System.Windows.Forms.Cursors.Default
		Me.CheckBoxBootLoader.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CheckBoxBootLoader.Location = New System.Drawing.Point(12, 39)
		Me.CheckBoxBootLoader.Name = "CheckBoxBootLoader"
		Me.CheckBoxBootLoader.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CheckBoxBootLoader.Size = New System.Drawing.Size(112, 22)
		Me.CheckBoxBootLoader.TabIndex = 5
		Me.CheckBoxBootLoader.Text = "CPU BOOT"
		Me.CheckBoxBootLoader.UseVisualStyleBackColor = False
		'
		'CheckBoxDSP
		'
		Me.CheckBoxDSP.BackColor = System.Drawing.SystemColors.Control
		Me.CheckBoxDSP.Cursor = System.Windows.Forms.Cursors.Default
		Me.CheckBoxDSP.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CheckBoxDSP.Location = New System.Drawing.Point(12, 59)
		Me.CheckBoxDSP.Name = "CheckBoxDSP"
		Me.CheckBoxDSP.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CheckBoxDSP.Size = New System.Drawing.Size(112, 22)
		Me.CheckBoxDSP.TabIndex = 6
		Me.CheckBoxDSP.Text = "DSP FLASH"
		Me.CheckBoxDSP.UseVisualStyleBackColor = False
		Me.CheckBoxDSP.Visible = False
		'
		'CheckBoxEEPROM
		'
		Me.CheckBoxEEPROM.BackColor = System.Drawing.SystemColors.Control
		Me.CheckBoxEEPROM.Cursor = System.Windows.Forms.Cursors.Default
		Me.CheckBoxEEPROM.Enabled = False
		Me.CheckBoxEEPROM.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CheckBoxEEPROM.Location = New System.Drawing.Point(12, 79)
		Me.CheckBoxEEPROM.Name = "CheckBoxEEPROM"
		Me.CheckBoxEEPROM.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CheckBoxEEPROM.Size = New System.Drawing.Size(112, 22)
		Me.CheckBoxEEPROM.TabIndex = 7
		Me.CheckBoxEEPROM.Text = "EEPROM"
		Me.CheckBoxEEPROM.UseVisualStyleBackColor = False
		Me.CheckBoxEEPROM.Visible = False
		'
		'CheckBoxCPU
		'
		Me.CheckBoxCPU.BackColor = System.Drawing.SystemColors.Control
		Me.CheckBoxCPU.Cursor = System.Windows.Forms.Cursors.Default
		Me.CheckBoxCPU.Enabled = False
		Me.CheckBoxCPU.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CheckBoxCPU.Location = New System.Drawing.Point(12, 20)
		Me.CheckBoxCPU.Name = "CheckBoxCPU"
		Me.CheckBoxCPU.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CheckBoxCPU.Size = New System.Drawing.Size(112, 22)
		Me.CheckBoxCPU.TabIndex = 4
		Me.CheckBoxCPU.Text = "CPU APL."
		Me.CheckBoxCPU.UseVisualStyleBackColor = False
		'
		'ButtonFolder
		'
		Me.ButtonFolder.Location = New System.Drawing.Point(14, 15)
		Me.ButtonFolder.Name = "ButtonFolder"
		Me.ButtonFolder.Size = New System.Drawing.Size(140, 26)
		Me.ButtonFolder.TabIndex = 0
		Me.ButtonFolder.Text = "Folder Select"
		Me.ButtonFolder.UseVisualStyleBackColor = True
		'
		'ButtonGo
		'
		Me.ButtonGo.Location = New System.Drawing.Point(14, 150)
		Me.ButtonGo.Name = "ButtonGo"
		Me.ButtonGo.Size = New System.Drawing.Size(140, 24)
		Me.ButtonGo.TabIndex = 8
		Me.ButtonGo.Text = "Write"
		Me.ButtonGo.UseVisualStyleBackColor = True
		'
		'ButtonExit
		'
		Me.ButtonExit.Location = New System.Drawing.Point(14, 192)
		Me.ButtonExit.Name = "ButtonExit"
		Me.ButtonExit.Size = New System.Drawing.Size(140, 24)
		Me.ButtonExit.TabIndex = 9
		Me.ButtonExit.Text = "Exit"
		Me.ButtonExit.UseVisualStyleBackColor = True
		'
		'LabelFolderName
		'
		Me.LabelFolderName.Location = New System.Drawing.Point(167, 5)
		Me.LabelFolderName.Name = "LabelFolderName"
		Me.LabelFolderName.Size = New System.Drawing.Size(174, 45)
		Me.LabelFolderName.TabIndex = 1
		Me.LabelFolderName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'ButtonRead
		'
		Me.ButtonRead.Location = New System.Drawing.Point(14, 120)
		Me.ButtonRead.Name = "ButtonRead"
		Me.ButtonRead.Size = New System.Drawing.Size(140, 24)
		Me.ButtonRead.TabIndex = 12
		Me.ButtonRead.Text = "Read"
		Me.ButtonRead.UseVisualStyleBackColor = True
		'
		'gbxOptionBox
		'
		Me.gbxOptionBox.Controls.Add(Me.labRFE2PEnd)
		Me.gbxOptionBox.Controls.Add(Me.labRFE2PStart)
		Me.gbxOptionBox.Controls.Add(Me.CheckBoxRFE2P)
		Me.gbxOptionBox.Controls.Add(Me.Label2)
		Me.gbxOptionBox.Controls.Add(Me.Label1)
		Me.gbxOptionBox.Controls.Add(Me.CheckBoxCPU)
		Me.gbxOptionBox.Controls.Add(Me.CheckBoxEEPROM)
		Me.gbxOptionBox.Controls.Add(Me.CheckBoxDSP)
		Me.gbxOptionBox.Controls.Add(Me.CheckBoxBootLoader)
		Me.gbxOptionBox.Location = New System.Drawing.Point(171, 51)
		Me.gbxOptionBox.Name = "gbxOptionBox"
		Me.gbxOptionBox.Size = New System.Drawing.Size(169, 165)
		Me.gbxOptionBox.TabIndex = 13
		Me.gbxOptionBox.TabStop = False
		Me.gbxOptionBox.Text = "Option"
		'
		'labRFE2PEnd
		'
		Me.labRFE2PEnd.AutoSize = True
		Me.labRFE2PEnd.Location = New System.Drawing.Point(82, 146)
		Me.labRFE2PEnd.Name = "labRFE2PEnd"
		Me.labRFE2PEnd.Size = New System.Drawing.Size(0, 15)
		Me.labRFE2PEnd.TabIndex = 14
		Me.labRFE2PEnd.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'labRFE2PStart
		'
		Me.labRFE2PStart.AutoSize = True
		Me.labRFE2PStart.Location = New System.Drawing.Point(82, 128)
		Me.labRFE2PStart.Name = "labRFE2PStart"
		Me.labRFE2PStart.Size = New System.Drawing.Size(0, 15)
		Me.labRFE2PStart.TabIndex = 13
		Me.labRFE2PStart.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'CheckBoxRFE2P
		'
		Me.CheckBoxRFE2P.BackColor = System.Drawing.SystemColors.Control
		Me.CheckBoxRFE2P.Cursor = System.Windows.Forms.Cursors.Default
		Me.CheckBoxRFE2P.Enabled = False
		Me.CheckBoxRFE2P.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CheckBoxRFE2P.Location = New System.Drawing.Point(12, 99)
		Me.CheckBoxRFE2P.Name = "CheckBoxRFE2P"
		Me.CheckBoxRFE2P.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CheckBoxRFE2P.Size = New System.Drawing.Size(112, 22)
		Me.CheckBoxRFE2P.TabIndex = 12
		Me.CheckBoxRFE2P.Text = "RF E2P"
		Me.CheckBoxRFE2P.UseVisualStyleBackColor = False
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Location = New System.Drawing.Point(11, 146)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(62, 15)
		Me.Label2.TabIndex = 11
		Me.Label2.Text = "End Adrs :"
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(11, 128)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(65, 15)
		Me.Label1.TabIndex = 9
		Me.Label1.Text = "Start Adrs :"
		'
		'cbxContinue
		'
		Me.cbxContinue.AutoSize = True
		Me.cbxContinue.Location = New System.Drawing.Point(12, 19)
		Me.cbxContinue.Name = "cbxContinue"
		Me.cbxContinue.Size = New System.Drawing.Size(42, 19)
		Me.cbxContinue.TabIndex = 14
		Me.cbxContinue.Text = "On"
		Me.cbxContinue.UseVisualStyleBackColor = True
		'
		'gbxContinueOption
		'
		Me.gbxContinueOption.Controls.Add(Me.txtContinueDisplay)
		Me.gbxContinueOption.Controls.Add(Me.cbxContinue)
		Me.gbxContinueOption.Location = New System.Drawing.Point(170, 235)
		Me.gbxContinueOption.Name = "gbxContinueOption"
		Me.gbxContinueOption.Size = New System.Drawing.Size(170, 52)
		Me.gbxContinueOption.TabIndex = 15
		Me.gbxContinueOption.TabStop = False
		Me.gbxContinueOption.Text = "Continue"
		'
		'txtContinueDisplay
		'
		Me.txtContinueDisplay.Enabled = False
		Me.txtContinueDisplay.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtContinueDisplay.Location = New System.Drawing.Point(67, 19)
		Me.txtContinueDisplay.Name = "txtContinueDisplay"
		Me.txtContinueDisplay.Size = New System.Drawing.Size(93, 22)
		Me.txtContinueDisplay.TabIndex = 15
		Me.txtContinueDisplay.Text = "0"
		Me.txtContinueDisplay.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'btnE2PHex
		'
		Me.btnE2PHex.Location = New System.Drawing.Point(249, 15)
		Me.btnE2PHex.Name = "btnE2PHex"
		Me.btnE2PHex.Size = New System.Drawing.Size(82, 26)
		Me.btnE2PHex.TabIndex = 16
		Me.btnE2PHex.Text = "Hex File"
		Me.btnE2PHex.UseVisualStyleBackColor = True
		Me.btnE2PHex.Visible = False
		'
		'Button1
		'
		Me.Button1.Location = New System.Drawing.Point(170, 16)
		Me.Button1.Name = "Button1"
		Me.Button1.Size = New System.Drawing.Size(71, 25)
		Me.Button1.TabIndex = 17
		Me.Button1.Text = "Button1"
		Me.Button1.UseVisualStyleBackColor = True
		Me.Button1.Visible = False
		'
		'Main_Renamed
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(343, 296)
		Me.ControlBox = False
		Me.Controls.Add(Me.Button1)
		Me.Controls.Add(Me.btnE2PHex)
		Me.Controls.Add(Me.gbxContinueOption)
		Me.Controls.Add(Me.gbxOptionBox)
		Me.Controls.Add(Me.ButtonRead)
		Me.Controls.Add(Me.LabelFolderName)
		Me.Controls.Add(Me.ButtonExit)
		Me.Controls.Add(Me.ButtonGo)
		Me.Controls.Add(Me.ButtonFolder)
		Me.Controls.Add(Me.PortNumber)
		Me.Controls.Add(Me.ProgressBar1)
		Me.Controls.Add(Me.LabelMsg)
		Me.Controls.Add(Me.LabelPortSelect)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "Main_Renamed"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "UWP 3rd Flash Writer"
		Me.gbxOptionBox.ResumeLayout(False)
		Me.gbxOptionBox.PerformLayout()
		Me.gbxContinueOption.ResumeLayout(False)
		Me.gbxContinueOption.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
	Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
	Public WithEvents CheckBoxBootLoader As System.Windows.Forms.CheckBox
    Public WithEvents CheckBoxDSP As System.Windows.Forms.CheckBox
    Public WithEvents CheckBoxEEPROM As System.Windows.Forms.CheckBox
    Public WithEvents CheckBoxCPU As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonFolder As System.Windows.Forms.Button
    Friend WithEvents ButtonGo As System.Windows.Forms.Button
    Friend WithEvents ButtonExit As System.Windows.Forms.Button
    Friend WithEvents LabelFolderName As System.Windows.Forms.Label
    Friend WithEvents ButtonRead As System.Windows.Forms.Button
    Friend WithEvents TimerPortOpen As System.Windows.Forms.Timer
    Friend WithEvents gbxOptionBox As System.Windows.Forms.GroupBox
    Friend WithEvents cbxContinue As System.Windows.Forms.CheckBox
    Friend WithEvents gbxContinueOption As System.Windows.Forms.GroupBox
    Friend WithEvents txtContinueDisplay As System.Windows.Forms.TextBox
    Friend WithEvents btnE2PHex As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Public WithEvents CheckBoxRFE2P As System.Windows.Forms.CheckBox
    Friend WithEvents labRFE2PEnd As System.Windows.Forms.Label
    Friend WithEvents labRFE2PStart As System.Windows.Forms.Label
#End Region
End Class
