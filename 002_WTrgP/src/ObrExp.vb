' Exports groups, subgroups, barcodes, articles and LANVENEX rows (VLEZ-IZLEZ and CENA) from SQL
' Server to text files with the bcp utility, then runs a batch file. The constructor picks the
' SIFRA_OE value iSifOE and whether the export is forced. IzvrsiObrabotka calls Eksportiraj, which
' chains PokreniBcp calls and SQL commands on the shared cmdVoDB and then calls PrenesiVoTrgApt.
' Steps run strictly in sequence, and any exception jumps to cleanup of the temporary tables and
' skips the batch file.
Imports System.Data.SqlClient


Public Class ObrExp

    Private GreskaProv As ErrorProvider = New ErrorProvider
	Private cmdVoDB As SqlCommand = New SqlCommand
	Private iGreska As Integer
    Private iSifOE As Integer = 1
    Private bOrgSoCeniKasaXML As Integer = 0

	Public Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost)

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

        Dim iSif As Integer = Zemi.OrgEdSoCeniKasaXML
        ' A positive Zemi.OrgEdSoCeniKasaXML wins and also forces the bcp export. Otherwise a
        ' positive org_ed_so_ceni_kasa parameter is used, and if neither is positive iSifOE stays
        ' 1. Example: values 0 and 4 give iSifOE 4 with bOrgSoCeniKasaXML 0.
        If iSif > 0 Then
            iSifOE = iSif
            bOrgSoCeniKasaXML = iSif
        Else
            iSif = TekParam.ZemiInt("org_ed_so_ceni_kasa")
            If iSif > 0 Then iSifOE = iSif
        End If
	End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    ''' <summary>
    ''' Moves the message box 80 down and widens it by 10. Unless Zemi.MeniProdDali is "D", it also
    ''' makes the box 80 taller.
    ''' </summary>
    Protected Overloads Overrides Sub DrugoLoad()
        With TekstPoraki
            .Top = .Top + 80
            If Zemi.MeniProdDali <> "D" Then .Height = .Height + 80
            .Width = .Width + 10
        End With
    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        Return False
    End Function
    Protected Overloads Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-rasknkasa", 380, TekProm.fontTekNum, 9, 880)
		SetirajParamForma(TekProm.TipoviMaski.Gusta)

    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function
	Protected Overloads Overrides Sub IzvrsiObrabotka()
        Eksportiraj()
        Me.ActiveControl = cmdKraj
	End Sub

    ''' <summary>
    ''' bx decides whether the bcp part runs at all; when it is False, only the batch file in
    ''' PrenesiVoTrgApt runs. bImaArt and bImaSoArt record which global temporary tables currently
    ''' exist, so the Catch drops only those.
    ''' </summary>
    Private Sub Eksportiraj()
        Dim bImaArt, bImaSoArt As Boolean
        Try
            Dim bx, br As Boolean
            bx = False
            If bOrgSoCeniKasaXML > 0 Then
                bx = True
            Else
                ' When the export is not forced, bcp is skipped if either Zemi.RasknPodgSamo or
                ' the exp_art_kompl parameter is "D".
                If Zemi.RasknPodgSamo = "D" OrElse TekParam.ZemiStr("exp_art_kompl") = "D" Then
                    bx = False
                Else
                    bx = True
                End If
            End If
            If bx Then
                ' The string keeps a leading "bcp " only for PokreniBcp to strip. The output file
                ' goes to PatekaRaskn in character mode (-c) with code page 850 (-C850).
                Dim cmd As String = "bcp " & ImeNaBazata & "..Grupi out """ & _
                    PatekaRaskn & "grupi1.txt"" -c -C850 -S" & _
                    ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                ' PokreniBcp waits, so each bcp finishes writing its file before the next step starts.
                PokreniBcp(cmd)
                TekstPoraki.Text = "Prefrleni se grupite" & vbCrLf

                cmd = "bcp " & ImeNaBazata & "..Podgrupi out """ & _
                PatekaRaskn & "podgrup1.txt"" -c -C850 -S" & _
                ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                PokreniBcp(cmd)
                TekstPoraki.Text = TekstPoraki.Text & "Prefrleni se podgrupite" & vbCrLf
                Application.DoEvents()

                cmd = "bcp " & ImeNaBazata & "..Abarkod out """ & _
                PatekaRaskn & "Abarkod1.txt"" -c -C850 -S" & _
                ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                PokreniBcp(cmd)
                TekstPoraki.Text = TekstPoraki.Text & "Prefrleni se bar-kodovite" & vbCrLf
                Application.DoEvents()
                With cmdVoDB
                    .Connection = cn
                    .CommandTimeout = 500
                    .CommandType = CommandType.Text
                    ' Global (##) tables are used because bcp opens its own connection, and a
                    ' local # table of cn would not be visible to it.
                    .CommandText = "CREATE TABLE ##TMPART (SIFRA_ART varchar(20), IMEART CHAR(30), NOM CHAR(25), EDMERA CHAR(5), SIFRA_PODG CHAR(6), SIFRA_TAR SMALLINT, MKProiz char(1))"
                    .ExecuteNonQuery()
                    bImaArt = True
                    ' IMEART is cut to its first 30 characters to fit the CHAR(30) column.
                    .CommandText = "INSERT INTO ##TMPART SELECT SIFRA_ART, Substring(IMEART,1,30), NOM, EDMERA, SIFRA_PODG, SIFRA_TAR, MkProiz FROM KATART"
                    .ExecuteNonQuery()
                    cmd = "bcp ##TMPART out """ & PatekaRaskn & "Katart1.txt"" -c -C850 -S" & _
                    ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                    PokreniBcp(cmd)
                    TekstPoraki.Text = TekstPoraki.Text & "Prefrleni se artiklite" & vbCrLf
                    Application.DoEvents()
                    .CommandText = "CREATE TABLE ##TMPSOART (SIFRA_OE SMALLINT, SIFRA_ART varchar(20), KOLICINA DECIMAL(18,6), CENA DECIMAL(18,6))"
                    .ExecuteNonQuery()
                    bImaSoArt = True
                    ' Parameters are cleared before and after this insert, so @SifOE does not
                    ' carry over into the later DROP commands on the shared cmdVoDB.
                    .Parameters.Clear()
                    .Parameters.AddWithValue("@SifOE", iSifOE)
                    ' KOLICINA is stored as VLEZ minus IZLEZ, and only for rows whose SIFRA_OE
                    ' equals iSifOE.
                    .CommandText = "INSERT INTO ##TMPSOART SELECT SIFRA_OE, SIFRA_ART, VLEZ-IZLEZ, CENA FROM LANVENEX WHERE SIFRA_OE = @SifOE"
                    .ExecuteNonQuery()
                    .Parameters.Clear()
                    cmd = "bcp ##TMPSOART out """ & PatekaRaskn & "Lanvenex1.txt"" -c -C850 -S" & _
                    ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                    PokreniBcp(cmd)
                    TekstPoraki.Text = TekstPoraki.Text & "Prefrleni se sostojbi/ceni" & vbCrLf
                    Application.DoEvents()
                    .CommandText = "DROP TABLE ##TMPART"
                    .ExecuteNonQuery()
                    bImaArt = False
                    .CommandText = "DROP TABLE ##TMPSOART"
                    .ExecuteNonQuery()
                    bImaSoArt = False
                End With
            End If
            ' Runs whether or not the bcp export ran, but not after an exception, because control
            ' has already gone to the Catch.
            br = PrenesiVoTrgApt()
            If br Then MsgBox("Postapkata e zavrsena")
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' Tables made by this run are removed so the next run can create them again.
            Try
                cmdVoDB.Parameters.Clear()
                If bImaArt Then
                    cmdVoDB.CommandText = "DROP TABLE ##TMPART"
                    cmdVoDB.ExecuteNonQuery()
                End If
                If bImaSoArt Then
                    cmdVoDB.CommandText = "DROP TABLE ##TMPSOART"
                    cmdVoDB.ExecuteNonQuery()
                End If
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Substring(4) removes the first four characters, the "bcp " prefix, and passes the rest as
    ''' arguments. For example, "bcp X..Grupi out ..." becomes "X..Grupi out ...".
    ''' </summary>
    Private Sub PokreniBcp(ByVal pKomanda As String)
        ' The exit code is checked, so a failed bcp stops the export before the transfer batch.
        Dim psi As New ProcessStartInfo("bcp", pKomanda.Substring(4))
        psi.UseShellExecute = False
        psi.CreateNoWindow = True
        Using p As Process = Process.Start(psi)
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception("bcp: " & p.ExitCode.ToString())
        End Using
    End Sub

    Private Function PrenesiVoTrgApt() As Boolean
        Dim cmd As String = PatekaIzv & "wvoapt.bat"
        ' Shell with Wait set to True blocks until the batch file ends. The function returns True
        ' in every case, so the completion message always follows.
        Shell(cmd, AppWinStyle.MaximizedFocus, True)
        Return True
    End Function

End Class
