Public Class ClassLicensing

Const EXPIRATION_KEY As String = "ExpirationDate"
Private m_TransferMode As modCommon.TransferMode
Private m_LICKEY_KEY As String
Private m_LICFIELD_KEY As String

    '*************************************************************************************************
    '* Name: VerifyLicense
    '* Abstract: Given the path to the .lch file, determine whether the dongle supports it info about
    '* compression or encryption. Return True in Valid, False is not.
    '*************************************************************************************************
    Public Function VerifyLicense(ByRef documentFile As String, ByRef bUseCompression As Boolean, _
                ByRef bUseEncryption As Boolean, ByVal bTestMode As Boolean) As Boolean
    Dim strPrivateKEY As String
    Dim iniFile As ClassIniFile
    Dim strCompression_Flag As String
    Dim strEncryption_Flag As String
    Dim strLicenseFields As String
    Dim strLicenseCheck As String
    
        iniFile = New ClassIniFile(documentFile)

        On Error Resume Next

        If bTestMode Then
            bUseCompression = True
            bUseEncryption = True
            Return True
        End If

        strLicenseFields = GetLicenseFields(documentFile).ToUpper
        strLicenseCheck = iniFile.GetString("LAUNCH", m_LICKEY_KEY, "").ToUpper

        strPrivateKEY = MD5Hash.MD5Encrypt(strLicenseFields & "BosonTheMeson")
        If Len(strPrivateKEY) > 0 And strPrivateKEY = strLicenseCheck Then
            strCompression_Flag = UCase(iniFile.GetString("LAUNCH", "CompressionFlag", "N"))
            strEncryption_Flag = UCase(iniFile.GetString("LAUNCH", "EncryptionFlag", "N"))
            If strCompression_Flag = "Y" Then bUseCompression = True
            If strEncryption_Flag = "Y" Then bUseEncryption = True
            Return True
        End If

        Return False
        
    End Function

    '*************************************************************************************************
    '* Name: GetLicenseFields
    '* Abstract: Helper function for VerifyLicense... returns the concatenated values
    '* of the fields found for the license features
    '*************************************************************************************************
    Public Function GetLicenseFields(ByRef documentFile As String) As String
    Dim iniFile As ClassIniFile
    Dim strFieldValue As String
    Dim intFieldCount As Integer
    Dim strFieldName As String
    
        iniFile = New ClassIniFile(documentFile)

        On Error Resume Next

        GetLicenseFields = ""
        intFieldCount = 0
        While True
            strFieldName = iniFile.GetString("LAUNCH", m_LICFIELD_KEY & (intFieldCount + 1), "")
            If strFieldName = "" Then Exit Function
            intFieldCount = intFieldCount + 1
            strFieldValue = iniFile.GetString("LAUNCH", strFieldName, "")
            GetLicenseFields = GetLicenseFields & strFieldValue
        End While
        
    End Function
    
    
    '*************************************************************************************************
    '* Name: VerifyExpiration
    '* Abstract: Given the path to the .lch file,  Return True in Valid, False is not.
    '*************************************************************************************************
    Public Function VerifyExpiration(ByRef documentFile As String, ByVal bTestMode As Boolean) As Boolean
    Dim strExpiration As String
    Dim lExpDate As Long
    Dim lCurDate As Long
    Dim dtCurDate As Date = Date.Now
    Dim iniFile As ClassIniFile = New ClassIniFile(documentFile)

        On Error Resume Next

        strExpiration = UCase(iniFile.GetString("LAUNCH", EXPIRATION_KEY, ""))
        If strExpiration = "" Or bTestMode Then Return True
        lExpDate = CType(strExpiration, Long)
        lCurDate = CType(dtCurDate.ToString("yyyMMdd"), Long)
        If lCurDate > lExpDate Then
            VerifyExpiration = False
        Else
            VerifyExpiration = True
        End If
        
        On Error GoTo 0
        
    End Function

    '*************************************************************************************************
    '* Name: Constructor
    '* Abstract: Used to set the types of keys to use when validating the file. NOTE: This was
    '* necessary because Production was sending both types of transfers to the helper. 
    '*************************************************************************************************
    Public Sub New(ByVal inMode As modCommon.TransferMode)
        m_TransferMode = inMode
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
