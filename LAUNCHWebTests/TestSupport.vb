Imports System.IO
Imports System.Threading

''' <summary>
''' What the tests share: a fresh data folder per test (XDG_CONFIG_HOME, where Mono keeps
''' ApplicationData), a browser stand-in on the PATH that records what it was asked to open, a
''' watcher that answers the programs' message boxes, and a message pump.
''' </summary>
Public Module TestSupport

    Public ReadOnly BrowserLog As String = Path.Combine(Path.GetTempPath(), "launchweb-browser.log")

    Sub New()
        ' The Sender asks its questions from the timer's pool threads; the form context a message
        ' box installs there would outlive the test and catch Mono's HttpWebRequest continuations.
        WindowsFormsSynchronizationContext.AutoInstall = False
        Dim binDir As String = Path.Combine(Path.GetTempPath(), "launchweb-bin")
        Directory.CreateDirectory(binDir)
        File.WriteAllText(Path.Combine(binDir, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$@"" >> '" & BrowserLog & "'" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(binDir, "xdg-open") & """").WaitForExit()
        Environment.SetEnvironmentVariable("PATH", binDir & ":" & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    ''' <summary>A new empty ApplicationData; returns the programs' data folder in it, with its INI.</summary>
    Public Function NewDataFolder(Optional ByVal registered As Boolean = True) As String
        Dim home As String = Path.Combine(Path.GetTempPath(), "launchweb-" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home)
        Dim folder As String = Path.Combine(home, "LAUNCH! Web Helper") & "/"
        Directory.CreateDirectory(folder)
        If registered Then File.WriteAllText(folder & "LAUNCH! Web.ini", "[Helper Info]" & vbLf & "RegisterSuccess=Y" & vbLf)
        If File.Exists(BrowserLog) Then File.Delete(BrowserLog)
        Return folder
    End Function

    Public Function ReadBrowserLog() As String
        For i As Integer = 1 To 50
            If File.Exists(BrowserLog) Then Return File.ReadAllText(BrowserLog)
            Thread.Sleep(100)
        Next
        Return ""
    End Function

    Public Function ReadLog(ByVal folder As String) As String
        Dim f As String = folder & "LAUNCH! Web.log"
        Return If(File.Exists(f), File.ReadAllText(f), "")
    End Function

    ''' <summary>Writes a job file (INI text) from key=value lines under [LAUNCH].</summary>
    Public Function WriteJob(ByVal folder As String, ByVal name As String, ByVal ParamArray lines() As String) As String
        Dim f As String = Path.Combine(folder, name)
        File.WriteAllText(f, "[LAUNCH]" & vbLf & String.Join(vbLf, lines) & vbLf)
        Return f
    End Function

    Public Sub PumpUntil(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 30)
        Dim deadline As DateTime = DateTime.Now.AddSeconds(seconds)
        While Not condition() AndAlso DateTime.Now < deadline
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

End Module

''' <summary>
''' Answers every message box or other dialog that opens while it runs (on any thread) and keeps
''' its type and text.
''' </summary>
Public Class DialogWatcher
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Private m_Answer As DialogResult
    Private WithEvents m_Timer As New System.Windows.Forms.Timer

    Public Sub New(Optional ByVal answer As DialogResult = DialogResult.OK)
        m_Answer = answer
        m_Timer.Interval = 50
        m_Timer.Start()
    End Sub

    Private Sub OnTick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
        For Each f As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form)())
            If (f.GetType().Name = "MessageBoxForm" OrElse f.Modal) AndAlso f.Visible AndAlso f.Tag Is Nothing Then
                f.Tag = "answered"
                Dim text As String = f.GetType().Name & vbLf
                For Each fi As Reflection.FieldInfo In f.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                    If fi.FieldType Is GetType(String) Then text &= CStr(fi.GetValue(f)) & vbLf
                Next
                SyncLock Messages
                    Messages.Add(text)
                End SyncLock
                Dim box As Form = f
                f.BeginInvoke(New MethodInvoker(Sub() box.DialogResult = m_Answer))
            End If
        Next
    End Sub

    Public Function Saw(ByVal text As String) As Boolean
        SyncLock Messages
            Return Messages.Exists(Function(m) m.Contains(text))
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Timer.Stop()
        m_Timer.Dispose()
    End Sub

End Class
