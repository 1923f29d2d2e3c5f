' Holds private state for a partial form class derived from MaskOpst: a string, a reference to a
' Windows form, and a stored screen location and size.
Option Strict Off
Option Explicit On
Partial Public Class MaskKomint
	Inherits WTrgP.MaskOpst
	
	
	Private bOdnadvorSifKup As String
	Private bPovikanOdForm As System.Windows.Forms.Form
	
	
    'DM2
    'DM3
    
	
	
	Private bBeseMemoLok As System.Drawing.Point
	Private bBeseMemoSize As System.Drawing.Size
	
	
#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#End Region
End Class
