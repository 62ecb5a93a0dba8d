Option Explicit On

Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        Call MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lstDrive As System.Windows.Forms.ListBox
    Friend WithEvents lblLine1 As System.Windows.Forms.Label
    Friend WithEvents lblHeader1 As System.Windows.Forms.Label
    Friend WithEvents lblHeader2 As System.Windows.Forms.Label
    Friend WithEvents cboSoftware As System.Windows.Forms.ComboBox
    Friend WithEvents lblLine2 As System.Windows.Forms.Label
    Friend WithEvents txtLicense As System.Windows.Forms.TextBox
    Friend WithEvents lblHeader3 As System.Windows.Forms.Label
    Friend WithEvents lblLine3 As System.Windows.Forms.Label
    Friend WithEvents lblText1 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblHeader2 = New System.Windows.Forms.Label
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.lstDrive = New System.Windows.Forms.ListBox
        Me.lblLine1 = New System.Windows.Forms.Label
        Me.lblHeader1 = New System.Windows.Forms.Label
        Me.cboSoftware = New System.Windows.Forms.ComboBox
        Me.lblLine2 = New System.Windows.Forms.Label
        Me.txtLicense = New System.Windows.Forms.TextBox
        Me.lblHeader3 = New System.Windows.Forms.Label
        Me.lblLine3 = New System.Windows.Forms.Label
        Me.lblText1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblHeader2
        '
        Me.lblHeader2.AutoSize = True
        Me.lblHeader2.Location = New System.Drawing.Point(184, 8)
        Me.lblHeader2.Name = "lblHeader2"
        Me.lblHeader2.Size = New System.Drawing.Size(66, 13)
        Me.lblHeader2.TabIndex = 0
        Me.lblHeader2.Text = "License Key"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(232, 208)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(80, 24)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "&Update"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(320, 208)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(80, 24)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "&Close"
        '
        'lstDrive
        '
        Me.lstDrive.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstDrive.Location = New System.Drawing.Point(328, 88)
        Me.lstDrive.Name = "lstDrive"
        Me.lstDrive.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstDrive.Size = New System.Drawing.Size(72, 108)
        Me.lstDrive.TabIndex = 2
        '
        'lblLine1
        '
        Me.lblLine1.BackColor = System.Drawing.Color.Black
        Me.lblLine1.Location = New System.Drawing.Point(8, 16)
        Me.lblLine1.Name = "lblLine1"
        Me.lblLine1.Size = New System.Drawing.Size(160, 1)
        Me.lblLine1.TabIndex = 4
        '
        'lblHeader1
        '
        Me.lblHeader1.AutoSize = True
        Me.lblHeader1.Location = New System.Drawing.Point(8, 8)
        Me.lblHeader1.Name = "lblHeader1"
        Me.lblHeader1.Size = New System.Drawing.Size(63, 13)
        Me.lblHeader1.TabIndex = 5
        Me.lblHeader1.Text = "Component"
        '
        'cboSoftware
        '
        Me.cboSoftware.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSoftware.Location = New System.Drawing.Point(8, 32)
        Me.cboSoftware.Name = "cboSoftware"
        Me.cboSoftware.Size = New System.Drawing.Size(144, 21)
        Me.cboSoftware.TabIndex = 0
        '
        'lblLine2
        '
        Me.lblLine2.BackColor = System.Drawing.Color.Black
        Me.lblLine2.Location = New System.Drawing.Point(184, 16)
        Me.lblLine2.Name = "lblLine2"
        Me.lblLine2.Size = New System.Drawing.Size(216, 1)
        Me.lblLine2.TabIndex = 7
        '
        'txtLicense
        '
        Me.txtLicense.Location = New System.Drawing.Point(184, 32)
        Me.txtLicense.Name = "txtLicense"
        Me.txtLicense.Size = New System.Drawing.Size(216, 20)
        Me.txtLicense.TabIndex = 1
        Me.txtLicense.Text = ""
        '
        'lblHeader3
        '
        Me.lblHeader3.AutoSize = True
        Me.lblHeader3.Location = New System.Drawing.Point(8, 64)
        Me.lblHeader3.Name = "lblHeader3"
        Me.lblHeader3.Size = New System.Drawing.Size(36, 13)
        Me.lblHeader3.TabIndex = 9
        Me.lblHeader3.Text = "Drives"
        '
        'lblLine3
        '
        Me.lblLine3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLine3.BackColor = System.Drawing.Color.Black
        Me.lblLine3.Location = New System.Drawing.Point(8, 72)
        Me.lblLine3.Name = "lblLine3"
        Me.lblLine3.Size = New System.Drawing.Size(392, 1)
        Me.lblLine3.TabIndex = 10
        '
        'lblText1
        '
        Me.lblText1.Location = New System.Drawing.Point(8, 88)
        Me.lblText1.Name = "lblText1"
        Me.lblText1.Size = New System.Drawing.Size(312, 104)
        Me.lblText1.TabIndex = 11
        Me.lblText1.Text = "There may be multiple copies of the license file on disk. Please choose the drive" & _
        "s where you have projects built with the selected software component. These drive" & _
        "s will be searched for license files and each file will be updated with the new " & _
        "license key. There was a demo version key installed with the software setup. Do N" & _
        "OT type in an invalid key as this will cause even the demo version to not functio" & _
        "n."
        '
        'MainForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(410, 239)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblText1, Me.lblHeader3, Me.lblHeader2, Me.lblHeader1, Me.lblLine3, Me.txtLicense, Me.lblLine2, Me.cboSoftware, Me.lblLine1, Me.lstDrive, Me.cmdCancel, Me.cmdOK})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Dormevo License Tool"
        Me.ResumeLayout(False)

    End Sub

End Class
