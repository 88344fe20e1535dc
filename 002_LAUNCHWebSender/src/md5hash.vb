Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Class used for creating MD5 hashes.
''' </summary>
Public Class MD5Hash
	''' <summary>
	''' Hashes the UTF-8 bytes of str, so non-ASCII characters hash as their multi-byte
	''' encoding. A null str makes GetBytes throw.
	''' </summary>
	Public Shared Function MD5Encrypt(ByVal str As String) As String
		' This method takes the string, hashes the string with MD5
		' and returns the 32 character uppercase hex string

		Dim md5Obj As New MD5CryptoServiceProvider()
		Dim sDataIn() As Byte
		Dim sDataOut() As Byte
		Dim sTemp As String = ""
		Dim I As Integer

		'first convert each string character into binary data
		sDataIn = Encoding.UTF8.GetBytes(str)

		'Calculate the hash out of the binary data
		sDataOut = md5Obj.ComputeHash(sDataIn)

		' Set the Hash class back to its initialised state for next use.
		md5Obj.Clear()
		' Loop through each byte of the hashed data and format each one
		' as two hexadecimal digits.
		For I = 0 To sDataOut.Length - 1
			' ToString("X") drops a leading zero, so padding keeps two digits per byte: 10
			' becomes "A", then "0A".
			sTemp = sTemp & sDataOut(I).ToString("X").PadLeft(2, "0"c)
		Next

		' return the data.
		Return sTemp
	End Function
End Class
