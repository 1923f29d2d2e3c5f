Option Strict Off
Option Explicit On
Partial Public Class MaskDoznaki
	Inherits MaskOpst
#Region "Windows Form Designer generated code "
#End Region 
End Class
