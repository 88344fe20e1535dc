' Reads and writes values in one INI file through the Win32 private-profile functions, with the
' path fixed at construction. Each write goes through WriteString, which calls Flush so the
' system's cached copy of the file is written out at once. Booleans are stored as the integers 1
' and 0.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Public Class ClassIniFile

	<DllImport("kernel32.dll", EntryPoint:="GetPrivateProfileString", SetLastError:=True)> _
	Private Shared Function GetPrivateProfileString( _
		ByVal lpAppName As String, _
		ByVal lpKeyName As String, _
		ByVal lpDefault As String, _
		ByVal lpReturnedString As StringBuilder, _
		ByVal nSize As Integer, _
		ByVal lpFileName As String) As Integer
	End Function

	<DllImport("kernel32.dll", EntryPoint:="GetPrivateProfileInt", SetLastError:=True)> _
	Private Shared Function GetPrivateProfileInt( _
		ByVal lpAppName As String, _
		ByVal lpKeyName As String, _
		ByVal nDefault As Integer, _
		ByVal lpFileName As String) As Integer
	End Function

	<DllImport("kernel32.dll", EntryPoint:="WritePrivateProfileString", SetLastError:=True)> _
	Private Shared Function WritePrivateProfileString( _
		ByVal lpAppName As String, _
		ByVal lpKeyName As String, _
		ByVal lpString As String, _
		ByVal lpFileName As String) As Boolean
	End Function

	''' <summary>
	''' Passing null section, key and value to this call makes Windows flush its cached copy of the
	''' file to disk instead of writing an entry.
	''' </summary>
	Private Declare Function FlushPrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" ( _
		ByVal lpApplicationName As Integer, _
		ByVal lpKeyName As Integer, _
		ByVal lpString As Integer, _
		<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) As Integer

	Private strFileName As String

	Public Sub New(ByVal Filename As String)
		' A bare name such as "app.ini" has no directory part, so it is placed beside the
		' executable.
		If Path.GetDirectoryName(Filename) = "" Then
		' wasn't given an absolute path?
			Filename = Path.Combine(Application.StartupPath, Filename)
		End If
		Me.strFileName = Filename
	End Sub

	Public ReadOnly Property FileName() As String
		Get
			Return Me.strFileName
		End Get
	End Property

	Public Function GetString(ByVal Section As String, ByVal Key As String, ByVal [Default] As String) As String
		Dim objResult As New StringBuilder(256)
		' The API returns the count of characters copied, without the terminator. A value longer
		' than 255 characters comes back cut to fit the 256-character buffer, and a missing key
		' yields the default.
		Dim lngCopied As Integer = GetPrivateProfileString(Section, Key, [Default], objResult, objResult.Capacity, Me.strFileName)
		GetString = ""
		If lngCopied > 0 Then 
			GetString = Left(objResult.ToString(), lngCopied)
		End If
	End Function

	Public Function GetInteger(ByVal Section As String, ByVal Key As String, ByVal [Default] As Integer) As Integer
		Return GetPrivateProfileInt(Section, Key, [Default], Me.strFileName)
	End Function

	Public Function GetBoolean(ByVal Section As String, ByVal Key As String, ByVal [Default] As Boolean) As Boolean
		' A True default becomes 1 and a False default becomes 0. Only a stored value of exactly 1
		' reads as True, so "2" or "-1" give False.
		Return GetPrivateProfileInt(Section, Key, (-(CInt([Default] = True))), Me.strFileName) = 1
	End Function

	Public Sub WriteString(ByVal Section As String, ByVal Key As String, ByVal Value As String)
		WritePrivateProfileString(Section, Key, Value, Me.strFileName)
		Me.Flush()
	End Sub

	Public Sub WriteInteger(ByVal Section As String, ByVal Key As String, ByVal Value As Integer)
		WriteString(Section, Key, CStr(Value))
		Me.Flush()
	End Sub

	Public Sub WriteBoolean(ByVal Section As String, ByVal Key As String, ByVal Value As Boolean)
		' Negating the comparison turns True into 1 and False into 0, matching what GetBoolean
		' expects.
		WriteString(Section, Key, CStr((-(Value = True))))
		Me.Flush()
	End Sub

	Private Sub Flush()
		FlushPrivateProfileString(0, 0, 0, strFileName)
	End Sub

End Class
