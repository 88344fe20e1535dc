<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Firewall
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
        Me.chkUseFirewall = New System.Windows.Forms.CheckBox()
        Me.lblType = New System.Windows.Forms.Label()
        Me.cboType = New System.Windows.Forms.ComboBox()
        Me.lblHost = New System.Windows.Forms.Label()
        Me.txtHost = New System.Windows.Forms.TextBox()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.txtUser = New System.Windows.Forms.TextBox()
        Me.lblPass = New System.Windows.Forms.Label()
        Me.txtPass = New System.Windows.Forms.TextBox()
        Me.chkPassive = New System.Windows.Forms.CheckBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'chkUseFirewall
        '
        Me.chkUseFirewall.Location = New System.Drawing.Point(12, 12)
        Me.chkUseFirewall.Name = "chkUseFirewall"
        Me.chkUseFirewall.Size = New System.Drawing.Size(300, 24)
        Me.chkUseFirewall.TabIndex = 0
        Me.chkUseFirewall.Text = "[UseFirewall]"
        Me.chkUseFirewall.UseVisualStyleBackColor = True
        '
        'lblType
        '
        Me.lblType.Location = New System.Drawing.Point(12, 47)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(120, 20)
        Me.lblType.TabIndex = 1
        Me.lblType.Text = "[Type]"
        '
        'cboType
        '
        Me.cboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboType.Location = New System.Drawing.Point(140, 44)
        Me.cboType.Name = "cboType"
        Me.cboType.Size = New System.Drawing.Size(232, 24)
        Me.cboType.TabIndex = 2
        '
        'lblHost
        '
        Me.lblHost.Location = New System.Drawing.Point(12, 79)
        Me.lblHost.Name = "lblHost"
        Me.lblHost.Size = New System.Drawing.Size(120, 20)
        Me.lblHost.TabIndex = 3
        Me.lblHost.Text = "[Host]"
        '
        'txtHost
        '
        Me.txtHost.Location = New System.Drawing.Point(140, 76)
        Me.txtHost.Name = "txtHost"
        Me.txtHost.Size = New System.Drawing.Size(232, 24)
        Me.txtHost.TabIndex = 4
        '
        'lblPort
        '
        Me.lblPort.Location = New System.Drawing.Point(12, 111)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(120, 20)
        Me.lblPort.TabIndex = 5
        Me.lblPort.Text = "[Port]"
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(140, 108)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(232, 24)
        Me.txtPort.TabIndex = 6
        '
        'lblUser
        '
        Me.lblUser.Location = New System.Drawing.Point(12, 143)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(120, 20)
        Me.lblUser.TabIndex = 7
        Me.lblUser.Text = "[User]"
        '
        'txtUser
        '
        Me.txtUser.Location = New System.Drawing.Point(140, 140)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(232, 24)
        Me.txtUser.TabIndex = 8
        '
        'lblPass
        '
        Me.lblPass.Location = New System.Drawing.Point(12, 175)
        Me.lblPass.Name = "lblPass"
        Me.lblPass.Size = New System.Drawing.Size(120, 20)
        Me.lblPass.TabIndex = 9
        Me.lblPass.Text = "[Pass]"
        '
        'txtPass
        '
        Me.txtPass.Location = New System.Drawing.Point(140, 172)
        Me.txtPass.Name = "txtPass"
        Me.txtPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPass.Size = New System.Drawing.Size(232, 24)
        Me.txtPass.TabIndex = 10
        '
        'chkPassive
        '
        Me.chkPassive.Location = New System.Drawing.Point(12, 204)
        Me.chkPassive.Name = "chkPassive"
        Me.chkPassive.Size = New System.Drawing.Size(300, 24)
        Me.chkPassive.TabIndex = 11
        Me.chkPassive.Text = "[Passive]"
        Me.chkPassive.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(186, 240)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(90, 29)
        Me.btnOK.TabIndex = 12
        Me.btnOK.Text = "[OK]"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(282, 240)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(90, 29)
        Me.btnCancel.TabIndex = 13
        Me.btnCancel.Text = "[Cancel]"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Firewall
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(384, 281)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.chkPassive)
        Me.Controls.Add(Me.txtPass)
        Me.Controls.Add(Me.lblPass)
        Me.Controls.Add(Me.txtUser)
        Me.Controls.Add(Me.lblUser)
        Me.Controls.Add(Me.txtPort)
        Me.Controls.Add(Me.lblPort)
        Me.Controls.Add(Me.txtHost)
        Me.Controls.Add(Me.lblHost)
        Me.Controls.Add(Me.cboType)
        Me.Controls.Add(Me.lblType)
        Me.Controls.Add(Me.chkUseFirewall)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Firewall"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Firewall"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkUseFirewall As System.Windows.Forms.CheckBox
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents cboType As System.Windows.Forms.ComboBox
    Friend WithEvents lblHost As System.Windows.Forms.Label
    Friend WithEvents txtHost As System.Windows.Forms.TextBox
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents lblPass As System.Windows.Forms.Label
    Friend WithEvents txtPass As System.Windows.Forms.TextBox
    Friend WithEvents chkPassive As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
