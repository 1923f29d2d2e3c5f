' Sets one fixed new price for a filtered set of articles in a single org unit or in every unit of
' an org-unit group. IzvrsiObrabotka validates the form, may collect article codes from a chosen
' document, and fills OrgEd with the units to process. It then calls ObrabZaEdnaOE once per unit.
' That method reads stock rows through sp_lanvenex_zaliha_oe, keeps the articles that pass the
' price-range and document filters, and writes each one through sp_902 in its own transaction on
' the shared connection cn. The filter controls are read again for every unit, so every unit in
' one run gets the same filters.
Option Explicit On 
Option Strict On

Imports System.Data.SqlClient

Public Class ObrPromCenaNaFiksna
    Inherits ObrOpst

    Dim GreskaProv As New ErrorProvider()

    ''' <summary>
    ''' Org unit codes for the current run. IzvrsiObrabotka rebuilds this array on every run, and
    ''' txtOrgEd_Enter erases it.
    ''' </summary>
    Dim OrgEd() As String
    Dim bTekPgr As String = ""

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call


    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Builds the layout from resource keys. The document-filter row (unit, document type, number)
    ''' is repositioned after it is added so that the three fields sit on one line.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-promcena", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()
        DodPoleOpisMe("promena-oe", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        DodPoleDesnoOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        DodPoleOpisMe("p-art_od", 6, lblSifArtOd, txtSifArtOd, lblImeArtOd, 15)
        DodPoleOpisMe("p-art_do", 6, lblSifArtDo, txtSifArtDo, lblImeArtDo, 15)

        DodPoleOpisMe("m-oe", 3, lblSifOeDok, txtSifOEDok, lblImeOeDok, 10)
        DodPoleDesnoOpisMe("m-tipdokskr", 3, lblSifDok, txtSifDok, lblImeDok, 5)
        DodPoleMeDesno("m-brdok-glk", 6, lblBrDok, txtBrDok)

        lblSifOeDok.Text = resTek.GetStrRob("m-artoddok") + ": " + lblSifOeDok.Text
        lblImeOeDok.Width = 50
        ' Each element's Left is the previous element's Left plus its Width plus a 5-pixel gap, so
        ' changing any width shifts everything to its right.
        lblSifDok.Left = lblImeOeDok.Left + lblImeOeDok.Width + 5
        lblSifDok.Width = 80
        lblSifDok.BringToFront()
        txtSifDok.Left = lblSifDok.Left + lblSifDok.Width + 5
        txtSifDok.BringToFront()
        lblImeDok.Left = txtSifDok.Left + txtSifDok.Width + 5
        lblImeDok.Width = 80
        lblBrDok.Left = lblImeDok.Left + 30
        lblBrDok.Width = 80
        lblBrDok.BringToFront()
        txtBrDok.Left = lblBrDok.Left + lblBrDok.Width + 5
        txtBrDok.BringToFront()


        DodPoleOpisMe("Podgrupa", 6, lblSifPodgr, txtSifPodgr, lblImePodgr, 20)
        DodPoleOpisMe("Grupa", 3, lblSifGr, txtSifGr, lblImeGr, 20)
        DodPoleOpisMe("m-dobavuvac", 6, lblKto, txtKto, lblImeKto, 20)

        DodPoleMe("tekcena", 8, lblCenaOd, txtCenaOd)
        DodPoleMeDesno("m-cenado", 8, lblCenaDo, txtCenaDo)

        NadoluTekMe(0.3)

        DodPoleMe("novacena", 6, lblNovaCena, txtNovaCena)
        DodPoleMeDesno("datum-zap", 8, lblDatum, txtDatum)

        NovGroupRadio(grboxKojaCena, pnlLev, "m-trgniodceni")
        DodPoleRadio("p-katal_cena", rbKatal)
        ' A price-column radio button is added only when its caption in TekParam is non-blank.
        ' DrugoLoad still sets the font and text of all four buttons.
        If TekParam.CenaNaslov1.ToString.Trim <> "" _
            Then DodPoleRadio("prazen", rbCenaNsl1)
        If TekParam.CenaNaslov2.ToString.Trim <> "" _
            Then DodPoleRadio("prazen", rbCenaNsl2)
        If TekParam.CenaNaslov3.ToString.Trim <> "" _
            Then DodPoleRadio("prazen", rbCenaNsl3)
        If TekParam.CenaNaslovSpe.ToString.Trim <> "" _
            Then DodPoleRadio("prazen", rbCenaSpe)

        DodPoleCheckBox("p-akcija", chAkcProd)

        ZavrsiGroupRadio(190)

        NovGroupRadio(grboxKoiArt, pnlLev, "p-zaliha")

        DodPoleRadio("m-za_site", optSite)
        DodPoleRadio("p-nenula", optNeNula)
        DodPoleRadio("p-basnula", optNula)
        DodPoleRadio("p-poz", optPoz)
        DodPoleRadio("p-neg", optNeg)

        ZavrsiGroupRadio(190)
        ZavrsiNovBezGroup()

    End Sub

    Protected Overrides Sub DrugoLoad()

        ' A user bound to one org unit gets that unit prefilled, both unit fields locked, and
        ' focus on the first article code.
        If Zemi.MojaOrgEd.Trim <> "" Then
            txtOrgEd.Text = Zemi.MojaOrgEd.Trim
            txtOrgEd.Enabled = False
            txtGOrgEd.Enabled = False
            Me.ActiveControl = txtSifArtOd
        Else
            Me.ActiveControl = txtOrgEd
        End If

        If Zemi.OgraniciSamoNaOrgedVns <> "" Then
            txtGOrgEd.ReadOnly = True
        Else
            txtGOrgEd.TabStop = False
        End If

        TekstPoraki.Height = 70


        lblCenaOd.Text += " " + resTek.GetStrRob("od")
        rbKatal.Font = New Font(TekProm.fontTek, 10)
        rbKatal.Checked = True

        rbCenaNsl1.Font = rbKatal.Font
        rbCenaNsl1.Text = TekParam.CenaNaslov1

        rbCenaNsl2.Font = rbKatal.Font
        rbCenaNsl2.Text = TekParam.CenaNaslov2

        rbCenaNsl3.Font = rbKatal.Font
        rbCenaNsl3.Text = TekParam.CenaNaslov3

        rbCenaSpe.Font = rbKatal.Font
        rbCenaSpe.Text = TekParam.CenaNaslovSpe

        optSite.Checked = True

        ' Places the price group box under the date field and the stock group box to its right,
        ' then widens the form by 120 to make room.
        grboxKojaCena.Top = txtDatum.Top + txtDatum.Height + 3
        grboxKoiArt.Left += grboxKojaCena.Left + grboxKojaCena.Width
        grboxKoiArt.Top = grboxKojaCena.Top
        Me.Width += 120
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 590
    End Function

    Protected Overrides Sub IzvrsiObrabotka()

        Dim i, j As Integer

        ' Read here only for validation; ObrabZaEdnaOE parses the same text again for every unit.
        Dim NovaC As Decimal = Konv.TxtVoDec(txtNovaCena.Text)

        If NovaC <= 0 Then
            Msg.Por("VnNovaCena")
            Exit Sub
        End If

        ' At least one of org unit or org-unit group must be filled.
        If txtOrgEd.Text.Trim = "" AndAlso txtGOrgEd.Text = "" Then
            MessageBox.Show("Vnesete org.edinica i artikal")
            Exit Sub
        End If


        Dim ArtOdDok(-1) As String
        Dim PoArtOdDok As Boolean = False

        ' The document filter is active only when unit, type and number are all filled. PoArtOdDok
        ' becomes True even if the document does not load, and then ArtOdDok stays zero-length
        ' (UBound -1), so no article matches.
        If txtSifOEDok.Text <> "" AndAlso txtSifDok.Text <> "" AndAlso txtBrDok.Text <> "" Then

            Dim Dokr As New BazaDokr
            Dim GPr As New Greski
            If Dokr.Podigni(txtSifOEDok.Text, txtSifDok.Text, txtBrDok.Text, "", "", PodigniOpcii.Postoecki, GPr) Then
                If Not (Dokr.Stavki Is Nothing) Then
                    ReDim ArtOdDok(UBound(Dokr.Stavki))
                    For i = 0 To UBound(Dokr.Stavki)
                        ArtOdDok(i) = Dokr.Stavki(i).STSifra_Art
                    Next
                End If
            End If
            PoArtOdDok = True
        End If


        ' At least one article filter or the document filter is required. The message refers to a
        ' price change on all articles.
        If txtSifArtOd.Text = "" AndAlso _
           txtSifArtDo.Text = "" AndAlso _
            txtSifPodgr.Text = "" AndAlso _
            txtSifGr.Text = "" AndAlso _
            txtKto.Text = "" AndAlso _
            PoArtOdDok = False Then

            MessageBox.Show("Vnesete nekoj filter - izbrana opcija za promena na ceni na site artikli")
            Exit Sub
        End If


        ' With a single unit, OrgEd holds that one code. Otherwise it takes the group's unit list.
        ' If the group does not load, OrgEd stays empty and the loop below runs zero times.
        ReDim OrgEd(-1)
        If txtOrgEd.Text <> "" Then
            ReDim OrgEd(0)
            OrgEd(0) = txtOrgEd.Text
        Else
            Dim GO As New BazaGrOrg
            Dim G1 As New Greski

            If GO.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, G1) Then
                OrgEd = GO.OrgEdinici
            End If
        End If


        ' Messages are cleared once, and then each unit appends its own summary line.
        TekstPoraki.Text = ""
        For i = 0 To UBound(OrgEd)
            ObrabZaEdnaOE(OrgEd(i), ArtOdDok, PoArtOdDok)
        Next

        txtSifArtOd.Text = ""
        lblImeArtOd.Text = ""
        txtSifArtDo.Text = ""
        lblImeArtDo.Text = ""
        Me.ActiveControl = txtSifArtOd

    End Sub

    ''' <summary>
    ''' One candidate article for a price change. Only Sifra_Art and NovaCena are assigned in this
    ''' code, so TekCena stays 0.
    ''' </summary>
    Private Structure PromArt
        Dim Sifra_Art As String
        Dim TekCena As Decimal
        Dim DanCena As String
        Dim NovaCena As Decimal
    End Structure

    ''' <summary>
    ''' Processes one org unit in two phases. The first phase reads and filters stock rows into
    ''' PromArtikli. The second phase writes each collected article through sp_902. The reader must
    ''' be closed before the writes, because both phases use cn.
    ''' </summary>
    Private Sub ObrabZaEdnaOE(ByVal wSifOe As String, ByVal wArtOdDok() As String, ByVal PoArtOdDok As Boolean)

        '06.10.2005
        '30.11.2006
        Dim PromArtikli() As PromArt

        Dim NovaC As Decimal = Konv.TxtVoDec(txtNovaCena.Text)
        Dim COd As Decimal = Konv.TxtVoDec(txtCenaOd.Text)
        Dim CDo As Decimal = Konv.TxtVoDec(txtCenaDo.Text)

        ' The "price includes tax" flag is resolved once per unit and passed unchanged with every
        ' update.
        Dim DanCena As String = DajDanCenaZaOrgEd(wSifOe)

        ' The array starts with 501 slots (indexes 0 to 500) and grows by 100 when full.
        Dim MaxArt As Integer = 500
        ReDim PromArtikli(MaxArt)


        Dim CmdZal As New SqlCommand

        With CmdZal
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_lanvenex_zaliha_oe"
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_oe", wSifOe))
            ' Optional filters are added as parameters only when their field is filled.
            ' @Koi_Artikli is omitted when "all" (optSite) is selected.
            If txtSifArtOd.Text <> "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Od", txtSifArtOd.Text))
            End If
            If txtSifArtDo.Text <> "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Do", txtSifArtDo.Text))
            End If
            If txtSifPodgr.Text <> "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Podg", txtSifPodgr.Text))
            End If

            If txtSifGr.Text <> "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Gr", txtSifGr.Text))
            End If

            If txtKto.Text <> "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Kto", txtKto.Text))
            End If

            If optNula.Checked Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Koi_Artikli", "0"))
            ElseIf optNeNula.Checked Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Koi_Artikli", "S"))
            ElseIf optPoz.Checked Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Koi_Artikli", "P"))
            ElseIf optNeg.Checked Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Koi_Artikli", "N"))

            End If


        End With

        Dim drZa As SqlDataReader = CmdZal.ExecuteReader


        Dim cnt As Integer = -1
        Dim m As Integer
        Dim SiftZa As String
        Dim Vkl As Boolean
        Dim CenaUdojb As Decimal = 0


        ' The Finally closes the reader even when a row fails to convert, which frees cn for the
        ' updates below.
        Try
        While drZa.Read
            SiftZa = Convert.ToString(drZa("Sifra_Art"))


            ' Compares the price column chosen by the radio group, with the catalog price Cena as
            ' the default.
            If rbCenaNsl1.Checked Then
                CenaUdojb = Konv.ObjVoDec(drZa("DogCena"))
            ElseIf rbCenaNsl2.Checked Then
                CenaUdojb = Konv.ObjVoDec(drZa("MalCena"))
            ElseIf rbCenaNsl3.Checked Then
                CenaUdojb = Konv.ObjVoDec(drZa("GotCena"))
            ElseIf rbCenaSpe.Checked Then
                CenaUdojb = Konv.ObjVoDec(drZa("SpeCena"))
            Else
                CenaUdojb = Convert.ToDecimal(drZa("Cena"))
            End If

            ' The lower bound always applies, but the upper bound applies only when txtCenaDo is
            ' non-blank. For example, with COd 100 and an empty upper bound, an article priced 120
            ' is kept.
            If CenaUdojb >= COd AndAlso (txtCenaDo.Text.Trim = "" OrElse CenaUdojb <= CDo) Then
                Vkl = False

                If PoArtOdDok Then
                    ' A linear search of the document's article codes. Duplicate codes in the
                    ' document do not matter, because the search stops at the first match.
                    For m = 0 To UBound(wArtOdDok)
                        If wArtOdDok(m) = SiftZa Then
                            Vkl = True
                            Exit For
                        End If
                    Next
                Else : Vkl = True
                End If


                If Vkl Then
                    cnt += 1
                    ' When the 502nd match arrives, cnt becomes 501 and exceeds 500, so MaxArt
                    ' becomes 600 and the array is resized with its contents kept.
                    If cnt > MaxArt Then
                        MaxArt += 100
                        ReDim Preserve PromArtikli(MaxArt)
                    End If
                    PromArtikli(cnt).Sifra_Art = SiftZa
                    PromArtikli(cnt).NovaCena = NovaC
                End If
            End If

        End While

        Finally
            drZa.Close()
        End Try


        ' "D" or "N" is sent as the promotional-sale flag for every article of this unit.
        Dim Akc As String = Konv.ObjVoStr(IIf(chAkcProd.Checked = True, "D", "N"))


        Dim CntrProm As Integer = 0

        Dim DatZap As Date = txtDatum.Value

        Dim CmdBazaKr As SqlCommand

        CmdBazaKr = New SqlCommand

        CmdBazaKr.Connection = cn
        CmdBazaKr.CommandType = CommandType.StoredProcedure
        CmdBazaKr.CommandText = "sp_902"

        'ja delam azuriranje


        Dim transakcija As SqlTransaction

        ' Walks every slot up to MaxArt, not only up to cnt. Unused slots have NovaCena 0 and
        ' TekCena 0, so they are skipped. Filled slots hold NovaC, which is above 0, against a
        ' TekCena of 0, so each filled slot is written.
        For m = 0 To MaxArt
            If PromArtikli(m).NovaCena <> PromArtikli(m).TekCena Then
                Try



                    ' Each article gets its own transaction. A failure rolls back only that
                    ' article, shows the error, and the loop continues with the next article.
                    ' CntrProm counts committed updates only.
                    transakcija = cn.BeginTransaction

                    With CmdBazaKr

                        .Connection = cn
                        .Transaction = transakcija
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_902"


                        .Parameters.Clear()
                        ' A unit code that cannot be converted to Int16 throws here, inside the
                        ' Try, so it is reported per article like any other failure.
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_oe", Convert.ToInt16(wSifOe)))
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_art", PromArtikli(m).Sifra_Art))
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KrCena", PromArtikli(m).NovaCena))
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DanKrCena", DanCena))
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Dok", DatZap))
                        .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Akciska_Prod", Akc))


                        .ExecuteNonQuery()


                        transakcija.Commit()
                        CntrProm += 1
                    End With
                Catch ex As Exception
                    Try
                        ' Errors raised by the rollback itself are swallowed, so the original
                        ' error message is still shown.
                        transakcija.Rollback()
                    Catch exRoll As Exception
                    End Try

                    MsgBox(ex.Message)

                    Exit Try

                End Try

            End If
        Next

        ' Appends, for example, "Promeneta cena na 12 artikli za org.ed. 5" with a line break.
        TekstPoraki.Text += "Promeneta cena na " + CntrProm.ToString + " artikli " +
           "za org.ed. " + wSifOe + vbCrLf
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifArtOd
    End Sub

    ''' <summary>
    ''' Resource keys for the left-side menu; the first entry is empty.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", _
        "a-izv_prom_ceni", _
            "a-katart", _
            "a-pregart", _
            "a-kartart", _
            "a-tekzal", _
            "a-ispfakt", _
            "a-kalk"}

    End Function

    Private Sub txtOrgEd_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Enter
        ' Erase sets OrgEd to Nothing. This is harmless because IzvrsiObrabotka rebuilds the array
        ' before it uses it.
        Erase OrgEd
    End Sub


    ''' <summary>
    ''' F7 opens a dialog with the stock across all units for the article in the first article-code
    ''' field.
    ''' </summary>
    Private Sub ObrPromCena_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F7 Then
            PrikSiteOeZaliha(sender, Nothing)
            e.Handled = True
        End If
    End Sub

    Private Sub PrikSiteOeZaliha(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim SifArtTmp As String = txtSifArtOd.Text.Trim
        ' Without an article code, the handler only beeps.
        If SifArtTmp = "" Then
            Beep()
            Exit Sub
        End If


        Dim opis As String = lblImeArtOd.Text.Trim


        Dim dija As New PrikZalSiteOe(SifArtTmp, opis)
        dija.ShowDialog()

    End Sub

    ''' <summary>
    ''' The global parameter P_DanCenaPriPromena takes precedence. Otherwise the unit's own
    ''' CeniSoDanok setting is used, and "D" is returned if the unit cannot be loaded.
    ''' </summary>
    Private Function DajDanCenaZaOrgEd(ByVal wSifOE As String) As String

        Dim DCVoParam As String = "D"

        If TekParam.P_DanCenaPriPromena <> "" Then

            DCVoParam = TekParam.P_DanCenaPriPromena

        Else

            Dim oed As New BazaOrgEd

            Dim G As New Greski

            If oed.Podigni(wSifOE, PodigniOpcii.Postoecki, G) Then
                DCVoParam = oed.CeniSoDanok
            End If

        End If

        Return DCVoParam

    End Function

 
End Class
