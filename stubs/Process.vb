' Stand-in for the Windows shell's "open a web address": Mono 6.8's Process.Start finds xdg-open
' but never runs it. The programs' Process.Start calls reach this class (root namespace) unchanged:
' web addresses go to xdg-open, everything else to System.Diagnostics.Process, with each backslash
' of the arguments doubled, since Mono reads a backslash there as an escape and Windows does not.
Public Class Process

    Public Shared Function Start(ByVal fileName As String) As System.Diagnostics.Process
        Return Start(New System.Diagnostics.ProcessStartInfo(fileName))
    End Function

    Public Shared Function Start(ByVal fileName As String, ByVal arguments As String) As System.Diagnostics.Process
        Return Start(New System.Diagnostics.ProcessStartInfo(fileName, arguments))
    End Function

    Public Shared Function Start(ByVal info As System.Diagnostics.ProcessStartInfo) As System.Diagnostics.Process
        Dim target As Uri = Nothing
        If Uri.TryCreate(info.FileName, UriKind.Absolute, target) AndAlso (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps) Then
            Dim browser As New System.Diagnostics.ProcessStartInfo("xdg-open", """" & info.FileName & """")
            browser.UseShellExecute = False
            Return System.Diagnostics.Process.Start(browser)
        End If
        If info.Arguments <> "" Then info.Arguments = info.Arguments.Replace("\", "\\")
        Return System.Diagnostics.Process.Start(info)
    End Function

End Class
