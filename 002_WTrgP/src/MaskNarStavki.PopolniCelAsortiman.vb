' Fills the order-items grid MojList from the supplier's assortment or a filtered article list,
' and caches per-article weekly sales in htNedelnaProd for later display. It also spreads a
' quantity-rebate percentage over the grid rows, splits an order's items into stock, back-order
' and forward-order arrays, rewrites row prices from a chosen price source, and checks that every
' item has a status. All of these read the current order and its settings through bVoForma. The
' weekly-sales cache must be filled by NapolniNedelnaProd before PrikaziNedelnaProd or
' NajdiNedelnaProd can find anything, and InicNedeliProd empties it again. Bulk grid fills are
' wrapped in PocniCrtanje and ZavrsiCrtanjeBezFokus, and an empty trailing row is added at the
' end.
Imports System.Windows.Forms
Imports System.Data.SqlClient

Imports WTrgPCls.SqlKon
Imports WTrgPCls.Konv
Imports WTrgPCls.UnvMater
Imports WTrgPCls.UnvSm
Imports System.Drawing

Partial Public Class MaskNarStavki

#Region " PopolniCelAssortiman "

    ''' <summary>
    ''' Loads the supplier's whole assortment into the grid. If the grid already holds at least one
    ''' article, existing rows are kept and only assortment articles not yet listed are appended.
    ''' Otherwise the grid is cleared first. A missing supplier code only shows a message, and the
    ''' assortment lookup still runs.
    ''' </summary>
    Public Sub PopolniCelAsortiman(ByVal wSifKup As String, ByVal wSifraOe As String, ByVal wSifraNar As String)
        Dim acStaNaracki() As StaNaracki

        Dim i As Integer

        Dim asData4 As String()

        Dim daEdinStavka As Boolean

        Dim postImaBrisenja As Boolean = False
        ' postImaBrisenja drives two later steps: removing only empty rows instead of clearing the
        ' list, and the duplicate check before each row is added.
        If Me.ImaBaremEdenArtiklPrecizno Then
            MsgBox("Predupreduvanje: Narackata e veke zapocnata. Ke bidat dodadeni artiklite koi ne se vo narackata")
            postImaBrisenja = True
        ElseIf wSifKup.Trim = "" Then
            MsgBox("Ne e vnesen dobavuvac")
        End If

        ' A failed lookup or an empty result leaves the grid untouched, because both exits come
        ' before PocniCrtanje.
        If Not UnvDM.AsortDobCel(wSifKup, wSifraOe, wSifraNar, acStaNaracki) Then Exit Sub
        If acStaNaracki Is Nothing Then Exit Sub

        Dim wStatusLP As String = MojList.DobarRStatus

        Dim wStrNedela1, wStrNedela2, wStrNedela3, wStrNedela4 As String
        Dim wSEdMera As String

        Dim wLogProd_Vo_Status As String = ""

        Dim bPakuv1 As Boolean = False
        If bVoForma.TrosPakuv = "D" Then bPakuv1 = True

        MojList.PocniCrtanje()
        If postImaBrisenja Then
            MojList.BrisiPrazniRediciOdLista("sifra_art")
        Else
            MojList.BrisiLista()
        End If

        Dim wbr As Integer = acStaNaracki.Length
        bVoForma.chkSoDanok.Checked = False

        Dim wCena, wKolic, wCena2 As Decimal
        Dim StBbar As UnvSm.SmArtPodat

        For i = 0 To wbr - 1
            wCena = acStaNaracki(i).STDokcena
            wKolic = acStaNaracki(i).STUces
            wCena2 = acStaNaracki(i).STMagCena
            ' A zero price from the assortment is replaced from the article's current data. For
            ' example, STDokcena 0 and STMagCena 15 gives wCena = NabCenaNeto and wKolic = 0,
            ' while wCena2 stays 15.
            If wCena = 0 OrElse wCena2 = 0 Then  'Kolku kje bidi nula, zemi ja aktuelnata
                NajdiArtPodat(bVoForma.txtSifra_oe.Text, acStaNaracki(i).STSifra_Art, StBbar)
                If wCena = 0 Then
                    wCena = StBbar.NabCenaNeto
                    ' The quantity is zeroed only when the document price had to be substituted.
                    wKolic = 0
                End If
                If wCena2 = 0 Then
                    wCena2 = StBbar.ProdCenaBruto
                End If
            End If

            ' Weekly columns are filled only when DM5 is "D" and the order type is listed in
            ' acTipNarNedeliPrik. In this mode the unit is also lowercased.
            If TekParam.DM5 = "D" Then 'se pravat NedelniProdazbi
                If MozeZaOvojTipNarNedeli() = False Then
                    wStrNedela1 = "" : wStrNedela2 = "" : wStrNedela3 = "" : wStrNedela4 = ""
                Else
                    wStrNedela1 = acStaNaracki(i).STNedela1.ToString("0")
                    wStrNedela2 = acStaNaracki(i).STNedela2.ToString("0")
                    wStrNedela3 = acStaNaracki(i).STNedela3.ToString("0")
                    wStrNedela4 = acStaNaracki(i).STNedela4.ToString("0")
                End If
                wSEdMera = ObjVoStr(acStaNaracki(i).STSEdmera).ToLower
            Else 'Inaku ja zema edMera, ako e kup-prod
                wStrNedela1 = "" : wStrNedela2 = "" : wStrNedela3 = "" : wStrNedela4 = ""
                wSEdMera = acStaNaracki(i).STSEdmera
            End If

            If bVoForma.AltKolicEDevCena <> "D" Then
            ' Values are placed by position only, so inserting or removing an element shifts every
            ' later value into a different column.
            asData4 = New String() {acStaNaracki(i).STSifra_Art, _
            acStaNaracki(i).STImeArt, ObjVoStr(acStaNaracki(i).STBarKod), _
            ObjVoStr(acStaNaracki(i).STNekojPodat), _
            wSEdMera, _
            "", _
            wStrNedela1, _
            wStrNedela2, _
            wStrNedela3, _
            wStrNedela4, _
            "" _
            , "", "0", "", _
            wCena.ToString("0.##"), _
            wKolic.ToString("0.##"), _
            wCena2.ToString("0.##"), _
            "", "", "", "", "", "", _
            acStaNaracki(i).STPTar.ToString, acStaNaracki(i).STPOsn.ToString _
            , "", "", "", "", "", "", "", "", "", "", "", ""}
            End If

            daEdinStavka = True
            If postImaBrisenja Then
                ' Grid row indexes are 1-based. The grid value is trimmed before comparison and
                ' the assortment code is not, so codes must match without surrounding spaces.
                For t As Integer = 1 To MojList.BrojNaRedici
                    If MojList.Pole("sifra_art", t).Trim = acStaNaracki(i).STSifra_Art Then
                        daEdinStavka = False
                        Exit For
                    End If
                Next
            End If

            If daEdinStavka Then MojList.DodajRedica(asData4)
        Next

        ' Adds the empty row that closes the list, then redraws without moving focus.
        MojList.DodajRedica()
        MojList.ZavrsiCrtanjeBezFokus()
        'postoi mozno

        PrikSkrijMagCena()

        MojList.PocniBezFokus()
        NapredStavki()
        ' Focus ends on the article-code column of the first row.
        MojList.OdiNaRedicaKolona(1, "sifra_art")
    End Sub

    ''' <summary>
    ''' True only when the current order's type code appears in acTipNarNedeliPrik. The weekly-sales
    ''' methods consult this before doing any work.
    ''' </summary>
    Private Function MozeZaOvojTipNarNedeli() As Boolean

        If Array.IndexOf(bVoForma.acTipNarNedeliPrik, bVoForma.MojNar.Sifra_Nar) >= 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Shows the katstatus column as an editable 40-wide column, or hides it by making it read-only
    ''' with zero width.
    ''' </summary>
    Public Sub PostaviTipNarStatus(ByVal Postavi As Boolean) 'vo pri ova nema da se vidi statusot na lista
        If Postavi Then
            MojList.PoleSetReadOnly("katstatus", False)
            MojList.PoleSetSirina("katstatus", 40)
        Else
            MojList.PoleSetReadOnly("katstatus", True)
            MojList.PoleSetSirina("katstatus", 0)
        End If
    End Sub

#End Region

#Region " Dodadeni podatoci od Ned "

    ''' <summary>
    ''' Drops the weekly-sales cache, so PrikaziNedelnaProd and NajdiNedelnaProd find nothing until
    ''' it is filled again.
    ''' </summary>
    Public Sub InicNedeliProd()
        htNedelnaProd = Nothing
    End Sub

    ''' <summary>
    ''' Always returns True. It does nothing when there is no supplier, when DM5 is not "D", or when
    ''' the order type does not allow weekly data.
    ''' </summary>
    Public Function NapolniNedelnaProd(ByVal wSifKup As String, ByVal wSifraOe As String, ByVal wSifraNar As String, ByVal wtxtFloatingWait As Label, ByVal wtxtDoPole As Control) As Boolean
        If wSifKup.Trim = "" Then Return True
        If TekParam.DM5 <> "D" Then Return True
        If Not MozeZaOvojTipNarNedeli() Then Return True

        ' The cache is cleared before the lookup, so a failed or empty lookup leaves it empty
        ' rather than stale.
        htNedelnaProd = Nothing
        Dim acNedelnaProd() As UnvDM.NedelnaProd
        With wtxtFloatingWait
            .Text = " Prodazba po nedeli... "
            .Visible = True
            ' The wait label is placed 2 pixels to the right of wtxtDoPole, on the same top line.
            .Location = New Point(wtxtDoPole.Left + wtxtDoPole.Width + 2, wtxtDoPole.Top)
            .Font = New Font(TekProm.fontTekNum, 14, FontStyle.Regular)
            .AutoSize = True
            .BackColor = Color.LightPink
            .BringToFront()
            .TextAlign = ContentAlignment.MiddleCenter
            ' Lets the label paint before the lookup, which blocks the UI thread while it runs.
            Application.DoEvents()
            If UnvDM.AsortDob4(wSifKup, wSifraOe, wSifraNar, acNedelnaProd) Then
                If acNedelnaProd IsNot Nothing Then
                    'zapolni hashtabela
                    CistoNapolniNedelnaPRod(acNedelnaProd)
                End If
            End If

            .SendToBack()
            .Visible = False
            ' Processes pending UI messages so the hidden label is repainted away at once.
            Application.DoEvents()
        End With
        Return True
    End Function

    ''' <summary>
    ''' Builds the cache keyed by trimmed article code. If an article code appears twice, the later
    ''' entry overwrites the earlier one.
    ''' </summary>
    Private Sub CistoNapolniNedelnaPRod(ByVal acNedelnaProd() As UnvDM.NedelnaProd)
        If acNedelnaProd Is Nothing Then Exit Sub
        Dim i As Integer
        Dim wbr As Integer = acNedelnaProd.Length
        htNedelnaProd = New Hashtable
        For i = 0 To wbr - 1
            With acNedelnaProd(i)
                htNedelnaProd(.Sifra_Art.Trim) = acNedelnaProd(i)
            End With
        Next
    End Sub

    ''' <summary>
    ''' Writes the four weekly figures for the article, with no decimals, into the two code/name
    ''' field pairs. The fields are left unchanged when the cache, the order type or the article
    ''' entry is missing.
    ''' </summary>
    Private Sub PrikaziNedelnaProd(ByVal wSifArt As String)
        If htNedelnaProd Is Nothing Then Exit Sub
        If Not MozeZaOvojTipNarNedeli() Then Exit Sub

        Dim oNedelnaProd As Object = htNedelnaProd(wSifArt.Trim)
        If oNedelnaProd Is Nothing Then Exit Sub
        Dim Sega As UnvDM.NedelnaProd = CType(oNedelnaProd, UnvDM.NedelnaProd)


        txtSifBoja.Text = Sega.Nedela1.ToString("0")
        lblImeBoja.Text = Sega.Nedela2.ToString("0")

        txtSifVel.Text = Sega.Nedela3.ToString("0")
        lblImeVel.Text = Sega.Nedela4.ToString("0")
    End Sub

    ''' <summary>
    ''' Returns the cached weekly record through the ByRef argument. On False the argument is left
    ''' as it was passed in.
    ''' </summary>
    Private Function NajdiNedelnaProd(ByVal wSifArt As String, ByRef cNedelnaProdSega As UnvDM.NedelnaProd) As Boolean
        If htNedelnaProd Is Nothing Then Return False
        If Not MozeZaOvojTipNarNedeli() Then Return False

        Dim oNedelnaProd As Object = htNedelnaProd(wSifArt.Trim)
        If oNedelnaProd Is Nothing Then Return False
        cNedelnaProdSega = CType(oNedelnaProd, UnvDM.NedelnaProd)
        Return True
    End Function

#End Region

#Region " Kolic Rabat Raspredelno "

    ''' <summary>
    ''' Quantity-rebate distribution is on for setting "D" (type looked up per article) and for "G"
    ''' (type taken from the kutijabr column).
    ''' </summary>
    Public Function KolicRabatRasprDali() As Boolean
        If TekParam.KolicRabat_Raspr = "D" OrElse TekParam.KolicRabat_Raspr = "G" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Computes the share that rebate-type value makes up of the whole order value and writes it,
    ''' as a percentage, into uceskol. Each row's value is kolic * cena * (1 - rabat/100). For
    ''' example, a normal row of 2 × 100 at 10% gives 180, and a rebate-article row of 1 × 20 gives
    ''' 20. The share is then 20 / 200 * 100, written as "10.00".
    ''' </summary>
    Public Sub KolicRabatRaspr(ByVal MojDokr As BazaNaracki)
        Dim i As Integer
        Dim vkupA, vkupKolRabArt, cena, kolic, rabat As Decimal
        Dim SifArt As String
        vkupA = 0 : vkupKolRabArt = 0
        Dim MojKolicRbat As Decimal

        Dim wTipKolicRab As UnvMater.KolicRabatTip
        For i = 1 To MojList.BrojNaRedici
            'pg.134
            SifArt = MojList.Pole("sifra_art", i).Trim
            ' Rows without an article code are skipped in both passes.
            If SifArt = "" Then Continue For
            kolic = TxtVoDec(MojList.Pole("kolic", i).Trim)
            cena = TxtVoDec(MojList.Pole("cena", i).Trim)
            rabat = TxtVoDec(MojList.Pole("rabat", i).Trim)

            ' MojKolicRbat is the row's net value. Its name does not limit it to rebate rows.
            MojKolicRbat = kolic * cena * (1 - rabat / 100)

            wTipKolicRab = TipKolicRabDaj(SifArt, MojList.Pole("kutijabr", i))

            If wTipKolicRab = UnvMater.KolicRabatTip.Artikl_Koj_E_KolicRabat Then
                vkupKolRabArt = vkupKolRabArt + MojKolicRbat

            ElseIf wTipKolicRab = UnvMater.KolicRabatTip.NormalenArtikl Then

                vkupA = vkupA + MojKolicRbat

            ElseIf wTipKolicRab = UnvMater.KolicRabatTip.Red_SoDel_Gratis Then  'na "Gratis" 45133
                ' For a gratis-split row, kutijabr holds the free quantity. For example, kolic 5,
                ' kutijabr 1 and cena 10 at rabat 0 add 10 to the rebate total and 40 to the
                ' normal total.
                Dim KubrojkaA As Decimal = TxtVoDec(MojList.Pole("kutijabr", i))

                vkupKolRabArt = vkupKolRabArt + (KubrojkaA * cena * (1 - rabat / 100))
                vkupA = vkupA + ((kolic - KubrojkaA) * cena * (1 - rabat / 100))
            End If
        Next

        ' With no rebate value at all, every row, including empty ones, gets "0" in uceskol.
        If vkupKolRabArt <> 0 Then
            Dim RaspredelenaKolicinskaCenaPerc As Decimal = vkupKolRabArt / (vkupKolRabArt + vkupA) * 100
            ' A share outside the range above 0 up to KolicRabat_Raspr_Max leaves uceskol
            ' unchanged on every row.
            If RaspredelenaKolicinskaCenaPerc > 0 AndAlso RaspredelenaKolicinskaCenaPerc <= Me.bVoForma.KolicRabat_Raspr_Max Then
                Dim StrKolicRabaPerc As String = RaspredelenaKolicinskaCenaPerc.ToString("0.00")
                For i = 1 To MojList.BrojNaRedici
                    SifArt = MojList.Pole("sifra_art", i).Trim
                    If SifArt = "" Then Continue For
                    wTipKolicRab = TipKolicRabDaj(SifArt, MojList.Pole("kutijabr", i))
                    If wTipKolicRab = UnvMater.KolicRabatTip.Artikl_Koj_E_KolicRabat OrElse wTipKolicRab = UnvMater.KolicRabatTip.NormalenArtikl _
                    OrElse wTipKolicRab = UnvMater.KolicRabatTip.Red_SoDel_Gratis Then
                        MojList.Stavi("uceskol", i, StrKolicRabaPerc)
                    Else
                        ' Only rows typed as forbidden for quantity rebate get "0" here.
                        MojList.Stavi("uceskol", i, "0")
                    End If
                Next
            End If
        Else
            For i = 1 To MojList.BrojNaRedici
                MojList.Stavi("uceskol", i, "0")
            Next
        End If

    End Sub

    ''' <summary>
    ''' In mode "G" the kutijabr text decides the type. "G" marks a rebate article, a number marks a
    ''' row with a free part, "D" marks a normal article, and anything else, including an empty
    ''' value, marks a forbidden one. In other modes the article's type is looked up, and the row
    ''' counts as normal when the lookup fails.
    ''' </summary>
    Private Function TipKolicRabDaj(ByVal wSifArt As String, ByVal Gratis As String) As UnvMater.KolicRabatTip
        If TekParam.KolicRabat_Raspr = "G" Then
            '--- t.n. se zema predvidena lista za GRATIS artikli
            If Gratis.Trim = "G" Then
                Return UnvMater.KolicRabatTip.Artikl_Koj_E_KolicRabat
            ElseIf IsNumeric(Gratis.Trim) Then
                Return UnvMater.KolicRabatTip.Red_SoDel_Gratis
            ElseIf Gratis.Trim = "D" Then '-- Ova vred. se postava vo txtKutijaBr_LostBox
                Return UnvMater.KolicRabatTip.NormalenArtikl
            Else
                Return UnvMater.KolicRabatTip.Arikl_Zabranet_KolicRabat
            End If

        Else
            Dim TipKR As UnvMater.KolicRabatTip
            If Not UnvMater.KolicRabatTipDaj(wSifArt, TipKR) Then
                Return UnvMater.KolicRabatTip.NormalenArtikl
            Else
                Return TipKR
            End If
        End If
    End Function

    ''' <summary>
    ''' Validates kutijabr when leaving it, and only in mode "G". An empty value passes. A number
    ''' must be smaller than the quantity, so kolic 5 allows at most 4.99 free. Any other text is
    ''' uppercased and must be "G" or "D".
    ''' </summary>
    Private Function txtKutBr_Izlez() As Boolean
        If TekParam.KolicRabat_Raspr <> "G" Then Return True

        If txtKutijaBr.Text <> "" Then
            If IsNumeric(txtKutijaBr.Text) Then
                Dim MojaKolic, MojKubrojka As Decimal
                MojaKolic = TxtVoDec(txtKolic.Text)
                MojKubrojka = TxtVoDec(txtKutijaBr.Text)

                If MojKubrojka >= MojaKolic Then
                    Msg.Por("gol-kol-gratis")
                    Return False
                End If
            Else

                txtKutijaBr.Text = txtKutijaBr.Text.ToUpper
                If txtKutijaBr.Text <> "G" AndAlso txtKutijaBr.Text <> "D" Then
                    Msg.Por("nedozv_vred") : Return False
                End If
            End If
        End If

        Return True
    End Function

#End Region

#Region "PopolniOdFiltArt"

    ''' <summary>
    ''' Appends articles matching the filter to the grid. An article already listed with a nonzero
    ''' quantity is skipped. One listed with a zero quantity has its row blanked and the article is
    ''' added again at the end. Afterwards, focus goes to the quantity cell of the first article
    ''' added.
    ''' </summary>
    Public Sub PopolniOdFiltArt(ByVal wSifKup As String, ByVal wSifraOe As String, ByVal wSifraNar As String, ByVal aFLT As NasPanelFiltArt.AFLTStru)
        If wSifKup.Trim = "" Then
            MsgBox("Ne e vnesen komintent")
        End If

        ' Passed as a fixed "1" to the lookup.
        Dim wFiltNaracakALITrasferMD As String = "1"
        Dim acStaNaracki() As StaNaracki

        Dim wGrNarac As String = bVoForma.MojNar.Sifra_GrNar.Trim
        If Not UnvNarLogist.AsortOdFilt(wSifKup, wSifraOe, wSifraNar, wFiltNaracakALITrasferMD, aFLT, acStaNaracki, wGrNarac, bVoForma.GrpZalNar1, bVoForma.GrpZalNar2) Then
            Exit Sub
        End If

        If acStaNaracki Is Nothing Then Exit Sub


        Dim wStatusLP As String = MojList.DobarRStatus

        Dim wLogProd_Vo_Status As String = ""

        Dim bPakuv1 As Boolean = False
        If bVoForma.TrosPakuv = "D" Then bPakuv1 = True

        ' Empty rows are removed before drawing starts, so they are not matched in
        ' FiltArtDodajSredi.
        MojList.BrisiPrazniRediciOdLista("sifra_art", "kolic")
        MojList.PocniCrtanje()


        Dim i, wbr As Integer
        Dim wCena, wKolic, wCena2 As Decimal
        Dim asData4() As String
        Dim wSEdMera As String

        Dim imase As Boolean
        wbr = acStaNaracki.Length
        imase = False

        Dim wSifArtPrviDodadeni As String = ""
        For i = 0 To wbr - 1
            wCena = acStaNaracki(i).STDokcena
            wKolic = acStaNaracki(i).STUces
            wCena2 = acStaNaracki(i).STMagCena

            wSEdMera = acStaNaracki(i).STSEdmera

            With acStaNaracki(i)

                If FiltArtDodajSredi(acStaNaracki(i), imase) Then

                    If bVoForma.AltKolicEDevCena <> "D" Then
                        ' Weekly columns stay empty here. The last two slots carry stock not held
                        ' by reservations (STKolicOdZal - StRealKolic) and the reserved quantity.
                        ' For example, 12 and 5 give "7" and "5".
                        asData4 = New String() {acStaNaracki(i).STSifra_Art, _
                        acStaNaracki(i).STImeArt, ObjVoStr(acStaNaracki(i).STBarKod), _
                        ObjVoStr(acStaNaracki(i).STNekojPodat), _
                        wSEdMera, _
                        "", _
                        "", _
                        "", _
                        "", _
                        "", _
                        "", _
                        "", "0", "", _
                        wCena.ToString("0.##"), _
                        wKolic.ToString("0.##"), _
                        wCena2.ToString("0.##"), _
                        "", "", "", "", "", "", _
                        acStaNaracki(i).STPTar.ToString, acStaNaracki(i).STPOsn.ToString _
                        , "", "", "", "", "", "", "", "", "", "" _
                        , (.STKolicOdZal - .StRealKolic).ToString("0.##") _
                        , .StRealKolic.ToString("0.##")}
                    End If

                    MojList.DodajRedica(asData4)

                    If wSifArtPrviDodadeni = "" Then wSifArtPrviDodadeni = .STSifra_Art
                End If
            End With
        Next

        ' Rows blanked by FiltArtDodajSredi are removed only after the loop, so the row indexes it
        ' scanned stay valid during the loop.
        If imase Then
            MojList.BrisiPrazniRediciOdLista("sifra_art")
        End If
        Dim Bap As Integer = 0
        ' The row is looked up after the removal, so its index is the final one. It stays 0 when
        ' nothing was added, and then focus is not moved.
        If wSifArtPrviDodadeni <> "" Then Bap = NajdiZapisLanveNex(wSifArtPrviDodadeni)

        MojList.DodajRedica()
        MojList.ZavrsiCrtanjeBezFokus()
        'postoi mozno

        PrikSkrijMagCena()

        MojList.PocniBezFokus()
        NapredStavki()
        If Bap > 0 Then MojList.OdiNaRedicaKolona(Bap, "kolic", True)

        MojList.OsveziOdLista()
    End Sub

    ''' <summary>
    ''' Only the first grid row with the same article code counts, and the comparison is untrimmed.
    ''' ImaseBrisenjeOdLista is only ever set to True, never reset, so the caller must start it as
    ''' False.
    ''' </summary>
    Private Function FiltArtDodajSredi(ByVal cStanarac As StaNaracki, ByRef ImaseBrisenjeOdLista As Boolean) As Boolean
        Dim i, brRed As Integer
        brRed = MojList.BrojNaRedici

        With cStanarac
            For i = 1 To brRed
                If .STSifra_Art = MojList.Pole("sifra_art", i) Then
                    If Konv.TxtVoDec(MojList.Pole("kolic", i)) = 0 Then
                        MojList.Stavi("sifra_art", i, "")
                        ImaseBrisenjeOdLista = True
                        Return True
                    Else
                        Return False
                    End If
                End If
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' Returns the 1-based row of the first exact match, or 0 when the article is not in the grid.
    ''' </summary>
    Private Function NajdiZapisLanveNex(ByVal wSifArt As String) As Integer
        Dim i As Integer

        For i = 1 To MojList.BrojNaRedici
            If wSifArt = MojList.Pole("sifra_art", i) Then
                Return i
            End If
        Next
        Return 0
    End Function

#End Region

    ''' <summary>
    ''' Splits the order's items by stock. acSpecNar1 gets reserved stock quantities (rezTip 2),
    ''' acSpecNar2 gets back-order quantities, and acSpecNar3 gets quantities to order ahead.
    ''' Unreserved stock quantities replace wMojNar.Stavki. Returns False only when the stock lookup
    ''' fails for an item.
    ''' </summary>
    Public Function SpecParfimPodeli(ByRef wMojNar As BazaNaracki, _
    ByRef acSpecNar1() As StaNaracki, ByRef acSpecNar2() As StaNaracki, ByRef acSpecNar3() As StaNaracki) As Boolean
        If wMojNar.Stavki Is Nothing Then
            acSpecNar1 = Nothing
            acSpecNar2 = Nothing
            acSpecNar3 = Nothing
            Return True
        End If
        ' When Msg.Norrelor returns False, the order is left as it is and all three outputs are
        ' Nothing.
        If Not Msg.Norrelor("raspr-nar-sega", DaNe.Da, True) Then
            acSpecNar1 = Nothing
            acSpecNar2 = Nothing
            acSpecNar3 = Nothing
            Return True
        End If

        Dim acStaNar() As StaNaracki
        ' A forced back-order on a newly defined order moves every item to acSpecNar2 without any
        ' stock checks and leaves Stavki as an empty array.
        If Me.bVoForma.chForsBO.Checked AndAlso wMojNar.SostObj = SostDataObj.DefiniranNov Then
            'ne se proveruva nisto
            acSpecNar2 = wMojNar.Stavki
            wMojNar.Stavki = New StaNaracki() {}
            acSpecNar1 = Nothing
            acSpecNar3 = Nothing
            Return True
        End If

        Dim wbr As Integer = wMojNar.Stavki.Length
        Dim i, t1, t2, t3, t5 As Integer
        ' The arrays are sized for the worst case, one entry per item, and trimmed after the loop
        ' using the counters t1, t2, t3 and t5.
        ReDim acSpecNar1(wbr - 1)
        ReDim acSpecNar2(wbr - 1)
        ReDim acSpecNar3(wbr - 1)
        ReDim acStaNar(wbr - 1)

        Dim wSifKup As String = wMojNar.Sifra_oe
        Dim wSifZalOe2Pomosna As String = ""
        If Me.bVoForma.GrpZalNar2 <> "" Then
            wSifZalOe2Pomosna = Me.bVoForma.GrpZalNar2
        End If

        Dim wGrNarac As String = wMojNar.Sifra_GrNar.Trim
        Dim cKolicVoZal, cKolicRaspoloziva, aKolicOrder As Decimal
        Dim aKolicZal, aKolicBO As Decimal
        Dim wKolic As Decimal
        Dim wSifArt As String
        Dim rezTip As Integer ' pozitivno = rezerviran vo tabelata; 0 = ne postoi; 
        For i = 0 To wbr - 1
            wSifArt = wMojNar.Stavki(i).STSifra_Art
            wKolic = wMojNar.Stavki(i).STKolic
            If Not NajdiDispoZalihaKlas(wSifKup, wSifZalOe2Pomosna, wSifArt, wGrNarac, cKolicVoZal, cKolicRaspoloziva, rezTip) Then Return False

            ' Negative stock figures count as zero.
            If cKolicVoZal < 0 Then cKolicVoZal = 0
            If cKolicRaspoloziva < 0 Then cKolicRaspoloziva = 0

            If cKolicVoZal >= wKolic Then
                'nema deficit, nema order
                aKolicZal = wKolic
                aKolicOrder = 0
                aKolicBO = 0
            ElseIf cKolicRaspoloziva >= wKolic Then
                'nesto nema na zaliha, staviUnapred
                aKolicZal = 0 : aKolicOrder = wKolic
                aKolicBO = 0
            Else
                'ima deficit, zemi se sto ima i ostanatoto staviUnapred
                aKolicZal = cKolicVoZal
                aKolicOrder = wKolic - aKolicZal
                ' Example: wKolic 10, stock 4 and available 3 give 4 from stock, 6 to order,
                ' capped at 3, and 3 back-ordered. With rezTip -1 the back-order quantity is
                ' dropped to 0.
                If aKolicOrder > cKolicRaspoloziva Then
                    aKolicBO = aKolicOrder - cKolicRaspoloziva
                    If rezTip = -1 Then aKolicBO = 0
                    aKolicOrder = cKolicRaspoloziva
                Else
                    aKolicBO = 0
                End If
            End If

            If aKolicBO > 0 Then
                t1 += 1
                ' Each output entry is a copy of the item with only STKolic changed, so one item
                ' can appear in several arrays.
                acSpecNar2(t1 - 1) = wMojNar.Stavki(i) : acSpecNar2(t1 - 1).STKolic = aKolicBO
            End If
            '--za rezervirana kolic, stavi ja prvata pod 1, duri pozitivni 2, vo else site nepostoecki
            If aKolicZal > 0 Then
                If rezTip = 2 Then
                    t2 += 1
                    acSpecNar1(t2 - 1) = wMojNar.Stavki(i) : acSpecNar1(t2 - 1).STKolic = aKolicZal
                Else
                    t5 += 1
                    acStaNar(t5 - 1) = wMojNar.Stavki(i) : acStaNar(t5 - 1).STKolic = aKolicZal
                End If
            End If
            If aKolicOrder > 0 Then
                t3 += 1
                acSpecNar3(t3 - 1) = wMojNar.Stavki(i) : acSpecNar3(t3 - 1).STKolic = aKolicOrder
            End If
        Next

        ' ReDim to -1 yields an empty array when no entry went to that part.
        ReDim Preserve acSpecNar1(t2 - 1)
        ' Back-orders are returned only when chBO is checked. Otherwise acSpecNar2 is Nothing even
        ' though quantities were computed.
        If bVoForma.chBO.Checked Then
            ReDim Preserve acSpecNar2(t1 - 1)
        Else
            acSpecNar2 = Nothing
        End If
        ReDim Preserve acSpecNar3(t3 - 1)

        ReDim Preserve acStaNar(t5 - 1)
        wMojNar.Stavki = acStaNar

        Return True
    End Function

    ''' <summary>
    ''' Sets STRBr to 1, 2, 3 and so on in array order.
    ''' </summary>
    Private Sub RenumerirajSta(ByRef acStaNarac() As StaNaracki)
        If acStaNarac Is Nothing Then Exit Sub
        Dim i, wbr As Integer
        wbr = acStaNarac.Length

        For i = 0 To wbr - 1
            acStaNarac(i).STRBr = i + 1
        Next
    End Sub

    Public Sub OsveziOdLista()
        '21082003
        MojList.OsveziOdLista()
    End Sub

    ''' <summary>
    ''' For each listed article, writes stock not held by reservations into zalx and reserved
    ''' quantity into rezx. For example, 12 in stock with 5 reserved gives "7" and "5". Rows where
    ''' DajZalRez fails keep their previous values.
    ''' </summary>
    Public Sub NapolniRezKolic_PakNarSys()
        Dim acSta As StaNaracki
        Dim wGrNar As String = bVoForma.MojNar.Sifra_GrNar.Trim
        Dim i As Integer
        Dim SifUs As String
        For i = 1 To MojList.BrojNaRedici
            SifUs = MojList.Pole("sifra_art", i).Trim
            If SifUs = "" Then Continue For

            If UnvNarLogist.DajZalRez(bVoForma.MojNar.Sifra_Kup, bVoForma.MojNar.Sifra_oe, SifUs, bVoForma.MojNar.Sifra_Nar, "1", acSta, wGrNar, bVoForma.GrpZalNar1, bVoForma.GrpZalNar2) Then
                MojList.Stavi("zalx", i, (acSta.STKolicOdZal - acSta.StRealKolic).ToString("0.##"))
                MojList.Stavi("rezx", i, acSta.StRealKolic.ToString("0.##"))
            End If
        Next
    End Sub

    ''' <summary>
    ''' wTekCena selects the price source. 1, 2 and 3 select Dogcena, Malcena and Gotcena.
    ''' CeniFixKolku+1 uses the looked-up current price, CeniFixKolku+2 the invoice price, and
    ''' CeniFixKolku+3 the special price. The offset values are tested first, so they win if they
    ''' ever equal 1, 2 or 3.
    ''' </summary>
    Public Sub PostaviFixCeni(ByVal wTekCena As Integer)
        Dim i As Integer
        Dim wCena As Decimal
        Dim d As Boolean
        Dim SoDanok As String
        With Me.MojList
            For i = 1 To .BrojNaRedici
                Dim Gres As Greski
                Dim SifArt As String
                Dim wBazArt As New BazaArtikl
                SifArt = .Pole("sifra_art", i).Trim
                If SifArt = "" Then Continue For
                ' Rows whose article cannot be loaded keep their current price.
                If Not wBazArt.Podigni(SifArt, PodigniOpcii.Postoecki, Gres) Then Continue For

                d = True

                If wTekCena = TekParam.CeniFixKolku + 1 Then 'PovAsort
                    If Not UnvMater.NajdiCeniITar(bVoForma.MojNar.Sifra_oe, SifArt, wCena, "", 0, "", "", SoDanok) Then
                        ' A failed price lookup leaves the row's price unchanged.
                        d = False
                    End If
                ElseIf wTekCena = TekParam.CeniFixKolku + 3 Then 'SpecialData
                    wCena = wBazArt.Specena : SoDanok = TekParam.CenaSpeSoDanok

                ElseIf wTekCena = TekParam.CeniFixKolku + 2 Then 'FaktData
                    wCena = wBazArt.Fakturna : SoDanok = "N"

                ElseIf wTekCena = 1 Then
                    wCena = wBazArt.Dogcena : SoDanok = TekParam.Cena1SoDanok
                ElseIf wTekCena = 2 Then
                    wCena = wBazArt.Malcena : SoDanok = TekParam.Cena2SoDanok
                ElseIf wTekCena = 3 Then
                    wCena = wBazArt.Gotcena : SoDanok = TekParam.Cena3SoDanok
                End If

                If d Then
                    ' Prices are written with up to four decimals, for example 12.5 becomes
                    ' "12.5".
                    .Stavi("cena", i, wCena.ToString("0.####"))
                End If

            Next
            .OsveziOdLista()
        End With

    End Sub

    ''' <summary>
    ''' Returns False when any item has no status, and shows the message with their row numbers
    ''' joined by commas. For example, items 2 and 5 give "(2,5)". Nothing or an empty array passes.
    ''' </summary>
    Public Function ProveriStatusVoStavki(ByVal stavkNar() As StaNaracki) As Boolean
        If stavkNar Is Nothing Then Return True
        If stavkNar.Length <= 0 Then Return True
        Dim i As Integer = 0
        Dim daImadrugiAlOvaBkruz As Boolean = True
        Dim popIstiAl As String = ""
        For i = 0 To stavkNar.Length - 1
            If stavkNar(i).STSifra_KatStatus Is Nothing OrElse stavkNar(i).STSifra_KatStatus.Trim = "" Then
                daImadrugiAlOvaBkruz = False
                If popIstiAl = "" Then
                    popIstiAl = stavkNar(i).STRBr.ToString
                Else
                    popIstiAl &= "," & stavkNar(i).STRBr
                End If
            End If
        Next
        If Not daImadrugiAlOvaBkruz Then Msg.Por("mora-status", vbCrLf & resTek.GetString("m-mcrbr") & ":(" & popIstiAl & ")") : Return daImadrugiAlOvaBkruz
        Return True
    End Function

End Class
