' A parameter form whose layout, defaults, checks and stored procedure all depend on the sub-type
' string passed to the constructor ("G", "F" or anything else). The constructor reads the
' bUprosR_* parameters and creates the controls, NacrtajEkran lays them out and DrugoLoad fills
' the defaults. IzvrsiObrabotka checks the input and calls CistoObrabotka, which runs
' SP_NajdiFinRazl_Grupa, SP_UprosRedosled or SP_NajdiFinRazl on the shared connection cn. For
' sub-types other than "F", the returned article rows are collected in bFinRazl, given article and
' tariff data, and assigned to the MaskFinRazl returned for "a-vnes_finrazl". The shared
' SrediTekProsCena runs SP_NajdiFinRazl for a single article without needing the form.
Imports System.Data.SqlClient

Public Class ObrFinRazl

    ''' <summary>
    ''' Declared WithEvents so bTimer_Tick handles it; it is created in DrugoLoad and ticks only
    ''' once, because the handler disables it.
    ''' </summary>
    Private WithEvents bTimer As Timer

    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Result rows of the last CistoObrabotka run for sub-types other than "F", grown by one
    ''' element per reader row; Nothing means no rows or a failed run.
    ''' </summary>
    Private bFinRazl() As BazaFinRazl.FinRazlStavki
    ''' <summary>
    ''' Maximum period length for "F"; zero or negative falls back to 31 in IzvrsiObrabotka.
    ''' </summary>
    Private bUprosR_Denovi As Integer
    Private bUprosR_Vrtenja As Integer
    ''' <summary>
    ''' When non-empty, it replaces the "N" default of txtAzProsCena for "F"; the same holds for
    ''' bUprosR_KoregNabC and txtAzNabCIzlez.
    ''' </summary>
    Private bUprosR_AzTekC As String
    Private bUprosR_KoregNabC As String
    ''' <summary>
    ''' "D" skips the confirmation that IzvrsiObrabotka otherwise asks for when "F" runs with an
    ''' empty org. unit.
    ''' </summary>
    Private bUprosR_SiteDef As String
    ''' <summary>
    ''' Compared against "G" and "F" in layout, defaults, validation and procedure choice; any other
    ''' value follows the default branches.
    ''' </summary>
    Private bPodTip As String

    Public Sub New(ByVal AktMoznost As String, ByVal wPodTip As String)

        MyBase.New("", AktMoznost)

        ' Read once at construction and trimmed, so the later comparisons with "" are not affected
        ' by surrounding spaces.
        Me.bUprosR_Denovi = TekParam.ZemiInt("UprosR_Denovi")
        Me.bUprosR_Vrtenja = TekParam.ZemiInt("UprosR_Vrtenja")
        Me.bUprosR_AzTekC = TekParam.ZemiStr("UprosR_AzTekC").Trim
        Me.bUprosR_KoregNabC = TekParam.ZemiStr("UprosR_KoregNabC").Trim
        Me.bUprosR_SiteDef = TekParam.ZemiStr("UprosR_SiteDef").Trim

        'инициализирај ги контролите за внес
        Me.lblOrgEd = New System.Windows.Forms.Label
        Me.lblImeOrgEd = New System.Windows.Forms.Label
        Me.txtOrgEd = New TugaSifra("OrgEd", 6, Me.lblImeOrgEd, Me.GreskaProv)
        Me.lblGrOrgEd = New System.Windows.Forms.Label
        Me.lblImeGrOrgEd = New System.Windows.Forms.Label
        Me.txtGrOrgEd = New TugaSifra("GrOrg", 6, Me.lblImeGrOrgEd, True, Nothing, False)
        Me.chSite = New OpstCheckBox
        Me.lblch = New System.Windows.Forms.Label
        Me.lblOd = New System.Windows.Forms.Label
        Me.txtOd = New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        Me.lblPocDat = New System.Windows.Forms.Label
        Me.txtPocDat = New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        Me.lblKrDat = New System.Windows.Forms.Label
        Me.txtKrDat = New WTrgP.DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        Me.lblArt = New System.Windows.Forms.Label
        Me.lblImeArt = New System.Windows.Forms.Label
        Me.txtArtOd = New WTrgP.TugaSifra("KatArt", 6, Me.lblImeArt, Nothing)
        Me.txtArtDo = New OpstTextBox
        Me.lblAzProsCena = New System.Windows.Forms.Label
        Me.txtAzProsCena = New WTrgP.StrTextBox(1, "DN", False, GreskaProv)
        Me.lblOpis = New System.Windows.Forms.Label
        Me.lblAzNabCIzlez = New System.Windows.Forms.Label
        Me.lblAzNabCIzlezOpis = New System.Windows.Forms.Label
        Me.lblPodrVrednost = New System.Windows.Forms.Label
        Me.chPodrVrednost = New WTrgP.OpstCheckBox

        InitializeComponent()

        ' NacrtajEkran, DrugoLoad, IzvrsiObrabotka, CistoObrabotka and bTimer_Tick all branch on
        ' this value.
        bPodTip = wPodTip
    End Sub


    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The group field is added only for "G", and the chPodrVrednost checkbox only for sub-types
    ''' other than "G" and "F". txtAzNabCIzlez is created here rather than in the constructor, so
    ''' DrugoLoad can only write to it after this layout has run.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        ' Ties the error icons of GreskaProv, which was given to several of the text boxes, to
        ' this form.
        Me.GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)
        NadoluTekMe(-0.5)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        If bPodTip = "G" Then
            DodPoleOpisMe("p-gr_orged", 6, lblGrOrgEd, txtGrOrgEd, lblImeGrOrgEd, 10)
        End If
        DodPoleMe("p-poc_datum", 8, lblPocDat, txtPocDat)
        DodPoleMe("p-dat_kraj", 8, lblKrDat, txtKrDat)
        DodPoleMe("p-sif_art", 6, lblArt, txtArtOd)
        DodPoleMeDesnoTxt(1, 6, lblArt, txtArtDo)
        DodPoleMe("prazen", 30, lblImeArt, lblImeArt)
        If (bPodTip <> "G") AndAlso (bPodTip <> "F") Then
            DodPoleMe("podr-po-vredn", 20, lblPodrVrednost, chPodrVrednost)
        End If
        DodPoleOpisMe("p-azur_proscena", 2, lblAzProsCena, txtAzProsCena, lblOpis, 10)
        ' Only here does the box accept "S"; IzvrsiObrabotka translates "S" into "F" for
        ' @AzurNabCStavr.
        If bPodTip = "F" Then
            'site-da, site za net_cena-ne_anal
            txtAzNabCIzlez = New WTrgP.StrTextBox(1, "DNS", False, GreskaProv)
            DodPoleOpisMe("p-azur_nabcizl_site", 2, lblAzNabCIzlez, txtAzNabCIzlez, lblAzNabCIzlezOpis, 14)
            lblAzNabCIzlezOpis.Text = resTek.GetStrRob("da-neaz-site")
        Else
            txtAzNabCIzlez = New WTrgP.StrTextBox(1, "DN", False, GreskaProv)
            DodPoleMe("p-azur_nabcizl", 2, lblAzNabCIzlez, txtAzNabCIzlez)
        End If

        ' The right panel holds the start-of-year date txtOd and the chSite checkbox that decides
        ' whether that date is sent.
        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.1)
        ZavrsiNovBezGroup()
        DodPoleMe("poc-datum-delov-god", 8, lblOd, txtOd)
        NadoluTekMe(-0.3)
        DodPoleMe("prazen", 20, lblch, chSite)
        DefContainer()
    End Sub


    Protected Overrides Sub DrugoLoad()
        Me.TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        Me.ActiveControl = Me.txtOrgEd
        Me.txtAzProsCena.Text = "N"
        Me.txtAzNabCIzlez.Text = "N"

        ' Defaults to the first date of the current year; for "F" the period start is today
        ' instead.
        Me.txtOd.Value = DatVre.PrvDatumGod(Now)
        If bPodTip = "F" Then
            ' Ako e finansiska razlika ne e sekoj datum od godinata
            Me.txtPocDat.Value = Date.Today
        Else
            Me.txtPocDat.Value = DatVre.PrvDatumGod(Now)
        End If
        ' "G" preloads org. unit "1" and group "PROS" and sets both update flags to "D".
        If bPodTip = "G" Then
            'Ako ovo e po grupa ja barame uspesnosta kako j-du OE i Gr.OE za prosek (grupna)
            Me.txtOrgEd.Text = "1"
            Me.txtGrOrgEd.Text = "PROS"
            Me.txtAzNabCIzlez.Text = "D"
            Me.txtAzProsCena.Text = "D"
        ElseIf bPodTip = "F" Then
            'Ako ovo e fin. razl. zemi od parametarot dokolku postoi
            If Me.bUprosR_AzTekC <> "" Then
                Me.txtAzProsCena.Text = Me.bUprosR_AzTekC
            End If
            If Me.bUprosR_KoregNabC <> "" Then
                Me.txtAzNabCIzlez.Text = Me.bUprosR_KoregNabC
            End If

        End If
        ' Set after txtOd.Value, so if that assignment raised ValueChanged (whose handler clears
        ' chSite), the box still ends up checked.
        Me.chSite.Checked = True
        Me.chSite.Text = resTek.GetStrRob("ignor-dat-od")

        ' Moves the "moze_grp_pros" check out of the load hook into bTimer_Tick, which runs about
        ' 200 ms later.
        Me.bTimer = New Timer
        Me.bTimer.Interval = 200
        Me.bTimer.Enabled = True
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = ZgolemenaVisina(1)
    End Function

    ''' <summary>
    ''' Checks the input for the sub-type, turns txtAzNabCIzlez into the KakoAzNabcIzl code ("N"
    ''' unless mapped below), runs CistoObrabotka and, for sub-types other than "F", passes the
    ''' collected rows on.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim KakoAzNabcIzl As String = "N"
        If Me.bPodTip = "F" Then
            Dim BrojMax As Integer = 31
            If Me.bUprosR_Denovi > 0 Then
                BrojMax = Me.bUprosR_Denovi
            End If
            ' Example with BrojMax 31 and a start of 1 March: an end of 1 April gives 1 Mar + 31 =
            ' 1 Apr <= 1 Apr, so it is rejected, while 31 March is accepted. An end date before
            ' the start always passes.
            If Me.txtPocDat.Value.AddDays(BrojMax) <= txtKrDat.Value Then
                MsgBox("Periodot e podolg od " & BrojMax.ToString & " dena")
                Return
            End If
            ' With an empty org. unit, CistoObrabotka runs SP_UprosRedosled instead of
            ' SP_NajdiFinRazl, so the user must confirm unless bUprosR_SiteDef is "D".
            If (Me.txtOrgEd.Text.Trim = "") AndAlso (Me.bUprosR_SiteDef <> "D") Then
                If Not Msg.Norrelor("koreg-site-org", DaNe.Ne) Then
                    Return
                End If
            End If

            ' "D" stays "D" and "S" becomes "F"; any other text leaves "N".
            If Me.txtAzNabCIzlez.Text = "D" Then
                KakoAzNabcIzl = "D"
            ElseIf Me.txtAzNabCIzlez.Text = "S" Then
                KakoAzNabcIzl = "F"
            End If
        Else
            ' Other sub-types need an org. unit, and "G" also needs a group; the message goes to
            ' TekstPoraki, which txtOrgEd_Validated clears again.
            If txtOrgEd.Text.Trim = "" Then
                TekstPoraki.Text = "Vnesi Org.edinica"
                Return
            ElseIf (Me.bPodTip = "G") AndAlso (txtGrOrgEd.Text.Trim = "") Then
                TekstPoraki.Text = "Vnesi Grupa.Org.edinici"
                Return
            End If
            If Me.txtAzNabCIzlez.Text = "D" Then
                KakoAzNabcIzl = "D"
            ElseIf Me.txtAzNabCIzlez.Text = "F" Then
                'samo za non-fin kade razorot nabcizl e site
                KakoAzNabcIzl = "F"
            End If
        End If
        CistoObrabotka(KakoAzNabcIzl)

        ' "F" reads no result rows; for the others, an empty result shows a message, and otherwise
        ' the array, org. unit and end date are assigned to the MaskFinRazl instance.
        If bPodTip <> "F" Then
            If bFinRazl Is Nothing Then
                MsgBox("Nema finansiski razliki")
            Else
                Dim Priemna As MaskFinRazl = MeniAktSite.MeniAkt("a-vnes_finrazl")
                Priemna.PriemniStavki = bFinRazl
                Priemna.OrgEdZadaj = txtOrgEd.Text
                Priemna.DatumZadaj = Me.txtKrDat.Value
            End If
        End If
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = cmdKraj
    End Sub

    ''' <summary>
    ''' Trims the code and removes any earlier "Vnesi ..." message from IzvrsiObrabotka.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        txtOrgEd.Text = Trim(txtOrgEd.Text)
        TekstPoraki.Text = ""
    End Sub

    ''' <summary>
    ''' txtArtDo is a plain OpstTextBox, unlike the TugaSifra txtArtOd, so its code is normalised
    ''' here: upper-cased when AlfaKatart is "D", otherwise passed through SrediSifra with ArtSir.
    ''' </summary>
    Private Sub txtArtDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArtDo.Validated
        If Me.txtArtDo.Text.Trim <> "" Then
            If TekParam.AlfaKatart = "D" Then
                Me.txtArtDo.Text = Me.txtArtDo.Text.Trim.ToUpper
            Else
                Me.txtArtDo.Text = TekProm.SrediSifra(Me.txtArtDo.Text.Trim, TekParam.ArtSir)
            End If
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-kartart", "a-tekzal", _
           "a-pregl_finrazl", "a-anal_finrazl", "a-vnes_finrazl"}
    End Function

    ''' <summary>
    ''' Picks the procedure: "G" uses SP_NajdiFinRazl_Grupa, "F" with an empty org. unit uses
    ''' SP_UprosRedosled, and all other cases use SP_NajdiFinRazl. The parameters are built to match
    ''' the chosen procedure.
    ''' </summary>
    Private Sub CistoObrabotka(ByVal KakoAzNabcIzl As String)
        Dim dr As System.Data.SqlClient.SqlDataReader
        Dim cmd As New System.Data.SqlClient.SqlCommand
        Dim IsUprosnyuvanje As Boolean = False

        If Me.bPodTip = "F" Then
            If Me.txtOrgEd.Text.Trim = "" Then
                IsUprosnyuvanje = True
            End If
        End If

        Try
            With cmd
                .Connection = cn
                ' 86400 seconds, so a run may take up to 24 hours before the command times out.
                .CommandTimeout = 86400
                .CommandType = CommandType.StoredProcedure

                If Me.bPodTip = "G" Then
                    .CommandText = "SP_NajdiFinRazl_Grupa"
                Else
                    If IsUprosnyuvanje Then
                        .CommandText = "SP_UprosRedosled"
                    Else
                        .CommandText = "SP_NajdiFinRazl"
                    End If

                End If

                .Parameters.Clear()
                If bPodTip = "G" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Oe_Baza", txtOrgEd.Text))
                    .Parameters.Add(New SqlParameter("@KoiOe", txtGrOrgEd.Text))
                ElseIf IsUprosnyuvanje Then
                    ' Example: bUprosR_Vrtenja 0 sends 1, and 3 sends 3.
                    Dim KolkuVrtenja As Integer = 1
                    If Me.bUprosR_Vrtenja > 0 Then
                        KolkuVrtenja = Me.bUprosR_Vrtenja
                    End If
                    .Parameters.Add(New SqlParameter("@KolkuVrtenja", KolkuVrtenja))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Oe", txtOrgEd.Text))
                    ' @Podr is added only when the box is checked; otherwise it is left out of the
                    ' call.
                    If Me.chPodrVrednost.Checked Then
                        .Parameters.Add(New SqlParameter("@Podr", "V"))
                    End If
                End If
                ' An empty article bound is sent as DBNull rather than as an empty string; the
                ' same applies to @Sifra_Art_Do.
                If txtArtOd.Text.Trim = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Od", txtArtOd.Text))
                End If
                If txtArtDo.Text.Trim = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Do", txtArtDo.Text))
                End If
                ' When chSite is checked, @Datum_Poc is NULL and the txtOd date is ignored.
                If Me.chSite.Checked Then
                    .Parameters.Add(New SqlParameter("@Datum_Poc", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Poc", txtOd.Value))
                End If
                .Parameters.Add(New SqlParameter("@Datum_Od", txtPocDat.Value))
                ' SP_UprosRedosled takes the end date under the name @Datum_Do1, and the other two
                ' procedures under @Datum_Do.
                If IsUprosnyuvanje Then
                    .Parameters.Add(New SqlParameter("@Datum_Do1", txtKrDat.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Do", txtKrDat.Value))
                End If
                .Parameters.Add(New SqlParameter("@AzurProsCena", txtAzProsCena.Text))
                .Parameters.Add(New SqlParameter("@AzurNabCStavr", KakoAzNabcIzl))
                ' Only the SP_UprosRedosled call can send a non-null @Azur_DokMagCena, and only
                ' when parameter azur_dokmagcena is "D"; an empty azur_dokmag_tipdok is then sent
                ' as NULL.
                If IsUprosnyuvanje Then
                    Dim azurdokmagcena As String = TekParam.ZemiStr("azur_dokmagcena")
                    Dim dokmag_tipdok As String = TekParam.ZemiStr("azur_dokmag_tipdok")
                    If azurdokmagcena = "D" Then
                        .Parameters.Add(New SqlParameter("@Azur_DokMagCena", azurdokmagcena))
                        If dokmag_tipdok = "" Then
                            .Parameters.Add(New SqlParameter("@Azur_DokMag_TipDok", DBNull.Value))
                        Else
                            .Parameters.Add(New SqlParameter("@Azur_DokMag_TipDok", dokmag_tipdok))
                        End If
                    Else
                        .Parameters.Add(New SqlParameter("@Azur_DokMagCena", DBNull.Value))
                        .Parameters.Add(New SqlParameter("@Azur_DokMag_TipDok", DBNull.Value))
                    End If
                Else
                    .Parameters.Add(New SqlParameter("@Azur_DokMagCena", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@Azur_DokMag_TipDok", DBNull.Value))
                End If

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                ' The open reader occupies cn until it is closed, so every path below closes it,
                ' including the error handler.
                dr = .ExecuteReader
            End With
            TekstPoraki.Text = "Postapkata e zavrsena"

            ' For "F" the result set is discarded right after execution.
            If Me.bPodTip = "F" Then
                dr.Close()
                Exit Sub
            End If
            ' Starting at -1 makes the first row index 0. With three rows the array grows to sizes
            ' 1, 2 and 3, so UBound ends at 2.
            Dim bRedUpd As Integer = -1
            Dim i As Integer

            Dim grGreski As Greski
            ' Cleared so that rows from a previous run do not remain when this run returns none.
            bFinRazl = Nothing
            With dr
                Do While .Read
                    bRedUpd = bRedUpd + 1
                    If bFinRazl Is Nothing Then
                        ReDim bFinRazl(0)
                    Else
                        ReDim Preserve bFinRazl(bRedUpd)
                    End If
                    i = bRedUpd
                    ' Only the article code and the "Razlika" column are read; StVlez is fixed at
                    ' 0 and the difference goes into StIzlez.
                    bFinRazl(i).StSifra_Art = dr.Item("sifrA_art").ToString.Trim
                    bFinRazl(i).StVlez = 0
                    bFinRazl(i).StIzlez = Konv.ObjVoDec(dr.Item("Razlika"))
                Loop
                .Close()
            End With
            ' Leaving bFinRazl as Nothing makes IzvrsiObrabotka show its "no differences" message.
            If bFinRazl Is Nothing Then
                Exit Sub
            End If

            Dim ArtiklX As BazaArtikl
            Dim TarifiX As BazaTarifi
            ' Each row is enriched from an existing article: name, unit and tariff code, then the
            ' tariff's ProcOsn. If a lookup fails, those fields keep their default values.
            For i = 0 To UBound(bFinRazl)
                ArtiklX = New BazaArtikl
                With ArtiklX
                    If .Podigni(bFinRazl(i).StSifra_Art, _
                                PodigniOpcii.Postoecki, grGreski) Then
                        bFinRazl(i).StImeArt = .ImeArt
                        bFinRazl(i).StEdMera = .EdM
                        bFinRazl(i).StPTar = .Sifra_Tar
                        TarifiX = New BazaTarifi
                        If TarifiX.Podigni(bFinRazl(i).StPTar, _
                                           PodigniOpcii.Postoecki, grGreski) Then
                            bFinRazl(i).StPOsn = TarifiX.ProcOsn
                        End If
                    End If
                End With
            Next
        Catch exc As Exception
            MsgBox("GRESKA:" & exc.Message)
            ' Clearing the array makes the caller treat a failed run like an empty one.
            bFinRazl = Nothing
            ' The nested Try covers the case where the failure happened before ExecuteReader and
            ' dr is still Nothing.
            Try
                dr.Close()
            Catch
            End Try
        End Try
    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        Me.chSite.Checked = False
    End Sub

    Private Sub bTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        ' Disabled first, so the check below runs exactly once per load.
        Me.bTimer.Enabled = False
        ' Sub-type "G" is usable only when parameter moze_grp_pros is "D"; otherwise the form
        ' closes itself.
        If Me.bPodTip = "G" AndAlso TekParam.ZemiStr("moze_grp_pros") <> "D" Then
            MsgBox("Opcijata ne e aktivirana")
            Me.Close()
        End If
    End Sub

    Public Shared Sub SrediTekProsCena(ByVal wSifOe As String, ByVal wSifArt As String)
        Dim Comm As New System.Data.SqlClient.SqlCommand
        Try
            With Comm
                .Connection = cn
                .CommandTimeout = 86400
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_NajdiFinRazl"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", wSifArt))
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", wSifArt))
                .Parameters.Add(New SqlParameter("@Datum_Do", Date.Today))
                .Parameters.Add(New SqlParameter("@AzurProsCena", "D"))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
            End With
        Catch exc As Exception
            MsgBox(exc.Message)
        End Try
    End Sub
End Class
