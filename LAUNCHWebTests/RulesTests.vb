Imports System.IO

''' <summary>The rules the jobs rest on: the INI stand-in as ClassIniFile uses it, and the licence and expiry checks.</summary>
<Collection("UI")>
Public Class RulesTests

    ''' <summary>
    ''' A separate folder per test instance keeps the INI and job files of different tests apart.
    ''' </summary>
    Private m_Folder As String = NewDataFolder()

    <Fact>
    Public Sub IniFile_ReadsWritesReplacesAndDeletes()
        ' Spaces around the value and LF-only line endings are both accepted on reading.
        File.WriteAllText(m_Folder & "t.ini", "[LAUNCH]" & vbLf & "FTPHost = ftp.example " & vbLf & "[Other]" & vbLf & "Port=21" & vbLf)
        Dim ini As New LAUNCH_Web_Helper.ClassIniFile(m_Folder & "t.ini")
        ' Section and key lookups ignore case, and the value comes back trimmed.
        Assert.Equal("ftp.example", ini.GetString("launch", "ftphost", "x"))
        Assert.Equal("x", ini.GetString("LAUNCH", "Missing", "x"))
        Assert.Equal(21, ini.GetInteger("Other", "Port", 0))
        Assert.Equal(7, ini.GetInteger("Other", "None", 7))
        ini.WriteString("LAUNCH", "FTPHost", "other.example")
        ini.WriteString("LAUNCH", "File1", "a b.txt")
        ini.WriteBoolean("New Section", "Flag", True)
        Assert.Equal("other.example", ini.GetString("LAUNCH", "FTPHost", ""))
        Assert.Equal("a b.txt", ini.GetString("LAUNCH", "File1", ""))
        Assert.True(ini.GetBoolean("New Section", "Flag", False))
        ' Writing Nothing removes the key line, so the default comes back.
        ini.WriteString("LAUNCH", "File1", Nothing)
        Assert.Equal("", ini.GetString("LAUNCH", "File1", ""))
        ' A rewrite drops the spaces around "=", keeps the order of sections and keys, adds a new
        ' section at the end, and writes True as 1.
        Assert.Equal("[LAUNCH]|FTPHost=other.example|[Other]|Port=21|[New Section]|Flag=1", _
            String.Join("|", File.ReadAllLines(m_Folder & "t.ini")))
        ' Reads are capped at 255 characters, so even a 300-character default comes back cut to
        ' 255.
        Assert.Equal(New String("v"c, 255), ini.GetString("LAUNCH", "Long", New String("v"c, 300)))
    End Sub

    ''' <summary>Both parts keep a copy of ClassLicensing; the same rules hold for each.</summary>
    <Fact>
    Public Sub Licence_NoOrWrongKeyFailsTestModePassesHttpReadsLic2()
        ' Test mode is the fourth argument of VerifyLicense. Only there do the Y flags set
        ' compress and encrypt.
        Dim job As String = WriteJob(m_Folder, "lic.txt", "LicField1=Company", "Company=ACME", "Lic2Field1=Dept", "Dept=Print", _
            "LicKey=0123456789ABCDEF0123456789ABCDEF", "CompressionFlag=Y", "EncryptionFlag=Y")
        Dim nokey As String = WriteJob(m_Folder, "nokey.txt", "LicField1=Company", "Company=ACME")
        For Each lic As Object In New Object() {New LAUNCH_Web_Helper.ClassLicensing(LAUNCH_Web_Helper.TransferMode.modeFTP), _
                                                New LAUNCH_Web_Sender.ClassLicensing(LAUNCH_Web_Sender.TransferMode.modeFTP)}
            Dim compress As Boolean = False, encrypt As Boolean = False
            ' With no LicKey at all, the check fails in both copies.
            Assert.False(lic.VerifyLicense(nokey, compress, encrypt, False))
            Assert.False(lic.VerifyLicense(job, compress, encrypt, False))
            ' A failed check leaves both ByRef flags False.
            Assert.False(compress Or encrypt)
            Assert.True(lic.VerifyLicense(job, compress, encrypt, True))
            Assert.True(compress And encrypt)
            ' In FTP mode the licence text is the value of the field that LicField1 names.
            Assert.Equal("ACME", lic.GetLicenseFields(job))
        Next
        ' In HTTP mode the Lic2Field1 field is read instead.
        Assert.Equal("Print", New LAUNCH_Web_Helper.ClassLicensing(LAUNCH_Web_Helper.TransferMode.modeHTTP).GetLicenseFields(job))
        Assert.Equal("Print", New LAUNCH_Web_Sender.ClassLicensing(LAUNCH_Web_Sender.TransferMode.modeHTTP).GetLicenseFields(job))
    End Sub

    <Fact>
    Public Sub Expiration_PastDateFailsUnlessTestMode()
        ' Dates are yyyyMMdd. Yesterday fails outside test mode, while today and a job without a
        ' date pass.
        Dim past As String = WriteJob(m_Folder, "past.txt", "ExpirationDate=" & Now.AddDays(-1).ToString("yyyyMMdd"))
        Dim today As String = WriteJob(m_Folder, "today.txt", "ExpirationDate=" & Now.ToString("yyyyMMdd"))
        Dim none As String = WriteJob(m_Folder, "none.txt", "FilePrefix=none")
        For Each lic As Object In New Object() {New LAUNCH_Web_Helper.ClassLicensing(LAUNCH_Web_Helper.TransferMode.modeFTP), _
                                                New LAUNCH_Web_Sender.ClassLicensing(LAUNCH_Web_Sender.TransferMode.modeFTP)}
            Assert.False(lic.VerifyExpiration(past, False))
            Assert.True(lic.VerifyExpiration(past, True))
            Assert.True(lic.VerifyExpiration(today, False))
            Assert.True(lic.VerifyExpiration(none, False))
        Next
    End Sub

End Class
