Public Class AboutHelper

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.Icon = MY_ICON
        Me.Text = My.Application.Info.Title
        Me.lblTitle.Text = My.Application.Info.Title
        Me.lblVersion.Text = My.Application.Info.Version.ToString
        Me.lblDisclaimer.Text = My.Resources.IDS_DISCLAIMER
        Me.btnOK.Text = My.Resources.IDB_OK
    End Sub

End Class
