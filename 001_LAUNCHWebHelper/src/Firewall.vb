''' <summary>
''' Edits what the Sender reads for an FTP login through a firewall: [Firewall Info] in INI_FILE
''' and the data socket mode in [Helper Info]. The nine type names stand for the FirewallType
''' values after ftNone, in enum order.
''' </summary>
Public Class Firewall

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.Icon = MY_ICON
        Me.Text = My.Resources.IDS_FIREWALLCONFIG
        Me.chkUseFirewall.Text = My.Resources.IDS_USEFIREWALL
        Me.lblType.Text = My.Resources.IDS_FIREWALLTYPE
        Me.cboType.Items.AddRange(New Object() {My.Resources.IDS_FIREWALLTYPE0, My.Resources.IDS_FIREWALLTYPE1, _
            My.Resources.IDS_FIREWALLTYPE2, My.Resources.IDS_FIREWALLTYPE3, My.Resources.IDS_FIREWALLTYPE4, _
            My.Resources.IDS_FIREWALLTYPE5, My.Resources.IDS_FIREWALLTYPE6, My.Resources.IDS_FIREWALLTYPE7, _
            My.Resources.IDS_FIREWALLTYPE8})
        Me.lblHost.Text = My.Resources.IDS_FIREWALLHOST
        Me.lblPort.Text = My.Resources.IDS_FIREWALLPORT
        Me.lblUser.Text = My.Resources.IDS_FIREWALLUSER
        Me.lblPass.Text = My.Resources.IDS_FIREWALLPASS
        Me.chkPassive.Text = My.Resources.IDS_PASSIVEFTP
        Me.btnOK.Text = My.Resources.IDB_OK
        Me.btnCancel.Text = My.Resources.IDB_Cancel
    End Sub

    ' The default instance is shown again after it was closed, so the INI is read each time it shows.
    Private Sub Firewall_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible Then Exit Sub
        Dim ini As ClassIniFile = New ClassIniFile(INI_FILE)
        Dim intType As Integer = ini.GetInteger(FIREWALL_SECTION, FTYPE_KEY, FirewallType.ftSite)
        chkUseFirewall.Checked = (ini.GetString(FIREWALL_SECTION, FINUSE_KEY, "0") = "1")
        If intType < FirewallType.ftSite Or intType > FirewallType.ftRaptor Then intType = FirewallType.ftSite
        cboType.SelectedIndex = intType - FirewallType.ftSite
        txtHost.Text = ini.GetString(FIREWALL_SECTION, FTPHOST_KEY, "")
        txtPort.Text = ini.GetString(FIREWALL_SECTION, FTPPORT_KEY, "21")
        txtUser.Text = ini.GetString(FIREWALL_SECTION, FTPUSER_KEY, "")
        txtPass.Text = DeCrypt(ini.GetString(FIREWALL_SECTION, FTPPASSWORD_KEY, ""))
        chkPassive.Checked = (UCase(ini.GetString(GENERAL_SECTION, SOCKETMODE_KEY, "PASV")) <> "PORT")
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim ini As ClassIniFile = New ClassIniFile(INI_FILE)
        ini.WriteString(FIREWALL_SECTION, FINUSE_KEY, IIf(chkUseFirewall.Checked, "1", "0"))
        ini.WriteInteger(FIREWALL_SECTION, FTYPE_KEY, cboType.SelectedIndex + FirewallType.ftSite)
        ini.WriteString(FIREWALL_SECTION, FTPHOST_KEY, txtHost.Text)
        ini.WriteString(FIREWALL_SECTION, FTPPORT_KEY, txtPort.Text)
        ini.WriteString(FIREWALL_SECTION, FTPUSER_KEY, txtUser.Text)
        ini.WriteString(FIREWALL_SECTION, FTPPASSWORD_KEY, rot13(txtPass.Text))
        ini.WriteString(GENERAL_SECTION, SOCKETMODE_KEY, IIf(chkPassive.Checked, "PASV", "PORT"))
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
