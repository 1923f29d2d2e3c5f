' Renames an article's code. The user enters an old and a new code, and the rename then runs as a
' stored procedure inside a transaction on the shared connection cn, with progress written into a
' message text box. IzvrsiObrabotka validates the input and passes it to the shared PromeniArt.
' PromeniArt writes an "old -> new" line, runs SP_promeni_sifra_artikal, and appends a result word
' to that same line. Identical codes, a bad code length and any exception during the rename are
' recorded through LogGreska, which calls LogirajPromena with the flag "N". The message helpers
' pump DoEvents so the box repaints during long calls.
Option Strict Off
Option Explicit On 
Imports System.Data.SqlClient
Partial Public Class ObrPromSifArt
    Inherits ObrOpst

    Dim PorakaCekajPec As JaviPor

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Sub NacrtajEkran()

        Dim myfontlbl As New Font(TekProm.fontTekNum, 10)
        Dim myfont As New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me

        ' The form height comes from TocnaVisina, which returns 500.
        OpstiPodatociForma("prazen", TocnaVisina(), TekProm.fontTekNum, 9, 1280)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)


        NovContainer(pnlLev)
        NovGroup(grboxOsn)
        DodPoleOpis("p-art", 7, lblSifArt, txtSifArt, lblImeArt, 20)
        DodPole("nova-sifra", 7, lblSifArtNova, txtSifArtNova)
        ' Gives the new-code box the same font as the old-code box so the two codes display alike.
        txtSifArtNova.Font = txtSifArt.Font
        ZavrsiGroup(624)

        NovBezGroup()
        ZavrsiNovBezGroup()
        'Eden ednostaven kontejner u odnos na prozorec
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.Width = grboxOsn.Width + 170

        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        ' Checking this box raises CheckedChanged, which leaves chkObediniSifra unchecked from the
        ' start.
        chkNemaNovaSifra.Checked = True

        PorakaCekajPec = New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Nisto)

        DefKontrola()

    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 500     'Vistynska visina na formata
    End Function

    Protected Overrides Sub IzvrsiObrabotka()

        Dim Par1, Par2 As String
        Par1 = txtSifArt.Text.Trim
        Par2 = txtSifArtNova.Text.Trim

        ' The checks run in order and the method exits at the first failure. Only identical codes
        ' and a bad length are logged. Example: old "123456" and new "12345" passes the existence
        ' checks but fails the length check (5 < 6), so it is reported and logged.
        If Par1 = "" Then
            JaviGreska("Artikl", False)
            Exit Sub
        ElseIf Par2 = "" Then
            JaviGreska("Nova sifra", False)
            Exit Sub
        ElseIf Par1 = Par2 Then
            JaviGreska("Nova sifra = stara sifra", False)
            LogGreska(Par1, Par2)
            Exit Sub
        ElseIf Not BazaArtikl.PostoiLi(Par1) Then
            JaviGreska("Starata sifra ne postoi", False)
            Exit Sub
        ElseIf BazaArtikl.PostoiLi(Par2) Then
            JaviGreska("Novata sifra veke postoi", False)
            Exit Sub
        ElseIf Par2.Length < 6 OrElse Par2.Length > TekParam.ArtSir Then
            JaviGreska("Dolzinata na novata sifra " & Par2 & " e " & Par2.Length.ToString, False)

            LogGreska(Par1, Par2)
            Exit Sub
        End If

      
        ' The button stays disabled while the rename runs, because DoEvents inside the message
        ' helpers could otherwise process a second click.
        cmdObrabotka.Enabled = False

        JaviPoraka("", False, TekstPoraki)
        PromeniArt(txtSifArt.Text.Trim, txtSifArtNova.Text.Trim, TekstPoraki)

        ' The inputs are cleared whether or not PromeniArt succeeded.
        txtSifArt.Text = ""
        lblImeArt.Text = ""
        txtSifArtNova.Text = ""
        cmdObrabotka.Enabled = True

    End Sub
    Private Sub JaviGreska(ByVal wPor As String, ByVal Dodaj As Boolean)
        ' Validation errors are shown through Msg.Kazi, prefixed with EkranOpst.PrefixNeKod,
        ' rather than in the message box.
        Msg.Kazi(EkranOpst.PrefixNeKod & wPor)
    End Sub


    Public Shared Sub JaviPoraka(ByVal wPor As String, ByVal Dodaj As Boolean, ByVal wTxtPor As OpstTextBox)
        CistoJavi(wPor, Dodaj, wTxtPor)
        wTxtPor.BackColor = SystemColors.ControlLightLight
        ' Any exception from scrolling is discarded so that a display problem never interrupts the
        ' caller.
        Try
            wTxtPor.ScrollToCaret()
        Catch ex As Exception
        End Try
    End Sub
    Public Shared Sub JaviPorakaIstRed(ByVal wPor As String, ByVal wTxtPor As OpstTextBox)
        ' Appends to the current last line with a space, so a rename shows as "A1 -> B1 Gotovo".
        wTxtPor.Text &= " " & wPor
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Public Shared Sub CistoJavi(ByVal wPor As String, ByVal Dodaj As Boolean, ByVal wTxtPor As OpstTextBox)
        ' When Dodaj is False the box is replaced. When it is True the text goes on a new line,
        ' with CR LF added only if the box already has text, so no blank first line appears.
        If Not Dodaj Then
            wTxtPor.Text = ""
        Else
            If wTxtPor.Text <> "" Then
                wTxtPor.Text &= Chr(13) & Chr(10)
            End If
        End If
        wTxtPor.Text &= wPor

        System.Windows.Forms.Application.DoEvents()
    End Sub


    Private Sub txt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArtNova.Validated, txtSifArt.Validated
        ' Leaving either code box clears the old messages.
        JaviPoraka("", False, TekstPoraki)
    End Sub
    Private Sub DefKontrola()

        Me.ActiveControl = txtSifArt
    End Sub
    Public Shared Function PromeniArt(ByVal wSifArt As String, ByVal wSifArtNov As String, ByVal wTxtPor As OpstTextBox) As Boolean

        Dim bolGreska As Boolean = False

        JaviPoraka(wSifArt & " -> " & wSifArtNov, True, wTxtPor)

        Dim cmdPromeniSifraArtikal As New SqlCommand
        Dim strSQLKom As String = "SP_promeni_sifra_artikal"

        Dim TrPr As SqlTransaction
        Try
            ' BeginTransaction needs cn to be open already. The command must also be enlisted in
            ' this transaction through .Transaction, or it will fail.
            TrPr = cn.BeginTransaction

            With cmdPromeniSifraArtikal
                .CommandType = CommandType.StoredProcedure
                .CommandText = strSQLKom
                .Connection = cn

                .Transaction = TrPr

                .CommandTimeout = TekOpc.TimeOutGolem()
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@sifra_art_Star", wSifArt))
                .Parameters.Add(New SqlParameter("@sifra_art_Nov", wSifArtNov))

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.Output

                .ExecuteNonQuery()

                ' CInt of the output value throws if the procedure leaves @Greska null, and that
                ' takes the rollback path.
                If CInt(.Parameters("@Greska").Value) = 0 Then
                    bolGreska = True
                Else
                    bolGreska = False
                End If

                ' The commit happens for any @Greska value. Only an exception rolls the
                ' transaction back.
                TrPr.Commit()

            End With

        Catch ex As Exception
            ' The rollback has its own Try because TrPr is Nothing when BeginTransaction itself
            ' failed.
            Try
                TrPr.Rollback()
            Catch ex2 As Exception

            End Try

            LogGreska(wSifArt, wSifArtNov)
            MsgBox(ex.Message)
        End Try

        If bolGreska = True Then JaviPorakaIstRed("Gotovo", wTxtPor) Else JaviPorakaIstRed("Ne e izmeneto", wTxtPor)
        Return bolGreska

    End Function

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-prom-artsif", "a-prom-artsif-excel", "-", "a-pregl-prom-artsif", "a-pecetik_prom_sifrart"}
    End Function

    Private Sub chkNemaNovaSifra_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkNemaNovaSifra.CheckedChanged
        ' The two boxes mirror each other. The recursion between the handlers stops because
        ' setting a CheckBox to its current value raises no event.
        chkObediniSifra.Checked = Not chkNemaNovaSifra.Checked
    End Sub

    Private Sub chkObediniSifra_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkObediniSifra.CheckedChanged
        chkNemaNovaSifra.Checked = Not chkObediniSifra.Checked
    End Sub

    Public Shared Sub LogGreska(ByVal wSifArtStar As String, ByVal wSifArtNov As String)
        LogirajPromena(wSifArtStar, wSifArtNov, "N")
    End Sub

    Public Shared Function LogirajPromena(ByVal wSifArt As String, ByVal wSifArtNov As String, ByVal wUspesno As String) As Boolean
        LogirajPromena = False
        Dim _cmd As New SqlCommand

        Try
            With _cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZacuvajPromKatSifra"
                .Connection = cn

                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@sifra_art_Star", wSifArt))
                .Parameters.Add(New SqlParameter("@sifra_art_Nov", wSifArtNov))

                ' @Uspesno is sent only for "N". For any other flag the parameter is left out of
                ' the call entirely.
                If wUspesno = "N" Then
                    .Parameters.Add(New SqlParameter("@Uspesno", wUspesno))
                End If
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.Output

                .ExecuteNonQuery()

                If CInt(.Parameters("@Greska").Value) = 0 Then
                    LogirajPromena = True
                Else
                    LogirajPromena = False
                End If

            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    
End Class
