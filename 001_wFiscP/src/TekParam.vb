Option Strict Off
Option Explicit On

''' <summary>
''' The program's settings. Smetka.xml in PatekaKonfig carries each run's parameters; what it does
''' not give is taken from here.
''' </summary>
Public Class TekParam

	''' <summary>
	''' The fiscal printer's COM port when the command's ComPort is 0 or missing: COM2, the same
	''' default as fisc_comport in WTrgP. SerFiok opens the drawer on this port too.
	''' </summary>
	Public Shared FiscComPort As Byte = 2

End Class
