' Hashes text with MD5 over its UTF-8 bytes and returns 32 uppercase hex characters.
Imports System.Text
Imports System.Security.Cryptography


Public Class MD5Hash
	Public Shared Function MD5Encrypt( ByVal str  As String ) As String
		Dim strRes As String = ""
		Dim aryByData As Byte()
		Dim aryBuffer As Byte()
		Dim md5 As New MD5CryptoServiceProvider()

		aryByData = Encoding.UTF8.GetBytes(str)
		aryBuffer = md5.ComputeHash(aryByData)
		md5.Clear()

		Dim i As Integer
		For i = 0 To aryBuffer.Length - 1
			' Format "X" drops leading zeros, so the padding turns byte 10 from "A" into "0A".
			strRes += aryBuffer(i).ToString("X").PadLeft(2, "0"c)
		Next

		MD5Encrypt = strRes
	End Function
End Class
