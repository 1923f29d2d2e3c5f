' Holds two shared string arrays, each Nothing until some code assigns it.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Partial Public Class IzvKomerc
	
	Private Shared sInfo() As String
	
	Private Shared Koment() As String

End Class
