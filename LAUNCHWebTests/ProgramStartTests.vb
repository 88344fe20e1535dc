Imports System.IO
Imports System.Threading

''' <summary>
''' The Helper run as the browser runs it, a process of its own (mono, MONO_IOMAP=all, the test's
''' display), so that MainForm_Load takes its own command line. xdotool presses Return to answer
''' a message box.
''' </summary>
<Collection("UI")>
Public Class ProgramStartTests

    Private m_Folder As String = NewDataFolder()

    Private Function StartHelper(ByVal arguments As String) As System.Diagnostics.Process
        Dim exe As String = Path.Combine(Path.GetDirectoryName(GetType(ProgramStartTests).Assembly.Location), "LAUNCH! Web Helper.exe")
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & arguments)
        psi.UseShellExecute = False
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Return System.Diagnostics.Process.Start(psi)
    End Function

    ''' <summary>Presses Return, then gives the program five seconds to get there before the next press.</summary>
    Private Sub PressReturnUntil(ByVal condition As Func(Of Boolean))
        For i As Integer = 1 To 12
            System.Diagnostics.Process.Start("xdotool", "key Return").WaitForExit()
            For j As Integer = 1 To 50
                If condition() Then Exit Sub
                Thread.Sleep(100)
            Next
        Next
    End Sub

    <Fact>
    Public Sub NoArgumentWithUnsentJob_AsksRestartsTheSenderThenConfigurationMode()
        Dim job As String = WriteJob(m_Folder, "job7.txt", "FilePrefix=job7", "LicKey=WRONG")
        File.WriteAllText(m_Folder & "Prepare.lch", job & vbLf)
        Dim helper As System.Diagnostics.Process = StartHelper("")
        Try
            ' Return answers the question about unsent jobs; the Sender then drops the job, and
            ' the Helper goes on into configuration mode.
            PressReturnUntil(Function() Not File.Exists(m_Folder & "Prepare.lch"))
            PumpUntil(Function() ReadLog(m_Folder).Contains(LAUNCH_Web_Helper.My.Resources.IDS_CONFIGMODE))
            Dim log As String = ReadLog(m_Folder)
            Assert.Contains(LAUNCH_Web_Helper.My.Resources.IDS_CONFIGMODE, log)
            Assert.Contains(LAUNCH_Web_Sender.My.Resources.IDS_BADLICENSE & " (" & job & ")", log)
            Assert.False(File.Exists(m_Folder & "Prepare.lch"))
            Assert.False(helper.HasExited)
        Finally
            If Not helper.HasExited Then helper.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub SetHttpAndSetFtpWords_WriteTheTransferModeAndClose()
        Dim ini As New LAUNCH_Web_Helper.ClassIniFile(m_Folder & "LAUNCH! Web.ini")
        For Each word As String In New String() {"SetHTTP", "SetFTP"}
            Dim helper As System.Diagnostics.Process = StartHelper("""" & WriteJob(m_Folder, "mode.lch", "Command1=" & word) & """")
            Assert.True(helper.WaitForExit(30000))
            Assert.Equal(If(word = "SetHTTP", "1", "0"), ini.GetString("Helper Info", "TransferMode", ""))
        Next
    End Sub

End Class
