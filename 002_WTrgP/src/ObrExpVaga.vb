''' <summary>
''' Exports the records for the entered code and location to a text file, then runs a batch file on
''' it. DrugoLoad fills in default values, and NacrtajEkran lays out the input fields.
''' IzvrsiObrabotka requires both fields to be filled before it calls Eksportiraj. Eksportiraj drops
''' any leftover ##TmpVaga table, and CitajTmpVaga collects the "Zapis" column from
''' sp_ExpKonVaga_Read. ZapisiVoFile then writes these values to C:\vaga\ExpVaga.txt, and
''' konvert.bat runs only when this chain reports success.
''' </summary>
Public Class ObrExpVaga

#Region "Main"
    Public Sub New(ByVal AktMoznost As String)

		MyBase.New("", AktMoznost)
		txtSifOE = New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)
		txtLokacija = New OpstTextBox
		txtFolder = New OpstTextBox
		InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
		Return ""
    End Function

    Protected Overrides Sub DrugoLoad()
		txtSifOE.Text = Zemi.MojaOrgEd
		txtLokacija.Text = "V"
		txtFolder.Text = "C:\Vaga\"
		lblImeFolder.Text = "Folder:"
		txtFolder.Font = New Font(TekProm.fontTekLat, 9)

		With TekstPoraki
			.Top += 80
			.Width += 10
		End With
    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
		Me.GreskaProv.ContainerControl = Me
		OpstiPodatociForma("", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
		DodPoleOpisMe("m-oe", 3, lblSifOE, txtSifOE, lblImeOE, 20)
		DodPoleMe("Lokacija", 10, lblLokacija, txtLokacija)
		DodPoleMe("", 10, lblImeFolder, txtFolder)
	End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
		If txtSifOE.Text = "" Then Msg.Por("VnOrgEd") : Exit Sub
		If txtLokacija.Text = "" Then Msg.Por("VnLokacija") : Exit Sub
        Eksportiraj()
        Me.ActiveControl = cmdKraj
	End Sub

#End Region

#Region "Metodi"
	Private Sub Eksportiraj()
		Dim cmd As New SqlClient.SqlCommand
		' The drop fails when no ##TmpVaga exists, and the empty Catch lets the export go on.
		Try	'da nema prethodni
			With cmd
				.Connection = cn
				.CommandType = 1		 'adCmdText = 1  adCmdStoredProc = 4
				.CommandText = "DROP TABLE ##TmpVaga"
				.ExecuteNonQuery()
			End With
		Catch ex As Exception
		End Try

		Try
			If CitajTmpVaga() Then
				TekstPoraki.Text = "Prefrleni se podatocite" & Chr(13) + Chr(10)
				' DosSraboti always returns True, so only its side effect matters here.
				Dim XX As Boolean = DosSraboti()
			Else
				TekstPoraki.Text = "GRESKA - NE SE PREFRLENI PODATOCITE" & Chr(13) + Chr(10)
			End If
		Catch ex As Exception
			MessageBox.Show(ex.Message)
			TekstPoraki.Text = "POSTAPKATA NE ZAVRSI"
		End Try
	End Sub

	Private Function DosSraboti() As Boolean
		Dim lsFile As String = "c:\vaga\konvert.bat"
		' Passing True for Wait blocks the form until the batch file exits.
		Shell(lsFile, AppWinStyle.MaximizedFocus, True)
		Return True
	End Function

	Private Function CitajTmpVaga() As Boolean
		Dim cmd As New SqlClient.SqlCommand, rs As SqlClient.SqlDataReader
		Dim Stavki() As String, lFalse As Boolean
		' Starting at -1 puts the first row at index 0, and after the loop lII holds the last
		' filled index.
		Dim lII As Integer = -1
		Dim lMaxII As Integer = 10000
		ReDim Stavki(lMaxII)

		Try
			With cmd
				.Connection = cn
				.CommandType = 4		 'adCmdText = 1  adCmdStoredProc = 4
				.CommandText = "sp_ExpKonVaga_Read"
				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", txtSifOE.Text))
				.Parameters.Add(New SqlClient.SqlParameter("@Lokacija", txtLokacija.Text))

				rs = cmd.ExecuteReader()
                While rs.Read()
                    lII = lII + 1
                    ' The array starts with 10001 slots (0 to 10000) and grows in steps of 1000.
                    ' For example, the 10002nd row gives lII = 10001, which raises the upper bound
                    ' to 11000.
                    If lII > lMaxII Then
                        lMaxII = lMaxII + 1000
                        ReDim Preserve Stavki(lMaxII)
                    End If
					Stavki(lII) = Convert.ToString(rs("Zapis"))
				End While

				rs.Close()
			End With

		Catch e As Exception
			Try
				rs.Close()
			Catch ex As Exception
			End Try
			MsgBox(e.Message)
			Return False
		End Try

		' Trimming to lII drops unused slots. With no rows, lII is -1, so the array becomes empty
		' and an empty file is written.
		ReDim Preserve Stavki(lII)
		Return ZapisiVoFile(Stavki)
	End Function

	Private Function ZapisiVoFile(ByVal acStavki() As String) As Boolean
		Dim lsFile As String
		Dim lMaxII As Integer

		Try
			lsFile = "C:\vaga\ExpVaga.txt"
			' FileMode.Create overwrites any earlier export file.
			Dim Stream As New System.IO.FileStream(lsFile, IO.FileMode.Create)
			Dim sw As New System.IO.StreamWriter(Stream)

			With sw
				' UBound is -1 for an empty array, so the loop writes nothing.
				lMaxII = UBound(acStavki, 1)
				For liI As Integer = 0 To lMaxII
					.WriteLine(acStavki(liI))
				Next
				.Flush()
				.Close()
			End With

		Catch e As Exception
			MsgBox(e.Message)
			Return False
		End Try


		Return True
	End Function

#End Region


End Class
