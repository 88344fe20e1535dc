Imports System.Text
Imports System.Security
Imports System.Security.Cryptography
Imports System.IO
Public Class ClassLicensing

    Private m_TransferMode As modCommon.TransferMode

    Private m_LICKEY_KEY As String
    Private m_LICFIELD_KEY As String

    Const EXPIRATION_KEY As String = "ExpirationDate"

    public function VerifyLicense _
        ( ByRef documentFile as string, _
          ByRef bUseCompression As Boolean, _
          ByRef bUseEncryption As Boolean, _
          bTestMode As Boolean _
        ) As boolean

            '**************************************************************************
            '    METHOD: VerifyLicense()
            '   PURPOSE: Compare a computed license key to one taken from the ini file.
            '**************************************************************************
    Dim strLicenseFields As String
    Dim strComputedKey As String
    Dim strLoadedKey As String
    Dim objIniFile As classIniFile

    objIniFile = New ClassIniFile(documentFile)
    On Error Resume Next

    ' Quick check for debug status via ini file entry
    if objIniFile.GetString("LAUNCH", "AndNowForSomethingCompletelyDifferent", "") = "debug" Or _
        bTestMode then
        bUseCompression = true
        bUseEncryption = True
        VerifyLicense = true
        Exit Function
    End if

    strLicenseFields = GetLicenseFields(documentFile)
    strLicenseFields = ucase(strLicenseFields)

    strLoadedKey = objIniFile.GetString("LAUNCH", m_LICKEY_KEY, "")

    strLoadedKey = ucase(strLoadedKey)
    strComputedKey = MD5Hash.MD5Encrypt(strLicenseFields + "LICENSE_SALT_PLACEHOLDER")

    if len(strComputedKey) > 0 and strComputedKey = strLoadedKey then

        If UCase(objIniFile.GetString("LAUNCH", "CompressionFlag", "N")) = "Y" Then
		    bUseCompression = True
	    End If

	    If UCase(objIniFile.GetString("LAUNCH", "EncryptionFlag", "N")) = "Y" Then
		    bUseEncryption = True
	    End If

        VerifyLicense = true
    Else
        VerifyLicense = false
    End If

End Function


    public function GetLicenseFields ( ByRef documentFile as string) as string
    '**************************************************************************
    '    METHOD: GetLicenseFields()
    '   PURPOSE: Put together a string of the LICFIELD fields for hashing
    ' COMMENTS: Every field in the ini file whose name begins with LICFIELD
    '           is written out to the file or hash, as applicable.
    '**************************************************************************
    Dim objIniFile As classIniFile
    Dim strLicenseFields As String
    Dim strCurrentField As String
    Dim nLicFieldIndex As Integer
    Dim strBuffer As String

    objIniFile = New ClassIniFile(documentFile)
    On Error Resume Next

    strLicenseFields = ""

    Do
        ' strBuffer = n'th value
        strCurrentField = objIniFile.GetString("LAUNCH", m_LICFIELD_KEY + _
                                               CStr(CInt(nLicFieldIndex) + 1), "")

        ' Check for break out
        if strCurrentField = "" then exit Do

        ' Bump the index
        nLicFieldIndex = CInt(nLicFieldIndex) + 1

        ' Test for a value
        strBuffer = objIniFile.GetString("LAUNCH", strCurrentField, "")

        ' Add this piece to the police report.
        strLicenseFields = _
            strLicenseFields + strBuffer

    Loop

    GetLicenseFields = strLicenseFields

End Function

    public function VerifyExpiration (ByRef documentFile as string, bTestMode As Boolean) as Boolean
    '**************************************************************************
    '    METHOD: VerifyExpiration()
    '   PURPOSE: Determine if the license has expired.
    ' COMMENTS: If the client has expired, the user will be alerted and 
    '           transmission of orders will not be allowed.
    '**************************************************************************
    Dim strExpiration As String
    Dim lExpiration As Long
    Dim lToday As Long
    Dim dteCompute As Date
    Dim objIniFile As classIniFile

    dteCompute = Date.Now
    objIniFile = New ClassIniFile(documentFile)
    On Error Resume Next
    strExpiration = UCase(objIniFile.GetString("LAUNCH", _
                          EXPIRATION_KEY, ""))

    if strExpiration = "" Or bTestMode then
        VerifyExpiration = True
        Exit Function
    end if

    lExpiration = CLng(strExpiration)

    dteCompute = Date.Now
    lToday = CLng(dteCompute.ToString("yyyMMdd"))

    if lToday > lExpiration then
        VerifyExpiration = False
    else
        VerifyExpiration = True
    end if
    On Error GoTo 0

End Function

    Public Sub New(inMode As modcommon.TransferMode)
    
    m_transferMode = inMode
    
    Select Case m_TransferMode
    
    Case modCommon.TransferMode.modeHTTP
        m_LICKEY_KEY = "Lic2Key"
        m_LICFIELD_KEY = "Lic2Field"
        
    Case modCommon.TransferMode.modeFTP
        m_LICKEY_KEY = "LicKey"
        m_LICFIELD_KEY = "LicField"

    End Select
    
    End Sub


End Class
