Option Strict Off
Option Explicit On

''' <summary>
''' Opens a cash drawer wired to the control lines of the printer's serial port: the DTR or the RTS
''' line is raised for a short pulse. PecatiSka closes the printer's port before it calls this, so
''' the port is free.
''' </summary>
Public Class SerFiok
	'====================================================================
	'
	' Opis:     Otvoranje na fioka so impuls na DTR ili RTS na seriskata porta
	'
	'====================================================================

	''' <summary>
	''' Length of the pulse in milliseconds.
	''' </summary>
	Const IMPULS_MS As Integer = 200

	''' <summary>
	''' Nikako sends nothing. A port that cannot be opened is reported on the console and the
	''' receipt's result stays as it is.
	''' </summary>
	Public Sub PratiSignal(ByVal wKakoOtvoriFiok As ModPoc.KakoOtvoriFiok)
		If wKakoOtvoriFiok = ModPoc.KakoOtvoriFiok.Nikako Then Exit Sub

		Dim ImePorta As String = "COM" & TekParam.FiscComPort.ToString
		Try
			Using Porta As New System.IO.Ports.SerialPort(ImePorta)
				Porta.Open()
				If wKakoOtvoriFiok = ModPoc.KakoOtvoriFiok.DTR Then
					Porta.DtrEnable = True
					System.Threading.Thread.Sleep(IMPULS_MS)
					Porta.DtrEnable = False
				Else
					Porta.RtsEnable = True
					System.Threading.Thread.Sleep(IMPULS_MS)
					Porta.RtsEnable = False
				End If
				Porta.Close()
			End Using
		Catch exp As Exception
			Console.WriteLine("Ne uspeav da ja otvoram fiokata na " & ImePorta & ": " & exp.Message)
		End Try
	End Sub

End Class
