' Parses one FTP reply line into its three-character code and whole trimmed text, and flags
' failures from the code's first digit.
Imports System.ComponentModel
Namespace Intersoft.NET.FTP
	Public Class FTPResponse
		Protected m_strCode As String
		Protected m_strMessage As String
		Public ReadOnly Property Codigo() As String
			Get
				Return m_strCode
			End Get
		End Property
		Public ReadOnly Property Mensaje() As String
			Get
				Return m_strMessage
			End Get
		End Property
		Public ReadOnly Property IsError() As Boolean
			Get
				' A reply whose first character is not a digit never counts as an error.
				If Not Char.IsDigit(m_strCode.Substring(0, 1)) Or Not Char.IsDigit(m_strCode.Substring(0, 1)) Or Not Char.IsDigit(m_strCode.Substring(0, 1)) Then
					Return False
				Else
					Return m_strCode.Substring(0, 1) = 4 Or m_strCode.Substring(0, 1) = 5
				End If
			End Get
		End Property

		Public Sub New(ByVal strString As String)
			' "550 No file" gives code "550", and IsError is True; trimmed input under three
			' characters makes Substring throw.
			m_strCode = strString.Trim.Substring(0, 3)
			m_strMessage = strString.Trim
		End Sub

	End Class
End Namespace
