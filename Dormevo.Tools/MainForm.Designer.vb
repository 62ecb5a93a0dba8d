Partial Class MainForm
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
   Friend WithEvents cmdOK As System.Windows.Forms.Button
   Friend WithEvents cmdCancel As System.Windows.Forms.Button
   Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
   Friend WithEvents txtDbServer As System.Windows.Forms.TextBox
   Friend WithEvents txtDbLogin As System.Windows.Forms.TextBox
   Friend WithEvents txtDbPWD As System.Windows.Forms.TextBox
   Friend WithEvents txtDbName As System.Windows.Forms.TextBox
   Friend WithEvents txtDbVerify As System.Windows.Forms.TextBox
   Friend WithEvents Label7 As System.Windows.Forms.Label
   Friend WithEvents lblKeyHeader As System.Windows.Forms.Label
   Friend WithEvents lblMachineHeader As System.Windows.Forms.Label
   Friend WithEvents lvwMachine As System.Windows.Forms.ListView
   Friend WithEvents cmdRemove As System.Windows.Forms.Button
   Friend WithEvents cmdAdd As System.Windows.Forms.Button
   Friend WithEvents txtMachine As System.Windows.Forms.TextBox
   Friend WithEvents Label1 As System.Windows.Forms.Label
   Friend WithEvents pnlMachine As System.Windows.Forms.Panel
   Friend WithEvents pagKey As System.Windows.Forms.TabPage
   Friend WithEvents pagDatabase As System.Windows.Forms.TabPage
   Friend WithEvents pagMachine As System.Windows.Forms.TabPage
   Friend WithEvents lblMachineLicense As System.Windows.Forms.Label
   Friend WithEvents Label8 As System.Windows.Forms.Label
   Friend WithEvents txtKeyPrompt As System.Windows.Forms.TextBox
   Friend WithEvents cmdApplyKey As System.Windows.Forms.Button
   Friend WithEvents lblLicense As System.Windows.Forms.Label
   Friend WithEvents txtDbConnectionString As System.Windows.Forms.TextBox
   Friend WithEvents optDb2 As System.Windows.Forms.RadioButton
   Friend WithEvents optDb1 As System.Windows.Forms.RadioButton
   Friend WithEvents lblDb6 As System.Windows.Forms.Label
   Friend WithEvents lblDb5 As System.Windows.Forms.Label
   Friend WithEvents lblDb2 As System.Windows.Forms.Label
   Friend WithEvents lblDb4 As System.Windows.Forms.Label
   Friend WithEvents lblDb3 As System.Windows.Forms.Label
   Friend WithEvents lblDb1 As System.Windows.Forms.Label
   Friend WithEvents pictureBox1 As System.Windows.Forms.PictureBox
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MainForm))
     Me.cmdOK = New System.Windows.Forms.Button
     Me.cmdCancel = New System.Windows.Forms.Button
     Me.TabControl1 = New System.Windows.Forms.TabControl
     Me.pagKey = New System.Windows.Forms.TabPage
     Me.lblLicense = New System.Windows.Forms.Label
     Me.cmdApplyKey = New System.Windows.Forms.Button
     Me.txtKeyPrompt = New System.Windows.Forms.TextBox
     Me.Label8 = New System.Windows.Forms.Label
     Me.lblKeyHeader = New System.Windows.Forms.Label
     Me.Label7 = New System.Windows.Forms.Label
     Me.pagMachine = New System.Windows.Forms.TabPage
     Me.pnlMachine = New System.Windows.Forms.Panel
     Me.lblMachineLicense = New System.Windows.Forms.Label
     Me.lvwMachine = New System.Windows.Forms.ListView
     Me.cmdRemove = New System.Windows.Forms.Button
     Me.cmdAdd = New System.Windows.Forms.Button
     Me.txtMachine = New System.Windows.Forms.TextBox
     Me.Label1 = New System.Windows.Forms.Label
     Me.pagDatabase = New System.Windows.Forms.TabPage
     Me.optDb1 = New System.Windows.Forms.RadioButton
     Me.optDb2 = New System.Windows.Forms.RadioButton
     Me.lblDb6 = New System.Windows.Forms.Label
     Me.txtDbConnectionString = New System.Windows.Forms.TextBox
     Me.lblDb5 = New System.Windows.Forms.Label
     Me.txtDbVerify = New System.Windows.Forms.TextBox
     Me.txtDbName = New System.Windows.Forms.TextBox
     Me.lblDb2 = New System.Windows.Forms.Label
     Me.txtDbPWD = New System.Windows.Forms.TextBox
     Me.txtDbLogin = New System.Windows.Forms.TextBox
     Me.txtDbServer = New System.Windows.Forms.TextBox
     Me.lblDb4 = New System.Windows.Forms.Label
     Me.lblDb3 = New System.Windows.Forms.Label
     Me.lblDb1 = New System.Windows.Forms.Label
     Me.lblMachineHeader = New System.Windows.Forms.Label
     Me.pictureBox1 = New System.Windows.Forms.PictureBox
     Me.TabControl1.SuspendLayout()
     Me.pagKey.SuspendLayout()
     Me.pagMachine.SuspendLayout()
     Me.pnlMachine.SuspendLayout()
     Me.pagDatabase.SuspendLayout()
     Me.SuspendLayout()
     '
     'cmdOK
     '
     Me.cmdOK.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
     Me.cmdOK.Location = New System.Drawing.Point(304, 288)
     Me.cmdOK.Name = "cmdOK"
     Me.cmdOK.Size = New System.Drawing.Size(72, 24)
     Me.cmdOK.TabIndex = 7
     Me.cmdOK.Text = "OK"
     '
     'cmdCancel
     '
     Me.cmdCancel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
     Me.cmdCancel.Location = New System.Drawing.Point(384, 288)
     Me.cmdCancel.Name = "cmdCancel"
     Me.cmdCancel.Size = New System.Drawing.Size(72, 24)
     Me.cmdCancel.TabIndex = 8
     Me.cmdCancel.Text = "Cancel"
     '
     'TabControl1
     '
     Me.TabControl1.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
     Me.TabControl1.Controls.Add(Me.pagKey)
     Me.TabControl1.Controls.Add(Me.pagMachine)
     Me.TabControl1.Controls.Add(Me.pagDatabase)
     Me.TabControl1.Location = New System.Drawing.Point(80, 8)
     Me.TabControl1.Name = "TabControl1"
     Me.TabControl1.SelectedIndex = 0
     Me.TabControl1.Size = New System.Drawing.Size(376, 272)
     Me.TabControl1.TabIndex = 9
     '
     'pagKey
     '
     Me.pagKey.Controls.Add(Me.lblLicense)
     Me.pagKey.Controls.Add(Me.cmdApplyKey)
     Me.pagKey.Controls.Add(Me.txtKeyPrompt)
     Me.pagKey.Controls.Add(Me.Label8)
     Me.pagKey.Controls.Add(Me.lblKeyHeader)
     Me.pagKey.Controls.Add(Me.Label7)
     Me.pagKey.Location = New System.Drawing.Point(4, 22)
     Me.pagKey.Name = "pagKey"
     Me.pagKey.Size = New System.Drawing.Size(368, 246)
     Me.pagKey.TabIndex = 2
     Me.pagKey.Text = "Server License Key"
     '
     'lblLicense
     '
     Me.lblLicense.BackColor = System.Drawing.SystemColors.Control
     Me.lblLicense.Location = New System.Drawing.Point(104, 216)
     Me.lblLicense.Name = "lblLicense"
     Me.lblLicense.Size = New System.Drawing.Size(152, 16)
     Me.lblLicense.TabIndex = 4
     '
     'cmdApplyKey
     '
     Me.cmdApplyKey.Location = New System.Drawing.Point(264, 216)
     Me.cmdApplyKey.Name = "cmdApplyKey"
     Me.cmdApplyKey.Size = New System.Drawing.Size(96, 24)
     Me.cmdApplyKey.TabIndex = 2
     Me.cmdApplyKey.Text = "Apply License"
     '
     'txtKeyPrompt
     '
     Me.txtKeyPrompt.Location = New System.Drawing.Point(104, 184)
     Me.txtKeyPrompt.Name = "txtKeyPrompt"
     Me.txtKeyPrompt.ReadOnly = True
     Me.txtKeyPrompt.Size = New System.Drawing.Size(256, 20)
     Me.txtKeyPrompt.TabIndex = 0
     Me.txtKeyPrompt.Text = ""
     '
     'Label8
     '
     Me.Label8.Location = New System.Drawing.Point(16, 184)
     Me.Label8.Name = "Label8"
     Me.Label8.Size = New System.Drawing.Size(88, 16)
     Me.Label8.TabIndex = 3
     Me.Label8.Text = "Server ID:"
     '
     'lblKeyHeader
     '
     Me.lblKeyHeader.Location = New System.Drawing.Point(8, 16)
     Me.lblKeyHeader.Name = "lblKeyHeader"
     Me.lblKeyHeader.Size = New System.Drawing.Size(352, 112)
     Me.lblKeyHeader.TabIndex = 2
     '
     'Label7
     '
     Me.Label7.Location = New System.Drawing.Point(16, 216)
     Me.Label7.Name = "Label7"
     Me.Label7.Size = New System.Drawing.Size(80, 16)
     Me.Label7.TabIndex = 0
     Me.Label7.Text = "License Key:"
     '
     'pagMachine
     '
     Me.pagMachine.Controls.Add(Me.pnlMachine)
     Me.pagMachine.Location = New System.Drawing.Point(4, 22)
     Me.pagMachine.Name = "pagMachine"
     Me.pagMachine.Size = New System.Drawing.Size(368, 246)
     Me.pagMachine.TabIndex = 1
     Me.pagMachine.Text = "Licensed Machines"
     '
     'pnlMachine
     '
     Me.pnlMachine.Controls.Add(Me.lblMachineLicense)
     Me.pnlMachine.Controls.Add(Me.lvwMachine)
     Me.pnlMachine.Controls.Add(Me.cmdRemove)
     Me.pnlMachine.Controls.Add(Me.cmdAdd)
     Me.pnlMachine.Controls.Add(Me.txtMachine)
     Me.pnlMachine.Controls.Add(Me.Label1)
     Me.pnlMachine.Dock = System.Windows.Forms.DockStyle.Fill
     Me.pnlMachine.Location = New System.Drawing.Point(0, 0)
     Me.pnlMachine.Name = "pnlMachine"
     Me.pnlMachine.Size = New System.Drawing.Size(368, 246)
     Me.pnlMachine.TabIndex = 0
     '
     'lblMachineLicense
     '
     Me.lblMachineLicense.Location = New System.Drawing.Point(16, 184)
     Me.lblMachineLicense.Name = "lblMachineLicense"
     Me.lblMachineLicense.Size = New System.Drawing.Size(264, 16)
     Me.lblMachineLicense.TabIndex = 12
     Me.lblMachineLicense.Text = "XXX"
     '
     'lvwMachine
     '
     Me.lvwMachine.FullRowSelect = True
     Me.lvwMachine.HideSelection = False
     Me.lvwMachine.Location = New System.Drawing.Point(16, 40)
     Me.lvwMachine.Name = "lvwMachine"
     Me.lvwMachine.Size = New System.Drawing.Size(264, 136)
     Me.lvwMachine.TabIndex = 11
     Me.lvwMachine.View = System.Windows.Forms.View.Details
     '
     'cmdRemove
     '
     Me.cmdRemove.Location = New System.Drawing.Point(288, 39)
     Me.cmdRemove.Name = "cmdRemove"
     Me.cmdRemove.Size = New System.Drawing.Size(72, 24)
     Me.cmdRemove.TabIndex = 10
     Me.cmdRemove.Text = "Remove"
     '
     'cmdAdd
     '
     Me.cmdAdd.Location = New System.Drawing.Point(288, 7)
     Me.cmdAdd.Name = "cmdAdd"
     Me.cmdAdd.Size = New System.Drawing.Size(72, 24)
     Me.cmdAdd.TabIndex = 8
     Me.cmdAdd.Text = "Add"
     '
     'txtMachine
     '
     Me.txtMachine.Location = New System.Drawing.Point(128, 7)
     Me.txtMachine.Name = "txtMachine"
     Me.txtMachine.Size = New System.Drawing.Size(152, 20)
     Me.txtMachine.TabIndex = 7
     Me.txtMachine.Text = ""
     '
     'Label1
     '
     Me.Label1.Location = New System.Drawing.Point(8, 7)
     Me.Label1.Name = "Label1"
     Me.Label1.Size = New System.Drawing.Size(112, 16)
     Me.Label1.TabIndex = 9
     Me.Label1.Text = "Machine Name:"
     '
     'pagDatabase
     '
     Me.pagDatabase.Controls.Add(Me.optDb1)
     Me.pagDatabase.Controls.Add(Me.optDb2)
     Me.pagDatabase.Controls.Add(Me.lblDb6)
     Me.pagDatabase.Controls.Add(Me.txtDbConnectionString)
     Me.pagDatabase.Controls.Add(Me.lblDb5)
     Me.pagDatabase.Controls.Add(Me.txtDbVerify)
     Me.pagDatabase.Controls.Add(Me.txtDbName)
     Me.pagDatabase.Controls.Add(Me.lblDb2)
     Me.pagDatabase.Controls.Add(Me.txtDbPWD)
     Me.pagDatabase.Controls.Add(Me.txtDbLogin)
     Me.pagDatabase.Controls.Add(Me.txtDbServer)
     Me.pagDatabase.Controls.Add(Me.lblDb4)
     Me.pagDatabase.Controls.Add(Me.lblDb3)
     Me.pagDatabase.Controls.Add(Me.lblDb1)
     Me.pagDatabase.Location = New System.Drawing.Point(4, 22)
     Me.pagDatabase.Name = "pagDatabase"
     Me.pagDatabase.Size = New System.Drawing.Size(368, 246)
     Me.pagDatabase.TabIndex = 0
     Me.pagDatabase.Text = "Database Connection"
     '
     'optDb1
     '
     Me.optDb1.Checked = True
     Me.optDb1.Location = New System.Drawing.Point(16, 8)
     Me.optDb1.Name = "optDb1"
     Me.optDb1.Size = New System.Drawing.Size(144, 16)
     Me.optDb1.TabIndex = 0
     Me.optDb1.TabStop = True
     Me.optDb1.Text = "Use Connection Values"
     '
     'optDb2
     '
     Me.optDb2.Location = New System.Drawing.Point(8, 160)
     Me.optDb2.Name = "optDb2"
     Me.optDb2.Size = New System.Drawing.Size(136, 16)
     Me.optDb2.TabIndex = 6
     Me.optDb2.Text = "Use Connection String"
     '
     'lblDb6
     '
     Me.lblDb6.Location = New System.Drawing.Point(40, 184)
     Me.lblDb6.Name = "lblDb6"
     Me.lblDb6.Size = New System.Drawing.Size(112, 16)
     Me.lblDb6.TabIndex = 7
     Me.lblDb6.Text = "Connection String:"
     '
     'txtDbConnectionString
     '
     Me.txtDbConnectionString.Location = New System.Drawing.Point(160, 184)
     Me.txtDbConnectionString.Multiline = True
     Me.txtDbConnectionString.Name = "txtDbConnectionString"
     Me.txtDbConnectionString.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
     Me.txtDbConnectionString.Size = New System.Drawing.Size(168, 48)
     Me.txtDbConnectionString.TabIndex = 7
     Me.txtDbConnectionString.Text = ""
     '
     'lblDb5
     '
     Me.lblDb5.Location = New System.Drawing.Point(40, 128)
     Me.lblDb5.Name = "lblDb5"
     Me.lblDb5.Size = New System.Drawing.Size(112, 16)
     Me.lblDb5.TabIndex = 5
     Me.lblDb5.Text = "Verify:"
     '
     'txtDbVerify
     '
     Me.txtDbVerify.Location = New System.Drawing.Point(160, 128)
     Me.txtDbVerify.Name = "txtDbVerify"
     Me.txtDbVerify.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
     Me.txtDbVerify.Size = New System.Drawing.Size(168, 20)
     Me.txtDbVerify.TabIndex = 5
     Me.txtDbVerify.Text = ""
     '
     'txtDbName
     '
     Me.txtDbName.Location = New System.Drawing.Point(160, 56)
     Me.txtDbName.Name = "txtDbName"
     Me.txtDbName.Size = New System.Drawing.Size(168, 20)
     Me.txtDbName.TabIndex = 2
     Me.txtDbName.Text = ""
     '
     'lblDb2
     '
     Me.lblDb2.Location = New System.Drawing.Point(40, 56)
     Me.lblDb2.Name = "lblDb2"
     Me.lblDb2.Size = New System.Drawing.Size(112, 16)
     Me.lblDb2.TabIndex = 3
     Me.lblDb2.Text = "Database Name:"
     '
     'txtDbPWD
     '
     Me.txtDbPWD.Location = New System.Drawing.Point(160, 104)
     Me.txtDbPWD.Name = "txtDbPWD"
     Me.txtDbPWD.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
     Me.txtDbPWD.Size = New System.Drawing.Size(168, 20)
     Me.txtDbPWD.TabIndex = 4
     Me.txtDbPWD.Text = ""
     '
     'txtDbLogin
     '
     Me.txtDbLogin.Location = New System.Drawing.Point(160, 80)
     Me.txtDbLogin.Name = "txtDbLogin"
     Me.txtDbLogin.Size = New System.Drawing.Size(168, 20)
     Me.txtDbLogin.TabIndex = 3
     Me.txtDbLogin.Text = ""
     '
     'txtDbServer
     '
     Me.txtDbServer.Location = New System.Drawing.Point(160, 32)
     Me.txtDbServer.Name = "txtDbServer"
     Me.txtDbServer.Size = New System.Drawing.Size(168, 20)
     Me.txtDbServer.TabIndex = 1
     Me.txtDbServer.Text = ""
     '
     'lblDb4
     '
     Me.lblDb4.Location = New System.Drawing.Point(40, 104)
     Me.lblDb4.Name = "lblDb4"
     Me.lblDb4.Size = New System.Drawing.Size(112, 16)
     Me.lblDb4.TabIndex = 2
     Me.lblDb4.Text = "Password:"
     '
     'lblDb3
     '
     Me.lblDb3.Location = New System.Drawing.Point(40, 80)
     Me.lblDb3.Name = "lblDb3"
     Me.lblDb3.Size = New System.Drawing.Size(112, 16)
     Me.lblDb3.TabIndex = 1
     Me.lblDb3.Text = "User Name:"
     '
     'lblDb1
     '
     Me.lblDb1.Location = New System.Drawing.Point(40, 32)
     Me.lblDb1.Name = "lblDb1"
     Me.lblDb1.Size = New System.Drawing.Size(112, 16)
     Me.lblDb1.TabIndex = 0
     Me.lblDb1.Text = "Server:"
     '
     'lblMachineHeader
     '
     Me.lblMachineHeader.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
     Me.lblMachineHeader.Location = New System.Drawing.Point(88, 296)
     Me.lblMachineHeader.Name = "lblMachineHeader"
     Me.lblMachineHeader.Size = New System.Drawing.Size(56, 16)
     Me.lblMachineHeader.TabIndex = 10
     Me.lblMachineHeader.Text = "XXX"
     Me.lblMachineHeader.Visible = False
     '
     'pictureBox1
     '
     Me.pictureBox1.Image = CType(resources.GetObject("pictureBox1.Image"), System.Drawing.Image)
     Me.pictureBox1.Location = New System.Drawing.Point(8, 8)
     Me.pictureBox1.Name = "pictureBox1"
     Me.pictureBox1.Size = New System.Drawing.Size(64, 64)
     Me.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
     Me.pictureBox1.TabIndex = 11
     Me.pictureBox1.TabStop = False
     '
     'MainForm
     '
     Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
     Me.ClientSize = New System.Drawing.Size(466, 319)
     Me.Controls.Add(Me.pictureBox1)
     Me.Controls.Add(Me.lblMachineHeader)
     Me.Controls.Add(Me.TabControl1)
     Me.Controls.Add(Me.cmdCancel)
     Me.Controls.Add(Me.cmdOK)
     Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
     Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
     Me.MaximizeBox = False
     Me.Name = "MainForm"
     Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
     Me.Text = "Dormevo Enterprise Server License Tool"
     Me.TabControl1.ResumeLayout(False)
     Me.pagKey.ResumeLayout(False)
     Me.pagMachine.ResumeLayout(False)
     Me.pnlMachine.ResumeLayout(False)
     Me.pagDatabase.ResumeLayout(False)
     Me.ResumeLayout(False)

   End Sub

End Class
