' Edits one cash-book entry held in a BazaKasStav object, with its layout and behaviour set by
' TekParam and Zemi settings read when the form's fields are initialised. NacrtajEkran and
' DrugoLoad build the header fields, the closing grid lstStavki and, when KasStavDetal is "D", the
' account detail grid lstKSDetal. Each field's Validated handler writes its value into MojKasStav.
' The DodeliOdObj handler copies the object back into the fields and refills both grids. A changed
' customer, account or currency, or a sign change of the amount, reloads open items through
' DajStavki, and PresmZbirSt keeps the running close total in decVkIznStav. DrugoProveriAkc and
' ProveriStavki check the entry and hand the grid amounts back to the object; PecatiTekObjekt and
' PrasanjaPoPotvrdi handle printing and fiscal receipts.
Imports System.Data.SqlClient

Public Class MaskKasStav

    ''' <summary>
    ''' True while an editor of the closing grid (CtrlOk or IznZaZatv) has focus. Pole_Enter1 sets
    ''' it, and Pole_Enter and Pole_Enter2 clear it. MaskFinDok_KeyDown uses it to decide where F6
    ''' jumps, and MozePreviewNavig reads it together with bGridAktiven2.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' True while an editor of the detail grid lstKSDetal has focus. Only the three Pole_Enter
    ''' handlers change it.
    ''' </summary>
    Private bGridAktiven2 As Boolean = False
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' "D" adds txtTipBlag to the header as an extra field flagged DelOdKluc and moves the
    ''' receipt/payout field to the right. Together with currency mode it also widens the form by 15
    ''' and the grid by 20.
    ''' </summary>
    Private bKasStavSo4Kluca As String = TekParam.ZemiStr("KasStavSo4Kluca")
    Private TarVoTipKasa As String = TekParam.ZemiStr("tar_vo_tipkasa")
    ''' <summary>
    ''' Field initializers run in declaration order, so TarVoTipKasa has to stay above this Split.
    ''' The list holds the order codes for which the tariff field is enabled and fiscal receipts are
    ''' considered.
    ''' </summary>
    Public acTarVoTipKasa() As String = TarVoTipKasa.Split(","c)
    ''' <summary>
    ''' String.Split never returns Nothing, and for an empty string it returns one empty element, so
    ''' only the empty-string test turns the flag off when the setting is blank. A setting of
    ''' "10,20" gives two codes and True.
    ''' </summary>
    Public TarVoTipKasaIma As Boolean = CBool(IIf(TarVoTipKasa = "" OrElse acTarVoTipKasa Is Nothing OrElse UBound(acTarVoTipKasa) < 0, False, True))
    Public Ima0DDVVoKasa As String = TekParam.ZemiStr("Ima0DDVVoKasa")
    Private StaviPatVoDokKup As String = TekParam.ZemiStr("StaviPatVoDokKup")
    Public KomercOdKom As String = TekParam.ZemiStr("komerc_od_kom")
    Private SlozBlag As String = TekParam.ZemiStr("SlozBlag")
    ''' <summary>
    ''' Passed on to MojKasStav.DoBrojSleden in the constructor only when it is greater than zero.
    ''' Zero or a negative value leaves the object's own value untouched.
    ''' </summary>
    Private bDoBrojSleden As Integer = TekParam.ZemiInt("OgrBrojKasa")
    Private OrgVoTipKasa As String = TekParam.ZemiStr("org_vo_tipkasa")
    Private DozvTipNalKasa As String = TekParam.ZemiStr("dozv_tipnal_kasa")
    ''' <summary>
    ''' Allowed order codes. txtSifNal_Validated cancels the action when a typed code is not in this
    ''' list.
    ''' </summary>
    Public acDozvTipNalKasa() As String = DozvTipNalKasa.Split(","c)
    ''' <summary>
    ''' Same pattern as the tariff list: a blank setting gives False and switches the restriction
    ''' off, while "1,2" allows only those two codes.
    ''' </summary>
    Public DozvTipNalKasaIma As Boolean = CBool(IIf(DozvTipNalKasa = "" OrElse acDozvTipNalKasa Is Nothing OrElse UBound(acDozvTipNalKasa) < 0, False, True))
    ''' <summary>
    ''' "D" makes txtDatDok_Enter propose the order date Datum_Nal as the document date of a new
    ''' entry.
    ''' </summary>
    Private BlagDatNalPredl As String = TekParam.ZemiStr("blag_dat_nal_predl")
    ''' <summary>
    ''' Number of decimals used by Zaokr whenever a currency amount is multiplied by the rate to
    ''' fill txtIznDenZaDevDok.
    ''' </summary>
    Private bZaokrDevVoDen As Integer = TekParam.ZemiInt("zaokr_dev_vo_den")
    ''' <summary>
    ''' SrediKursFlex divides the entry currency's rate by the rate of this currency. DrugoLoad
    ''' replaces a blank value with "001".
    ''' </summary>
    Private SifOsnVal As String = TekParam.ZemiStr("sif_osn_val")
    Private ImaNacPlakVoBlag As String = TekParam.ZemiStr("ImaNacPlakVoBlag")
    Private DozvGrpKasa As String = TekParam.ZemiStr("DozvGrpKasa")
    ''' <summary>
    ''' Filled in DrugoLoad by splitting DozvGrpKasa. Its values are the choices offered by F12 in
    ''' txtKasaGrupa.
    ''' </summary>
    Private acDozvGrpKasa() As String
    ''' <summary>
    ''' These configuration texts are the defaults that txtDatDok_Enter writes into txtLice,
    ''' txtOpis, txtOpis2 and txtMesto of a new entry. The KP set is used when P_I is "P", and the
    ''' KI set otherwise.
    ''' </summary>
    Private BlagKPLice As String = ObjVoStr(Zemi.ZemiKonfig("BlagKPLice"))
    Private BlagKPNaSmetka As String = ObjVoStr(Zemi.ZemiKonfig("BlagKPNaSmetka"))
    Private BlagKPZa As String = ObjVoStr(Zemi.ZemiKonfig("BlagKPZa"))
    Private BlagKILice As String = ObjVoStr(Zemi.ZemiKonfig("BlagKILice"))
    Private BlagKINaSmetka As String = ObjVoStr(Zemi.ZemiKonfig("BlagKINaSmetka"))
    Private BlagKIZa As String = ObjVoStr(Zemi.ZemiKonfig("BlagKIZa"))
    Private BlagMesto As String = ObjVoStr(Zemi.ZemiKonfig("BlagMesto"))
    ''' <summary>
    ''' Default account codes written into txtKto by txtDatDok_Enter: the KP one for "P" entries and
    ''' the KI one for all others.
    ''' </summary>
    Private BlagKPKonto As String = TekParam.ZemiStr("BlagKPKonto")
    Private BlagKIKonto As String = TekParam.ZemiStr("BlagKIKonto")
    ''' <summary>
    ''' Written into txtSifOe of a new entry, and its name looked up, only when ObjVoInt of it is
    ''' above zero.
    ''' </summary>
    Private BlagDefOe As String = TekParam.ZemiStr("Blag_Def_Oe").Trim
    ''' <summary>
    ''' Used as the place of a new entry only when BlagMesto is blank.
    ''' </summary>
    Private BlagDefGrad As String = TekParam.ZemiStr("Blag_Def_Grad").Trim
    ''' <summary>
    ''' "D" makes txtSifKom_Validated copy the chosen customer's name into txtLice and then clear
    ''' the customer code, so the entry is stored without Sifra_Kup.
    ''' </summary>
    Private BlagKupVoLice As String = TekParam.ZemiStr("Blag_Kup_Vo_Lice").Trim
    ''' <summary>
    ''' "D" adds the order balance label next to the date. txtBrNal_Validated fills it and
    ''' DodeliOdObj clears it.
    ''' </summary>
    Private BlagSaldoPrik As String = TekParam.ZemiStr("Blag_Saldo_Prik").Trim
    Private lblSaldoBlag As New Label
    Private lbltxtSaldoBlag As New Label
    ''' <summary>
    ''' "D" makes txtDatDok_Enter pass the default account through CistoKtoSrediValid, so the object
    ''' receives it and its open items load at once.
    ''' </summary>
    Private ValiDefKtoBlag As String = TekParam.ZemiStr("Vali_Def_Kto_Blag").Trim
    Private lblSifNal As New Label
    Private lblImeNal As New Label
    Private lblPI As New Label
    Private lblBrDok As New Label
    Private lblPIOpis As New Label
    Private lblSifOe As New Label
    Private lblImeOe As New Label
    Private lblBrNal As New Label
    Private lblKto As New Label
    Private lblImeKto As New Label
    Private lblLice As New Label
    Private lblMesto As New Label
    Private lblKasaGrupa As New Label
    Private lblSifKom As New Label
    Private lblImeKom As New Label
    Private lblDatDok As New Label
    Private lblIznos As New Label
    Private lblOpis As New Label
    Private lblOpis2 As New Label
    Private lblTarGrupa As New Label
    Private lblTipBlag As New Label
    Private lblOpisTipBlag As New Label
    Private WithEvents txtTipBlag As New StrTextBox(3, "KE[KARFISFRIAUSOST", False, GreskaProv)
    Private WithEvents txtSifNal As New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)
    Private WithEvents txtSifOe As New TugaSifra("OrgEd", 3, lblImeOe, GreskaProv)
    Private WithEvents txtPI As New StrTextBox(1, "PI", False, GreskaProv)
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)
    Private WithEvents txtSifKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblTipN As New Label
    Private lblTipNal As New Label
    Private WithEvents txtBrDok As New NumTextBox(True)
    Private WithEvents txtBrNal As New NumTextBox(True)
    Private WithEvents txtLice As New StrTextBox(30, "", True, GreskaProv)
    Private WithEvents txtMesto As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtDatDok As New DatumTextBox
    Private WithEvents txtIznos As New NumTextBox
    Private WithEvents txtOpis As New StrTextBox(30, "", True, GreskaProv)
    Private WithEvents txtOpis2 As New StrTextBox(30, "", True, GreskaProv)
    Private WithEvents txtKasaGrupa As New StrTextBox(10, "", True, GreskaProv)
    ''' <summary>
    ''' Its text is translated to MojKasStav.POsn by BazaKasStav.TarVoPosn on validation, and back
    ''' by PosnVoTar in DodeliOdObj.
    ''' </summary>
    Private WithEvents txtTarGrupa As New StrTextBox(1, "120", True, GreskaProv)
    Private WithEvents chPecFisc As New OpstCheckBox
    Private lblSifDiv As New Label
    Private lblImeDiv As New Label
    Private WithEvents txtSifraDiv As New TugaSifra("Divizii", lblImeDiv, Nothing, True)
    Private lblSifNac As New Label
    Private lblImeNac As New Label
    Private WithEvents txtSifNac As New TugaSifra("NacPlak", lblImeNac, Nothing, True)
    Private lblSifPat As New Label
    Private lblImePat As New Label
    Private WithEvents txtSifPat As New TugaSifra("Patnici", lblImePat, Nothing, True)
    Private lblSifVal As New Label
    Private lblImeVal As New Label
    Private lblKurs As New Label
    Private WithEvents txtSifVal As New TugaSifra("KrsLista", 3, lblImeVal, GreskaProv)
    Private WithEvents txtKurs As New NumTextBox(HorizontalAlignment.Right, "+0")
    Private lblKursDef As New Label
    Private lblIznDen As New Label
    ''' <summary>
    ''' Amount converted by the rate. In currency mode with bDevZatvDen "D", closing totals and
    ''' checks use it instead of txtIznos. Editing it recomputes the rate in
    ''' txtIznDenZaDevDok_Validated.
    ''' </summary>
    Private WithEvents txtIznDenZaDevDok As New NumTextBox
    Private lblNeZatvZb As New Label
    Private lblNeZatvIzn As New Label
    Private grboxOsn As New GroupBox
    Private grboxDrPod As New GroupBox
    Private sPoraka As String = ""
    ''' <summary>
    ''' Sign multiplier for the entry amount. When it is negative, txtIznos_Validated forces the
    ''' amount negative and skips the reload of open items on a sign change. OdPocetok and
    ''' txtPI_Validated set it back to 1.
    ''' </summary>
    Private iZnak As Integer = 1
    ''' <summary>
    ''' Separate array made with Array.Copy in DodeliStavki from AnFinDok.StavkiZatv. ProveriStavki
    ''' writes the grid's close amounts into it and assigns it back to AnFinDok only when its checks
    ''' pass.
    ''' </summary>
    Private MojStavkiZatv() As FinZatv
    ''' <summary>
    ''' Running total of the grid's close amounts, with each amount's sign turned to match the entry
    ''' amount. PresmZbirSt recomputes it from the grid, and CtrlOk_KeyPress and ProveriStavki read
    ''' it.
    ''' </summary>
    Private decVkIznStav As Decimal
    ''' <summary>
    ''' Total captured at the end of DodeliStavki. PresVkIznStav adds a single amount to this base.
    ''' </summary>
    Private decPrethSost As Decimal
    ''' <summary>
    ''' Editors bound to the closing grid's columns. CtrlOk and IznZaZatv are the writable ones (see
    ''' DrugoLoad); the others display the open item's number, dates and amounts.
    ''' </summary>
    Private WithEvents CtrlOk As New OpstTextBox
    Private WithEvents BrDok As New OpstTextBox
    Private WithEvents DatDok As New OpstTextBox
    Private WithEvents IznDok As New OpstTextBox
    Private WithEvents IznNeZatv As New OpstTextBox
    Private WithEvents IznZaZatv As New NumTextBox(HorizontalAlignment.Right)
    Private DatDosp As New OpstTextBox
    Private lblZbirStavki As New Label
    Private bGledajStavki As Boolean = False
    Private WithEvents MeniKomint As New ContextMenu
    ''' <summary>
    ''' Last validated order code. txtSifNal_Enter puts it back into an empty field, so consecutive
    ''' entries keep the same order code. DrugoLoad starts it as "".
    ''' </summary>
    Private StNal As String
    ''' <summary>
    ''' Tag of the last header field validated, such as "komint", "konto", "lice", "dat", "izn",
    ''' "val", "div", "mesto" or "opis". When the closing grid has focus, F6 returns focus to the
    ''' matching field.
    ''' </summary>
    Private TekCtrl As String
    Private bSoF6 As Boolean
    ''' <summary>
    ''' "D" for currency mode, any other value for local mode. It is fixed in the constructor and
    ''' given to MojKasStav.Dali_Dev in OdPocetok and txtBrDok_Validated.
    ''' </summary>
    Private TekDaliDev As String
    Private bDaliDivizii As String = ""
    ''' <summary>
    ''' Rate forced by the order (Fors_Kurs), taken in DodeliOdObj. When it is nonzero,
    ''' SrediKursFlex uses it instead of looking a rate up. OdPocetok resets it to 0.
    ''' </summary>
    Private bForsKurs As Decimal = 0
    Private lblDDV1 As New Label
    Private lblDDV2 As New Label
    Private lblNeodanocen As New Label
    Private lblOsnovica As New Label
    Private lblOsn1 As New Label
    Private lblOsn2 As New Label
    Private lblND As New Label
    Private WithEvents txtDDV1 As New NumTextBox
    Private WithEvents txtDDV2 As New NumTextBox
    Private lblKtoOsnov As New Label
    Private lblImeKtoOsn As New Label
    Private WithEvents txtKtoOsnov As New TugaSifra("Anal", 10, lblImeKtoOsn, Nothing)
    ''' <summary>
    ''' Copied from MojKasStav.DevZatvDen. When it is "D" in currency mode, every closing total and
    ''' check uses txtIznDenZaDevDok instead of txtIznos. OdPocetok sets it to "", which counts as
    ''' not "D".
    ''' </summary>
    Private bDevZatvDen As String = "N"
    ''' <summary>
    ''' Detail-grid row to jump to. When it is above zero, VidiOdisNaLin moves to that row's iznos
    ''' column and clears it. Moving to a new row also clears it.
    ''' </summary>
    Private bImaDaOdisNaLin As Integer = 0
    ''' <summary>
    ''' "D" adds the account detail grid lstKSDetal to the right of the form and turns on the detail
    ''' checks in ProveriStavki.
    ''' </summary>
    Private KasStavDetal As String = TekParam.ZemiStr("KasStavDetal")
    Private txtImeAnal As New OpstTextBox
    Private WithEvents txtAnal As New TugaSifra("Anal", 10, txtImeAnal, Nothing)
    Private WithEvents txtDetIznos As New NumTextBox
    Private WithEvents txtDetOpis As New OpstTextBox
    Private blstDetalNapred As Boolean = False
    Private lblVkDetal As New Label
    Private lblOpisStkonta As New Label
    Private WithEvents lstStavki As NasLstEd
    Private WithEvents lstKSDetal As NasLstEd
    Private WithEvents MojKasStav As BazaKasStav

    ''' <summary>
    ''' MyBase.New receives the object and AktMoznost. Then the currency mode is resolved: a
    ''' "blag_koja" setting of "S" forces currency mode, "D" forces local mode, and any other value
    ''' keeps DaliDev. For example, DaliDev "N" with blag_koja "S" still gives TekDaliDev "D".
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaKasStav, ByVal AktMoznost As String, ByVal DaliDev As String)
        MyBase.New(LokObj, True, AktMoznost)

        TekDaliDev = DaliDev
        Select Case TekParam.ZemiStr("blag_koja")
            Case "S"
                TekDaliDev = "D"
            Case "D"
                TekDaliDev = "N"
        End Select
        bDaliDivizii = TekParam.ZemiStr("dalidivizii")
        InitializeComponent()

        ' The object is given Ima0DDV, KasStavSo4Kluca and, when set, DoBrojSleden from the form's
        ' settings, so later resets and loads carry them.
        MojKasStav = LokObj
        MojKasStav.Ima0DDV = Ima0DDVVoKasa
        MojKasStav.KasStavSo4Kluca = bKasStavSo4Kluca
        If bDoBrojSleden > 0 Then MojKasStav.DoBrojSleden = bDoBrojSleden
    End Sub

    ''' <summary>
    ''' Lays out two group boxes whose fields and positions depend on bKasStavSo4Kluca, TekDaliDev,
    ''' TarVoTipKasaIma, Ima0DDVVoKasa, SlozBlag, bDaliDivizii, OrgVoTipKasa and KasStavDetal. The
    ''' closing grid goes below them, with a height derived from the same settings, and the detail
    ''' grid goes to their right.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim ktip As New System.Windows.Forms.ToolTip()
        Dim fontTekNum As New Font(TekProm.fontTekNum, 10)
        Dim fontObicen As New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me
        Dim SirinaForma As Integer = 580
        ' With the extra key field and currency mode both on, the form is 595 wide instead of 580.
        If bKasStavSo4Kluca = "D" AndAlso TekDaliDev = "D" Then SirinaForma = 595
        OpstiPodatociForma("meni-findok", SirinaForma, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        ' With the extra key field, the order code, the type (with its own caption text) and the
        ' receipt/payout field share the first rows. Otherwise the order field takes the
        ' "m-tipblag" caption, and the receipt/payout field moves right only in currency mode.
        If bKasStavSo4Kluca = "D" Then
            DodPoleOpis("m-SifNal", 3, lblSifNal, txtSifNal, lblImeNal, 30)
            DodPoleOpis("m-tipblag", 3, lblTipBlag, txtTipBlag, lblOpisTipBlag, 14)
            lblOpisTipBlag.Text = "KE[,KAR,FIS,FRI,AUS,OST"

            DodPoleDesnoOpis("m-pi", 3, lblPI, txtPI, lblPIOpis, 10)
            lblPI.TextAlign = ContentAlignment.MiddleRight
            lblPIOpis.Text = resTek.GetStrRob("m-primiispl")
        Else
            DodPoleOpis("m-tipblag", 3, lblSifNal, txtSifNal, lblImeNal, 30)
            If TekDaliDev = "D" Then
                DodPoleDesno("m-kasaPI", 3, lblPI, txtPI)
            Else
                DodPole("m-kasaPI", 3, lblPI, txtPI)
            End If
        End If
        DodPole("m-brkasa", 6, lblBrDok, txtBrDok)
        DodPoleDesno("br-blag-izv", 6, lblBrNal, txtBrNal)
        ktip.SetToolTip(txtBrNal, "F11 za vnes na nov nalog")
        ZavrsiGroup(600)
        NovGroup(grboxDrPod)
        DodPole("m-datdok", 10, lblDatDok, txtDatDok)
        ' The balance is a bordered label, not an input. txtBrNal_Validated writes its value.
        If BlagSaldoPrik = "D" Then
            DodPoleDesno("saldo-blag", 10, lblSaldoBlag, lbltxtSaldoBlag)
            lbltxtSaldoBlag.Font = New Font(TekProm.fontTekNum, 11, FontStyle.Regular)
            lbltxtSaldoBlag.BorderStyle = BorderStyle.FixedSingle
        End If
        DodPole("m-lice", 25, lblLice, txtLice)

        DodPole("m-mesto", 25, lblMesto, txtMesto)
        If ImaNacPlakVoBlag = "D" Then DodPoleOpis("nacin-plak", 3, lblSifNac, txtSifNac, lblImeNac, 20)
        DodPole("m-iznos", 7, lblIznos, txtIznos)

        ' Currency mode puts the currency code to the right of the amount. Local mode puts the
        ' tariff field there instead when the order-code list is set. With Ima0DDVVoKasa "D" that
        ' field is squeezed left to leave room for the fiscal-print checkbox.
        If TekDaliDev = "D" Then
            DodPoleDesnoOpis("m-val", 3, lblSifVal, txtSifVal, lblImeVal, 10)
        Else
            If TarVoTipKasaIma Then
                DodPoleDesno("tar-1-2-0", 2, lblTarGrupa, txtTarGrupa)
                If Ima0DDVVoKasa = "D" Then
                    lblTarGrupa.Left = lblTarGrupa.Left - 40
                    lblTarGrupa.Width = lblTarGrupa.Width - 8
                    txtTarGrupa.Left = txtTarGrupa.Left - 52
                    DodPoleDesnoBezLbl(14, chPecFisc, lblIznos, 37)
                    chPecFisc.Text = resTek.GetStrRob("p-fisc")
                End If
            End If
        End If
        ' Rate and converted amount appear only in currency mode. SlozBlag "D" adds one more row
        ' with a base account and two tax amounts, which is why the grid grows by 35 for that
        ' setting.
        If TekDaliDev = "D" Then
            DodPoleOpis("m-kurs", 7, lblKurs, txtKurs, lblKursDef, 5)
            DodPoleDesno("m-iznos-osn", 7, lblIznDen, txtIznDenZaDevDok)

            If SlozBlag = "D" Then
                NadoluTekMe(1)
                DodPoleOpis("m-ktoosn", 5, lblKtoOsnov, txtKtoOsnov, lblImeKtoOsn, 6)
                DodPoleDesnoTxt2Lbl(1, 7, lblKtoOsnov, txtDDV1, lblDDV1, "m-danok1", lblOsn1)
                DodPoleDesnoTxt2Lbl(2, 7, lblKtoOsnov, txtDDV2, lblDDV2, "m-danok2", lblOsn2)
            End If
        End If

        ' Divisions and org units each shorten their description field from 25 to 17, to make room
        ' for their code on the right of the same row.
        If bDaliDivizii = "D" Then
            DodPole("m-nasmetka", 17, lblOpis, txtOpis)
            DodPoleDesnoOpis(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblSifDiv, txtSifraDiv, lblImeDiv, 30)
        Else
            DodPole("m-nasmetka", 25, lblOpis, txtOpis)
        End If
        If OrgVoTipKasa = "D" Then
            DodPole("m-za", 17, lblOpis2, txtOpis2)
            DodPoleDesnoOpis("m-oe", 3, lblSifOe, txtSifOe, lblImeOe, 30)
        Else
            DodPole("m-za", 25, lblOpis2, txtOpis2)
        End If
        DodPoleOpis("m-kto", 6, lblKto, txtKto, lblImeKto, 10)
        ' In currency mode the tariff field goes on the account row, because the slot beside the
        ' amount already holds the currency.
        If TekDaliDev = "D" AndAlso TarVoTipKasaIma Then DodPoleDesno("tar-1-2-0", 2, lblTarGrupa, txtTarGrupa)
        DodPoleOpis("komint", 6, lblSifKom, txtSifKom, lblImeKom, 20)
        DodPoleOpis("p-komerc", 3, lblSifPat, txtSifPat, lblImePat, 15)
        ' These two labels hold the closing caption and the remaining amount that PresmZbirSt
        ' computes. DrugoLoad later moves both next to txtOpis.
        DodPoleDesnoTxt(1, 10, lblSifPat, lblNeZatvZb)
        DodPole("Grupa", 10, lblKasaGrupa, txtKasaGrupa)
        DodPoleDesnoTxt(1, 8, lblOpis, lblNeZatvIzn)


        ' The detail total label is placed on the date row, 100 pixels to the right of the date
        ' field.
        If KasStavDetal = "D" Then
            With lblVkDetal
                .Top = txtDatDok.Top
                .Left = txtDatDok.Left + txtDatDok.Width + 100
                .Width = 80
            End With
            grboxDrPod.Controls.Add(lblVkDetal)
        End If
        ZavrsiGroup(600)

        NovBezGroup()

        txtSifNal.DelOdKluc = True
        txtPI.DelOdKluc = True
        txtBrDok.DelOdKluc = True
        If bKasStavSo4Kluca = "D" Then txtTipBlag.DelOdKluc = True

        ' Grid height starts at 395 and grows with extra header rows: 20 for the payment method,
        ' 20 for the key type field in currency mode and 35 for the SlozBlag row. With all three
        ' on, the height is 470.
        Dim VisGrid As Integer = 395
        If ImaNacPlakVoBlag = "D" Then VisGrid = VisGrid + 20
        If bKasStavSo4Kluca = "D" AndAlso TekDaliDev = "D" Then VisGrid = VisGrid + 20
        If SlozBlag = "D" Then VisGrid = VisGrid + 35

        ' The editor controls used by the grid are added to the form separately below, as siblings
        ' of the grid itself.
        lstStavki = New NasLstEd(resTek.GetStrRob("m-stavzazatv"), 5, VisGrid, 640, 114, Nothing, True, fontTekNum, fontObicen)
        With lstStavki

            .PocniCrtanje()

            ' Only the ok and iznzazatv columns pass False as the fifth argument, matching the two
            ' editors that DrugoLoad makes writable. IznZaZatvProv is attached as the check for
            ' the close amount.
            .DodajKolona("ok", "", CtrlOk, 20, False, Nothing)
            .DodajKolona("brdok", resTek.GetStrRob("m-brdok"), BrDok, 130, True, Nothing)
            .DodajKolona("datum", resTek.GetStrRob("datum"), DatDok, 70, True, Nothing)
            .DodajKolona("dosp", resTek.GetStrRob("m-datdosp"), DatDosp, 70, True, Nothing)
            .DodajKolona("izndok", resTek.GetStrRob("m-iznos"), IznDok, 90, True, Nothing)
            .DodajKolona("nezatv", resTek.GetStrRob("m-nezatvizn"), IznNeZatv, 100, True, Nothing)
            .DodajKolona("iznzazatv", resTek.GetStrRob("m-iznzazatv"), IznZaZatv, 100, False, AddressOf IznZaZatvProv)


            .DodajRedica()
            .ZavrsiCrtanje()
            ' Every row change recalculates the closing total through OdiVoNovRed. The Enter
            ' handlers are registered before Pocni starts the grid.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()
        End With

        ' One character is enough for the "+" or blank marker that CtrlOk_KeyPress writes.
        CtrlOk.MaxLength = 1

        Me.Controls.AddRange(New Control() {lstStavki, CtrlOk, BrDok, DatDok, DatDosp, IznDok, IznNeZatv, IznZaZatv})

        If KasStavDetal = "D" Then
            ' The detail grid starts right of grboxDrPod and 30 pixels below its top. It stays
            ' outside the initial form width until DrugoLoad adds 665.
            lstKSDetal = New NasLstEd("det", grboxDrPod.Left + grboxDrPod.Width + 5, grboxDrPod.Top + 30, 630, 114, Nothing, True, fontTekNum, fontObicen)

            With lstKSDetal
                .MozeBrisenjeRed = True
                .PocniCrtanje()
                .SpecFontKoloni = True
                txtAnal.MozePageUpDown = False
                ' Account codes entered in the detail grid pass through txtAnal_Izlez. The name
                ' column is read-only.
                .DodajKolona("anal", resTek.GetStrRob("konto"), txtAnal, 75, False, AddressOf txtAnal_Izlez)
                .DodajKolona("imeanal", resTek.GetStrRob("Ime"), txtImeAnal, 200, True, Nothing)
                .DodajKolona("iznos", resTek.GetStrRob("m-iznos"), txtDetIznos, 75, False, Nothing)
                .DodajKolona("opis", resTek.GetStrRob("m-opis"), txtDetOpis, 220, False, Nothing)
                .DodajRedica()
                .ZavrsiCrtanje()
                .PostaviCallBackRutini(AddressOf OdiVoNovRed2)
                DodajHandleri2()
                .Pocni()
            End With
            Me.Controls.AddRange(New Control() {lstKSDetal, txtAnal, txtImeAnal, txtDetIznos, txtDetOpis})

            blstDetalNapred = False


            With lblOpisStkonta
                .Left = lstKSDetal.Left
                .Top = lstKSDetal.Top - 25
                .Width = 150
                .Text = resTek.GetStrRob("iznpokonta")
            End With
            Me.Controls.AddRange(New Control() {lblOpisStkonta})
        End If


    End Sub

    ''' <summary>
    ''' Header fields clear both grid flags when entered, and the two closing-grid editors set
    ''' bGridAktiven. Controls not listed here, such as txtKtoOsnov, txtDDV1, txtDDV2 and chPecFisc,
    ''' leave the flags unchanged.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifNal.Enter, AddressOf Pole_Enter
        AddHandler txtPI.Enter, AddressOf Pole_Enter
        AddHandler txtBrDok.Enter, AddressOf Pole_Enter
        AddHandler txtDatDok.Enter, AddressOf Pole_Enter
        AddHandler txtBrNal.Enter, AddressOf Pole_Enter
        AddHandler txtSifKom.Enter, AddressOf Pole_Enter
        AddHandler txtLice.Enter, AddressOf Pole_Enter
        AddHandler txtMesto.Enter, AddressOf Pole_Enter
        AddHandler txtOpis.Enter, AddressOf Pole_Enter
        AddHandler txtOpis2.Enter, AddressOf Pole_Enter
        AddHandler txtIznos.Enter, AddressOf Pole_Enter
        AddHandler txtTarGrupa.Enter, AddressOf Pole_Enter
        AddHandler txtKasaGrupa.Enter, AddressOf Pole_Enter
        AddHandler txtKto.Enter, AddressOf Pole_Enter
        AddHandler txtSifOe.Enter, AddressOf Pole_Enter
        AddHandler txtSifraDiv.Enter, AddressOf Pole_Enter

        AddHandler txtSifNac.Enter, AddressOf Pole_Enter
        AddHandler txtTipBlag.Enter, AddressOf Pole_Enter

        AddHandler txtSifPat.Enter, AddressOf Pole_Enter
        AddHandler txtKurs.Enter, AddressOf Pole_Enter
        AddHandler txtIznDenZaDevDok.Enter, AddressOf Pole_Enter
        AddHandler txtSifVal.Enter, AddressOf Pole_Enter
        AddHandler CtrlOk.Enter, AddressOf Pole_Enter1
        AddHandler IznZaZatv.Enter, AddressOf Pole_Enter1

    End Sub
    ''' <summary>
    ''' The detail grid's three editors mark that grid as active instead.
    ''' </summary>
    Private Sub DodajHandleri2()
        AddHandler txtAnal.Enter, AddressOf Pole_Enter2
        AddHandler txtDetIznos.Enter, AddressOf Pole_Enter2
        AddHandler txtDetOpis.Enter, AddressOf Pole_Enter2
    End Sub

    ''' <summary>
    ''' Navigation and review buttons are turned off for this form.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Preview navigation is offered only while focus is outside both grids.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        Return Not (bGridAktiven OrElse bGridAktiven2)
    End Function
    ''' <summary>
    ''' Fixed form height of 625, regardless of the settings that change the grid height.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 625
    End Function

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridAktiven2 = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
        bGridAktiven2 = False
    End Sub
    Private Sub Pole_Enter2(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridAktiven2 = True
    End Sub


    ''' <summary>
    ''' Row-change callback of the closing grid. It recalculates the total and always allows the
    ''' move by returning True.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        PresmZbirSt()
        Return True
    End Function
    ''' <summary>
    ''' Row-change callback of the detail grid. It recalculates the detail total and always allows
    ''' the move.
    ''' </summary>
    Private Function OdiVoNovRed2(ByVal OdRed As Integer) As Boolean
        PresmZbirStDetal()
        Return True
    End Function

    ''' <summary>
    ''' Sums the iznos column over every detail row into lblVkDetal, the value that ProveriStavki2
    ''' later compares with the entry amount. Rows of 100 and 50.50 show 150.50.
    ''' </summary>
    Private Sub PresmZbirStDetal()
        Dim vkIznos As Decimal = TxtVoDec(txtIznos.Text)
        Dim vkStav As Decimal
        Dim brojRedici As Integer = lstKSDetal.BrojNaRedici
        Dim Sostojba As Decimal = 0
        If TekDaliDev = "D" AndAlso bDevZatvDen = "D" Then vkIznos = TxtVoDec(txtIznDenZaDevDok.Text)
        vkStav = 0
        For I As Integer = 1 To brojRedici
            vkStav += TxtVoDec(lstKSDetal.Pole("iznos", I))
        Next

        lblVkDetal.Text = vkStav.ToString
    End Sub
    ''' <summary>
    ''' Adds up each row's close amount with its sign turned to match the entry amount, stores the
    ''' sum in decVkIznStav, and shows the entry amount minus that sum in lblNeZatvIzn. For example,
    ''' with an entry of 100 and rows of -30 and 20, the -30 becomes 30, the total is 50 and the
    ''' remainder is 50. In currency mode with bDevZatvDen "D", the converted amount replaces the
    ''' entry amount.
    ''' </summary>
    Private Sub PresmZbirSt()
        Dim vkIznos As Decimal = TxtVoDec(txtIznos.Text)
        Dim vkStav As Decimal
        Dim brojRedici As Integer = lstStavki.BrojNaRedici
        If TekDaliDev = "D" AndAlso bDevZatvDen = "D" Then vkIznos = TxtVoDec(txtIznDenZaDevDok.Text)
        vkStav = 0
        Dim dec As Decimal
        For I As Integer = 1 To brojRedici

            dec = TxtVoDec(lstStavki.Pole("iznzazatv", I))
            ' A zero on either side matches neither condition, so the amount is added unchanged.
            If (dec < 0 And vkIznos > 0) Or (dec > 0 And vkIznos < 0) Then
                vkStav += (dec * -1)
            Else
                vkStav += dec
            End If


        Next
        decVkIznStav = vkStav

        lblNeZatvIzn.Text = (vkIznos - vkStav).ToString
    End Sub


    ''' <summary>
    ''' Runs after layout. It adjusts positions that depend on settings, attaches the customer
    ''' context menu, hides the currency controls in local mode and splits the allowed group list.
    ''' Focus starts on the order code.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        If SifOsnVal = "" Then SifOsnVal = "001"
        Me.ActiveControl = txtSifNal
        ' In currency mode the order-number and receipt/payout captions shift 20 pixels left, and
        ' the latter widens by 20.
        If TekDaliDev = "D" Then
            lblBrNal.Left = lblBrNal.Left - 20
            lblPI.Left = lblPI.Left - 20
            lblPI.Width = lblPI.Width + 20
        End If

        ' Both the caption and the remainder label are aligned 15 pixels right of txtOpis.
        lblNeZatvZb.Left = txtOpis.Left + txtOpis.Width + 15
        lblNeZatvZb.Text = resTek.GetStrRob("m-iznzazatv")
        lblNeZatvIzn.Left = txtOpis.Left + txtOpis.Width + 15
        lblNeZatvIzn.Font = New Font(TekProm.fontTekNum, 9)
        If OrgVoTipKasa = "D" Then
            lblSifOe.Width = lblSifOe.Width - 60
            lblSifOe.Left = lblSifOe.Left + 50
        End If
        If bDaliDivizii = "D" Then
            lblSifDiv.Width = lblSifDiv.Width - 60
            lblSifDiv.Left = lblSifDiv.Left + 50
        End If

        ' Makes the two closing-grid editors writable; the remaining grid columns keep their
        ' read-only setting.
        CtrlOk.MozeReadOnly = False
        IznZaZatv.MozeReadOnly = False

        SrediDesnoMeniKomint()
        StNal = ""

        If TekDaliDev <> "D" Then
            lblKurs.Visible = False
            txtKurs.Visible = False
            lblSifVal.Visible = False
            txtSifVal.Visible = False
            lblImeVal.Visible = False
            txtIznDenZaDevDok.Visible = False
            lblIznDen.Visible = False
        End If

        ' Split on a blank setting gives one empty element, so acDozvGrpKasa is not Nothing after
        ' this line.
        acDozvGrpKasa = DozvGrpKasa.Split(CType(",", Char))

        ' In the SlozBlag layout, the tax fields and their captions shift 80 pixels right and are
        ' brought in front of controls they overlap. The lblOsn1 and lblOsn2 captions stay hidden
        ' in every layout.
        If SlozBlag = "D" Then
            txtDDV1.Left = txtDDV1.Left + 80
            lblDDV1.Left = lblDDV1.Left + 80
            lblOsn1.Left = lblOsn1.Left + 80
            txtDDV2.Left = txtDDV2.Left + 80
            lblDDV2.Left = lblDDV2.Left + 80
            lblOsn2.Left = lblOsn2.Left + 80
            txtDDV1.BringToFront()
            lblDDV1.BringToFront()
            txtDDV2.BringToFront()
            lblDDV2.BringToFront()


        End If

        lblOsn1.Visible = False
        lblOsn2.Visible = False

        grboxDrPod.Top = grboxDrPod.Top - 15
        txtDetOpis.Font = New Font(TekProm.fontTek, 10)
        txtImeAnal.Font = New Font(TekProm.fontTek, 10)

        ' Widening by 665 brings into view the detail grid placed to the right in NacrtajEkran.
        If KasStavDetal = "D" Then Me.Width = Me.Width + 665
    End Sub

    ''' <summary>
    ''' The right-click menu on the customer field opens the card of the code in txtSifKom, either
    ''' as customer or as supplier.
    ''' </summary>
    Private Sub SrediDesnoMeniKomint()
        With MeniKomint.MenuItems
            .Add(New System.Windows.Forms.MenuItem(resTek.GetStrRob("p-kart") & " " & resTek.GetStrRob("m-kupuvac"), New System.EventHandler(AddressOf KartKup)))
            .Add(New System.Windows.Forms.MenuItem(resTek.GetStrRob("p-kart") & " " & resTek.GetStrRob("m-dobavuvac"), New System.EventHandler(AddressOf KartDob)))
        End With
        txtSifKom.ContextMenu = MeniKomint
    End Sub

    ''' <summary>
    ''' Both handlers call KartIOS with "E", the trimmed customer code and the KupuvacDobavuvac
    ''' value of the menu item, ordered by document date with no grouping. Every other filter is
    ''' empty or DaNe.Ne.
    ''' </summary>
    Private Sub KartKup(ByVal sender As System.Object, ByVal e As System.EventArgs)
        KartIOS("E", txtSifKom.Text.Trim, "", "", DaNe.Ne, KupuvacDobavuvac.Kupuvac, "", "", "", "", DaNe.Ne, "", _
       Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub

    Private Sub KartDob(ByVal sender As System.Object, ByVal e As System.EventArgs)
        KartIOS("E", txtSifKom.Text.Trim, "", "", DaNe.Ne, KupuvacDobavuvac.Dobavuvac, "", "", "", "", DaNe.Ne, "", _
         Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub

    ''' <summary>
    ''' Resets the entry. The object is reset first, and its values are pushed into the fields by
    ''' calling the DodeliOdObj handler directly, which also refills the grids. The assignments
    ''' after that call overwrite what the handler set; for example, bDevZatvDen ends as "" whatever
    ''' the object holds.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        bForsKurs = 0
        MojKasStav.Odnovo()
        chPecFisc.Checked = False
        ' Set again after Odnovo, so the fresh object carries the form's setting and currency
        ' mode.
        MojKasStav.StaviPatVoDokKup = StaviPatVoDokKup
        MojKasStav.Dali_Dev = TekDaliDev ' vo tekot meher dali e devizna blagajna ili ne
        MojKasStav_DodeliOdObj(lblImeKom.Text, lblImeKto.Text, "")
        If txtSifNal.Visible And txtSifNal.Enabled Then Me.ActiveControl = txtSifNal
        iZnak = 1
        lblNeZatvIzn.Text = ""
        PrethIznDok = 0
        TekCtrl = ""
        bDevZatvDen = ""
        lblVkDetal.Text = ""

    End Sub

    ''' <summary>
    ''' Copies the fields of MojKasStav into the controls and refills the grids. It then cancels the
    ''' action for entries that may not be changed and applies order defaults. The order defaults
    ''' come last, so they override the values copied above.
    ''' </summary>
    Private Sub MojKasStav_DodeliOdObj(ByVal ImeKom As String, ByVal ImeKto As String, ByVal ImeVal As String) Handles MojKasStav.DodeliOdObj
        With MojKasStav
            txtSifNal.Text = .Sifra_Nal
            txtPI.Text = .P_I
            txtBrDok.Text = .Broj_dok
            txtTipBlag.Text = .TipBlag
            txtBrNal.Text = .Broj_Nal.ToString
            txtKto.Text = .Kto.Trim
            txtKasaGrupa.Text = .KasaGrupa
            txtSifKom.Text = .Sifra_Kup
            txtLice.Text = .Lice
            txtMesto.Text = .SMesto
            txtOpis.Text = .Opis
            txtOpis2.Text = .Opis2
            txtDatDok.Value = .Datum_Dok
            txtKurs.Text = .Kurs
            txtSifVal.Text = .KojaVal
            txtSifOe.Text = .Sifra_Oe_Opc
            txtSifraDiv.Text = .Sifra_Div
            txtSifNac.Text = .Sifra_Nac
            txtSifPat.Text = .Sifra_Pat
            bDevZatvDen = .DevZatvDen
            txtTarGrupa.Text = BazaKasStav.PosnVoTar(.POsn)
            Dim Dolzi As Decimal = .Dolzi
            Dim Pobaruva As Decimal = .Pobaruva
            Dim Dev_Dolzi As Decimal = .Dev_Dolzi
            Dim Dev_pobaruva As Decimal = .Dev_Pobaruva
            ' Shows whichever side is nonzero: Dolzi 0 with Pobaruva 250 shows 250. In currency
            ' mode the currency side goes to txtIznos and the matching local side to
            ' txtIznDenZaDevDok.
            If TekDaliDev <> "D" Then
                If Dolzi <> 0 Then txtIznos.Text = Dolzi.ToString Else txtIznos.Text = Pobaruva.ToString
            Else
                If Dev_Dolzi <> 0 Then
                    txtIznos.Text = Dev_Dolzi.ToString
                    txtIznDenZaDevDok.Text = Dolzi.ToString
                Else
                    txtIznos.Text = Dev_pobaruva.ToString
                    txtIznDenZaDevDok.Text = Pobaruva.ToString
                End If
            End If
            lblImeKom.Text = ImeKom
            lblImeKto.Text = ImeKto
            If TekDaliDev = "D" AndAlso SlozBlag = "D" Then
                txtDDV1.Text = ObjVoStr(.DDV1)
                txtDDV2.Text = ObjVoStr(.DDV2)
                txtKtoOsnov.Text = .KtoOsnov.Trim
            End If
        End With
        '----- NAPOLNUVANJE NA GRID-OT -----

        DodeliStavki()
        ' The detail grid is filled only in the detail layout, because lstKSDetal is created only
        ' then.
        If KasStavDetal = "D" Then DodeliStavki2()

        ' An entry linked to a material document (DokrId nonzero) brings up a message and the
        ' action is cancelled.
        If MojKasStav.DokrId <> 0 Then
            Dim sPor As String = "Uplatata poteknuva od materijalen dokument i ovde ne moze da se menuva"
            MsgBox(sPor)
            Ponisti_Akc(True)
        End If

        ' For a posted entry with fakt_od_kasa_AM "D", the action is cancelled outright. Otherwise
        ' Norrelor asks with DaNe.Ne, and a False answer cancels.
        If MojKasStav.Proknizen = "D" Then
            If TekParam.ZemiStr("fakt_od_kasa_AM") = "D" Then
                Kazi("proknizenkstav")
                Ponisti_Akc(True)
            Else
                If Not Norrelor("proknizen-dok", DaNe.Ne) Then
                    Ponisti_Akc(True)
                End If
            End If
        End If

        ' For an entry read from the database, the object's account is synced to the trimmed
        ' field, the org unit becomes read-only and the order is loaded. If that order has
        ' Sts_kniz "D", "ZatvNal" is shown and the action is cancelled.
        If MojKasStav.SostObj = SostDataObj.DefiniranOdBaza Then
            MojKasStav.Kto = txtKto.Text.Trim
            If OrgVoTipKasa = "D" Then txtSifOe.ReadOnly = True

            Dim TekNal As New BazaNalozi
            Dim tekGr As Greski
            If TekNal.Podigni(MojKasStav.Sifra_Nal, MojKasStav.Broj_Nal, PodigniOpcii.Postoecki, tekGr) Then
                If TekNal.Sts_kniz = "D" Then
                    Por("ZatvNal")
                    Ponisti_Akc(True)
                End If
            End If
        Else
            If OrgVoTipKasa = "D" Then txtSifOe.ReadOnly = False
        End If
        With MojKasStav
            ' Order defaults apply only when an order code is set. A fixed currency (SimeVal_Blag)
            ' is filled in, validated (which may reload open items) and locked. A default account
            ' is applied to new entries only. The forced rate goes to bForsKurs, and
            ' Dozv_Kurs_Blag "N" fills the rate and locks both rate and converted amount.
            If .SostObj = SostDataObj.DefiniranNov OrElse .SostObj = SostDataObj.DefiniranOdBaza Then
                If .Sifra_Nal <> "" Then
                    If .SimeVal_Blag <> "" Then
                        txtSifVal.Text = .SimeVal_Blag
                        CistoValSrediValid()
                        txtSifVal.Enabled = False
                    End If
                    If .Kto_Anal_Def_Blag <> "" AndAlso .SostObj = SostDataObj.DefiniranNov Then
                        txtKto.Text = .Kto_Anal_Def_Blag
                        CistoKtoSrediValid()
                    End If
                    bForsKurs = .Fors_Kurs
                    If .Dozv_Kurs_Blag = "N" Then
                        SrediKursFlex()
                        txtKurs.Enabled = False
                        txtIznDenZaDevDok.Enabled = False
                    End If
                End If
            End If
            ' The balance is cleared here and shown again once the order number is validated.
            If BlagSaldoPrik = "D" Then lbltxtSaldoBlag.Text = ""
        End With

    End Sub

    ''' <summary>
    ''' Copies the open items from AnFinDok into MojStavkiZatv and rebuilds the closing grid. Only
    ''' items with a non-empty Sifra_OE get a row. Each row shows "+" when a close amount is already
    ''' set, followed by the document text, date, due date, amount, open amount and close amount. An
    ''' empty row is appended, the total is recomputed and the result is kept in decPrethSost.
    ''' </summary>
    Private Sub DodeliStavki()
        Dim bSec As Boolean = False
        Dim brnez As Integer = 0
        Dim dokument As String
        Dim i As Integer
        Dim ima As Integer
        decVkIznStav = 0
        With MojKasStav.AnFinDok
            ' No items gives ima -1, so the loop below adds nothing and the grid holds only the
            ' empty row.
            If .StavkiZatv Is Nothing Then
                MojStavkiZatv = Nothing
                ima = -1
            Else
                ima = UBound(.StavkiZatv)
                ReDim MojStavkiZatv(ima)
                System.Array.Copy(.StavkiZatv, MojStavkiZatv, ima + 1)
            End If
        End With
        '----- NAPOLNUVANJE NA GRID-OT -----

        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()
        Dim redica As String()
        Dim Stav As String
        For i = 0 To ima
            If MojStavkiZatv(i).Sifra_OE <> "" Then
                If MojStavkiZatv(i).IznZaZatv <> 0 Then
                    Stav = "+"
                Else
                    Stav = " "
                End If
                Dim j As Integer = i
                ' Document text is the external number, three spaces and the UnvFormat.OeDokBroj
                ' form of org unit, document code and number in parentheses.
                dokument = String.Concat(MojStavkiZatv(j).EkstBrDok, "   ", "(", UnvFormat.OeDokBroj(MojStavkiZatv(j).Sifra_OE, MojStavkiZatv(j).Sifra_Dok, MojStavkiZatv(j).Broj_Dok.ToString), ")")

                ' Due date is Datum plus Rok days, and both dates print as dd/MM/yy. A Rok of 30
                ' gives the date thirty days after the document date.
                redica = New String() {Stav, dokument.Trim, Format(MojStavkiZatv(i).Datum, "dd/MM/yy").ToString, _
                                        Format(DateAdd(DateInterval.Day, MojStavkiZatv(i).Rok, MojStavkiZatv(i).Datum), "dd/MM/yy").ToString, _
                                         MojStavkiZatv(i).IznDok.ToString, MojStavkiZatv(i).NezatvIzn.ToString, MojStavkiZatv(i).IznZaZatv.ToString}
                lstStavki.DodajRedica(redica)
            End If
        Next i
        'dodavanje na prazna redica na krajot
        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()
        ' decVkIznStav was reset to 0 above, so this first remainder is the full amount.
        ' PresmZbirSt right after replaces it with the real grid total.
        If TekDaliDev = "D" AndAlso bDevZatvDen = "D" Then
            lblNeZatvIzn.Text = (TxtVoDec(txtIznDenZaDevDok.Text) - decVkIznStav).ToString
        Else
            lblNeZatvIzn.Text = (TxtVoDec(txtIznos.Text) - decVkIznStav).ToString
        End If
        PresmZbirSt()
        decPrethSost = decVkIznStav
    End Sub
    ''' <summary>
    ''' Rebuilds the detail grid from MojKasStav.StavkiKSDetal, one row per element with account,
    ''' name, amount and description. It then appends an empty row and recomputes the detail total.
    ''' A Nothing list leaves just the empty row.
    ''' </summary>
    Private Sub DodeliStavki2()

        Dim j, ima As Integer
        ima = -1
        lstKSDetal.PocniCrtanje()
        lstKSDetal.BrisiLista()

        If MojKasStav.StavkiKSDetal IsNot Nothing Then

            ima = UBound(MojKasStav.StavkiKSDetal)
            Dim redica As String()
            For j = 0 To ima
                redica = New String() {MojKasStav.StavkiKSDetal(j).Kto_Anal, MojKasStav.StavkiKSDetal(j).ImeAnal, _
                                        MojKasStav.StavkiKSDetal(j).Iznos.ToString, MojKasStav.StavkiKSDetal(j).Opis}
                lstKSDetal.DodajRedica(redica)
            Next

        End If

        lstKSDetal.DodajRedica()
        lstKSDetal.ZavrsiCrtanjeBezFokus()
        lstKSDetal.PocniBezFokus()
        PresmZbirStDetal()

    End Sub

    ''' <summary>
    ''' Shows or hides all seven currency controls together, the same set that DrugoLoad hides in
    ''' local mode.
    ''' </summary>
    Private Sub PostDevizni1(ByVal DaliDev As Boolean)
        If DaliDev Then
            lblKurs.Visible = True
            txtKurs.Visible = True
            lblSifVal.Visible = True
            txtSifVal.Visible = True
            lblImeVal.Visible = True
            txtIznDenZaDevDok.Visible = True
            lblIznDen.Visible = True
        Else
            lblKurs.Visible = False
            txtKurs.Visible = False
            lblSifVal.Visible = False
            txtSifVal.Visible = False
            lblImeVal.Visible = False
            txtIznDenZaDevDok.Visible = False
            lblIznDen.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Checks made before the entry is accepted. The first failing check shows its message and
    ''' returns False. The order is: the org unit when required; the currency code and a nonzero
    ''' converted amount in currency mode; the account's currency flag against the mode; then the
    ''' grids through ProveriStavki.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        If OrgVoTipKasa = "D" AndAlso MojKasStav.Sifra_Oe_Opc = "" Then
            MsgBox("Ne e vnesena org.edinica")
            Return (False)
        End If

        If TekDaliDev = "D" Then
            If txtSifVal.Text = "" Then
                Por("VnValuta")
                Return (False)
            End If
            Dim Privr As Decimal = TxtVoDec(txtIznDenZaDevDok.Text)
            If Privr = 0 Then
                Por("VnDenIzn")
                Return (False)
            End If
        End If

        ' A code that BazaAnal cannot load skips the currency-flag comparison.
        If txtKto.Text <> "" Then
            Dim AnalKarti As New BazaAnal
            If AnalKarti.Podigni(txtKto.Text, PodigniOpcii.Postoecki, Nothing) Then
                If TekDaliDev = "D" AndAlso AnalKarti.DaliDev <> "D" Then
                    ' A currency entry may go to a denar account: the message only warns, and the
                    ' checks below still run.
                    Por("VnDevKto")
                ElseIf TekDaliDev <> "D" AndAlso AnalKarti.DaliDev = "D" Then
                    Por("VnDenKto")
                    Return (False)
                End If
            End If
        End If


        Return ProveriStavki()

    End Function

    ''' <summary>
    ''' In the detail layout, the detail grid is checked first. Then each grid row's close amount is
    ''' copied into MojStavkiZatv (grid row i+1 to element i), the total is recomputed, and the
    ''' entry is rejected when the total's absolute value exceeds the amount's. For example, an
    ''' entry of 100 with 120 to close is rejected with "neokiznzatv" on the status bar. Only after
    ''' that is the array assigned back to AnFinDok.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        If KasStavDetal = "D" Then

            If ProveriStavki2() = False Then Return False
            ' Detail rows and a customer code together are rejected with "komintIstavki".
            If MojKasStav.StavkiKSDetal IsNot Nothing _
            AndAlso UBound(MojKasStav.StavkiKSDetal) >= 0 _
            AndAlso txtSifKom.Text <> "" Then
                Por("komintIstavki")
                Return (False)
            End If
        End If

        ' With no open items there is nothing to check or copy.
        If Me.MojStavkiZatv Is Nothing Then Return (True)
        Dim i As Integer
        Dim ima As Integer = UBound(MojStavkiZatv)
        For i = 0 To ima
            MojStavkiZatv(i).IznZaZatv = TxtVoDec(lstStavki.Pole("iznzazatv", i + 1))
        Next i
        PresmZbirSt()
        Dim pomdec As Decimal
        pomdec = TxtVoDec(txtIznos.Text)
        If TekDaliDev = "D" AndAlso bDevZatvDen = "D" Then pomdec = TxtVoDec(txtIznDenZaDevDok.Text)
        If Math.Abs(decVkIznStav) > Math.Abs(pomdec) Then
            oForm.staPrv.Panels(0).Text = resTek.GetStrRob("neokiznzatv")
            Return (False)
        End If

        MojKasStav.AnFinDok.StavkiZatv = MojStavkiZatv
        Return (True)
    End Function

    ''' <summary>
    ''' Rebuilds StavkiKSDetal from the detail grid, keeping rows with a non-blank account and a
    ''' nonzero amount, numbered 1, 2, 3 in Rbr. If no row qualifies, ind stays -1 and an empty
    ''' array is stored. Kept rows then require lblVkDetal to equal the amount exactly: 60 and 40
    ''' against 100 pass, while 60 and 30 fail with "neokzbir".
    ''' </summary>
    Private Function ProveriStavki2() As Boolean

        Dim br As Integer = lstKSDetal.BrojNaRedici
        Dim ind As Integer
        Dim StKSDet() As BazaKasStav.StKSDetal
        Dim vkIzn As Decimal = 0
        GreskaProv.SetError(lstKSDetal, "")
        oForm.staPrv.Panels(0).Text = ""
        ReDim StKSDet(-1)
        If br > 0 Then


            ' Room for br+1 elements; the ReDim Preserve below trims it to the ind+1 rows actually
            ' kept.
            ReDim StKSDet(br)
            ind = -1


            For i As Integer = 0 To br - 1
                Dim iznos As Decimal = ObjVoDec(lstKSDetal.Pole("iznos", i + 1))


                If lstKSDetal.Pole("anal", i + 1).Trim <> "" _
                    AndAlso iznos <> 0 Then

                    ind += 1
                    With StKSDet(ind)
                        .Rbr = ind + 1
                        .Kto_Anal = lstKSDetal.Pole("anal", i + 1).Trim
                        .Iznos = TxtVoDec(lstKSDetal.Pole("iznos", i + 1))
                        .Opis = lstKSDetal.Pole("opis", i + 1).Trim

                    End With
                End If
            Next
            ReDim Preserve StKSDet(ind)
            MojKasStav.StavkiKSDetal = StKSDet
        End If

        If ind > -1 Then
            Dim TekIznos As Decimal = TxtVoDec(txtIznos.Text)
            If TekDaliDev = "D" AndAlso bDevZatvDen = "D" Then TekIznos = TxtVoDec(txtIznDenZaDevDok.Text)
            vkIzn = ObjVoDec(lblVkDetal.Text)
            If vkIzn <> TekIznos Then
                MessageBox.Show(resTek.GetStrRob("neokzbir"))
                Return False
            End If

        End If

        Return True



    End Function
    ''' <summary>
    ''' A number is proposed from MojKasStav.SledenBroj only when the field is empty, so a typed
    ''' number is kept.
    ''' </summary>
    Private Sub txtBrDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Enter
        If txtBrDok.Text = "" Then txtBrDok.Text = MojKasStav.SledenBroj()

    End Sub

    ''' <summary>
    ''' Along with the number, the form's StaviPatVoDokKup and currency mode are handed to the
    ''' object again.
    ''' </summary>
    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        MojKasStav.Broj_dok = txtBrDok.Text
        MojKasStav.StaviPatVoDokKup = StaviPatVoDokKup
        MojKasStav.Dali_Dev = TekDaliDev
    End Sub

    Private Sub txtKasaGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKasaGrupa.Validated
        MojKasStav.KasaGrupa = txtKasaGrupa.Text
    End Sub

    ''' <summary>
    ''' When BlagKupVoLice is "D", the customer serves only to fill the person field. The code and
    ''' name are cleared and Sifra_Kup is stored empty before leaving.
    ''' </summary>
    Private Sub txtSifKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKom.Validated
        If BlagKupVoLice = "D" Then      ' ako vo potvrda ne treba da pojavi komitent tuku samo lice
            If txtSifKom.Text.Trim <> "" Then
                txtLice.Text = lblImeKom.Text.Trim
                MojKasStav.Lice = txtLice.Text
            End If

            txtSifKom.Text = ""
            lblImeKom.Text = ""

            MojKasStav.Sifra_Kup = txtSifKom.Text
            Exit Sub
        End If

        ' The trimmed text is compared with the stored code, and only a real change reloads open
        ' items. The account field is pushed to the object as well.
        Dim bPromSifKom As Boolean = False
        If txtSifKom.Text.Trim <> MojKasStav.Sifra_Kup Then bPromSifKom = True
        MojKasStav.Sifra_Kup = txtSifKom.Text
        MojKasStav.Kto = txtKto.Text
        If txtSifKom.Text <> "" Then
            ' For a new entry, txtSifPat is taken from the org unit field when StaviPatVoDokKup is
            ' "D", or else from the customer's Sifra_pat when KomercOdKom is "D". Its Validated
            ' handler is called directly so that the object receives it too.
            If StaviPatVoDokKup = "D" Then

                If MojKasStav.SostObj = SostDataObj.DefiniranNov Then
                    txtSifPat.Text = txtSifOe.Text
                    txtSifPat_Validated(Nothing, Nothing)
                End If
            ElseIf KomercOdKom = "D" Then
                If MojKasStav.SostObj = SostDataObj.DefiniranNov Then
                    Dim TekKomint As New BazaKomint
                    Dim TekGr As Greski
                    If TekKomint.Podigni(txtSifKom.Text, PodigniOpcii.Postoecki, TekGr) Then
                        txtSifPat.Text = TekKomint.Sifra_pat.Trim
                        txtSifPat_Validated(Nothing, Nothing)
                    End If
                End If
            End If
            If bPromSifKom = True Then
                DajStavki()
            End If

        Else
            ' An empty customer code leaves the closing grid with a single empty row.
            lstStavki.PocniCrtanje()
            lstStavki.BrisiLista()
            lstStavki.DodajRedica()
            lstStavki.ZavrsiCrtanjeBezFokus()
            lstStavki.PocniBezFokus()
        End If
        TekCtrl = "komint"
    End Sub

    Private Sub txtKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKto.Validated
        CistoKtoSrediValid()
        TekCtrl = "konto"
    End Sub


    ''' <summary>
    ''' Stores the trimmed account in the object and reads it back. If the object holds something
    ''' different, the name label shows dashes and the change counts anyway. The field then shows
    ''' the object's value, bDevZatvDen is re-read from the object, and a changed account reloads
    ''' open items.
    ''' </summary>
    Private Sub CistoKtoSrediValid()
        Dim StaraKrat As String
        Dim bPromKto As Boolean = False
        If txtKto.Text.Trim <> MojKasStav.Kto.Trim Then bPromKto = True
        MojKasStav.Kto = txtKto.Text.Trim
        StaraKrat = MojKasStav.Kto.Trim
        If txtKto.Text.Trim <> StaraKrat Then
            lblImeKto.Text = "-------------"
            bPromKto = True
        End If
        txtKto.Text = StaraKrat
        bDevZatvDen = MojKasStav.DevZatvDen

        If bPromKto = True Then DajStavki()
    End Sub

    ''' <summary>
    ''' In currency mode, open items load only once a currency is chosen. Loading goes through the
    ''' object and then rebuilds MojStavkiZatv and the grid.
    ''' </summary>
    Private Sub DajStavki()
        If TekDaliDev <> "D" OrElse txtSifVal.Text <> "" Then
            MojKasStav.PodigniOtvStavki(cn)
            DodeliStavki()
        End If
    End Sub

    ''' <summary>
    ''' A zero from TxtVoInt shows 0 and marks the field with "otvorinal". A nonzero number clears
    ''' the mark, sets the document date for entries not read from the database and, when enabled,
    ''' shows the order balance with two decimals, or "???" when SaldoBlag returns False.
    ''' </summary>
    Private Sub txtBrNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrNal.Validated
        MojKasStav.Broj_Nal = Konv.TxtVoInt(txtBrNal.Text)
        If MojKasStav.Broj_Nal = 0 Then
            txtBrNal.Text = "0"
            GreskaProv.SetError(txtBrNal, resTek.GetStrRob("otvorinal"))
        Else
            GreskaProv.SetError(txtBrNal, "")
            If MojKasStav.SostObj <> SostDataObj.DefiniranOdBaza Then
                MojKasStav.Datum_Dok = txtDatDok.Value
            End If
            If BlagSaldoPrik = "D" Then
                Dim Pom As Decimal
                If BazaKasStav.SaldoBlag(txtSifNal.Text, txtBrNal.Text, Pom) Then
                    lbltxtSaldoBlag.Text = Pom.ToString("0.00")
                Else
                    lbltxtSaldoBlag.Text = "???"
                End If
            End If
        End If
    End Sub


    Private Sub txtlice_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLice.Validated
        MojKasStav.Lice = txtLice.Text
        TekCtrl = "lice"
    End Sub

    Private Sub txtMesto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMesto.Validated
        MojKasStav.SMesto = txtMesto.Text
        TekCtrl = "mesto"
    End Sub

    Private Sub txtSifOe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOe.Validated
        MojKasStav.Sifra_Oe_Opc = txtSifOe.Text
    End Sub

    Private Sub txtDatDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDok.Validated
        MojKasStav.Datum_Dok = txtDatDok.Value
        TekCtrl = "dat"
    End Sub


    ''' <summary>
    ''' Amount held when the amount field was entered. txtIznos_Validated compares the new value
    ''' with it to detect a sign change.
    ''' </summary>
    Private PrethIznDok As Decimal
    Private Sub txtIznos_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIznos.Enter
        PrethIznDok = TxtVoDec(txtIznos.Text)
        bSoF6 = False

    End Sub

    Private Sub txtTarGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTarGrupa.Validated
        MojKasStav.POsn = BazaKasStav.TarVoPosn(txtTarGrupa.Text)
    End Sub

    ''' <summary>
    ''' Stores the typed amount in the object and, in currency mode, recomputes the converted
    ''' amount. A saved document that already has payments may not switch sign: a previous 100
    ''' changed to -100 with 40 paid is restored to 100 with "NeMozeDrStr".
    ''' </summary>
    Private Sub txtIznos_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIznos.Validated
        Dim NovIzn As Decimal = TxtVoDec(txtIznos.Text)
        Dim Pom As Decimal
        If MojKasStav.AnFinDok.SostObj = SostDataObj.DefiniranOdBaza Then

            ' Payments are summed on the currency side unless closing runs on the converted
            ' amount.
            If TekDaliDev = "D" AndAlso bDevZatvDen <> "D" Then
                Pom = MojKasStav.AnFinDok.Dev_Plat_Pob + MojKasStav.AnFinDok.Dev_Plat_Dol
            Else
                Pom = MojKasStav.AnFinDok.PlatDolzi + MojKasStav.AnFinDok.PlatPobar
            End If
            If Pom <> 0 AndAlso ((NovIzn > 0 AndAlso PrethIznDok < 0) OrElse (NovIzn < 0 AndAlso PrethIznDok > 0)) Then
                Por("NeMozeDrStr")
                txtIznos.Text = PrethIznDok.ToString
                Exit Sub
            End If
        End If

        If iZnak < 0 Then
            NovIzn = Math.Abs(NovIzn) * iZnak
            txtIznos.Text = NovIzn
        End If

        ' With an amount of 100, a rate of 61.5 and 2 decimals, both the field and DenIznosOdDev
        ' get 6150.
        If TekDaliDev = "D" Then
            txtIznDenZaDevDok.Text = Zaokr(NovIzn * TxtVoDec(txtKurs.Text), bZaokrDevVoDen).ToString
            MojKasStav.DenIznosOdDev = TxtVoDec(txtIznDenZaDevDok.Text)
        End If

        If TekDaliDev = "D" Then
            MojKasStav.IznosDev = NovIzn
        Else
            MojKasStav.Iznos = NovIzn
        End If
        PresmZbirSt()
        ' A sign change reloads open items while iZnak is positive. A previous value of 0 counts
        ' on both sides, so 0 to 50 reloads, while 50 to 70 does not.
        If iZnak > 0 AndAlso ((NovIzn < 0 And PrethIznDok >= 0) Or (NovIzn > 0 And PrethIznDok <= 0)) Then DajStavki()
        TekCtrl = "izn"
    End Sub

    Private Sub txtOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis.Validated
        MojKasStav.Opis = txtOpis.Text
        TekCtrl = "opis"
    End Sub
    Private Sub txtOpis2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpis2.Validated
        MojKasStav.Opis2 = txtOpis2.Text
        TekCtrl = "opis"
    End Sub
    ''' <summary>
    ''' "P" shows the customer caption, and anything else the supplier caption. The number fields
    ''' are then refreshed from the object's Broj_dok and Broj_Nal.
    ''' </summary>
    Private Sub txtPI_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPI.Validated
        MojKasStav.P_I = txtPI.Text
        If txtPI.Text = "P" Then lblSifKom.Text = resTek.GetStrRob("m-kupuvac") Else lblSifKom.Text = resTek.GetStrRob("m-dobavuvac")
        iZnak = 1
        txtBrDok.Text = MojKasStav.Broj_dok
        txtBrNal.Text = MojKasStav.Broj_Nal.ToString
    End Sub

    Private Sub txtTipBlag_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipBlag.Validated
        MojKasStav.TipBlag = txtTipBlag.Text
    End Sub
    ''' <summary>
    ''' F11 opens a new order form as a non-modal MDI child of oForm.
    ''' </summary>
    Private Sub txtBrNal_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBrNal.KeyDown
        If e.KeyCode = Keys.F11 Then
            Dim TekMas As MaskNalozi
            Dim NaBaza As New BazaNalozi
            TekMas = New MaskNalozi(NaBaza, "a-vnesnal")
            TekMas.MdiParent = oForm
            TekMas.Show()
        End If
    End Sub

    ''' <summary>
    ''' Handles the marker cell of the closing grid. "+", "." or a space fills the close amount with
    ''' what is still open on the entry, capped by the row's open amount. "-" clears it. Either way
    ''' the key is consumed and focus moves to the next row, and any other key is left to the
    ''' control.
    ''' </summary>
    Private Sub CtrlOk_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CtrlOk.KeyPress
        Dim vtoro As String = e.KeyChar
        Dim iznStavka As Decimal
        Dim VkIznSt As Decimal
        Dim Sostojba As Decimal
        Dim iZnakSt As Integer
        iZnakSt = 1
        If TekDaliDev = "D" AndAlso bDevZatvDen = "D" Then
            iznStavka = TxtVoDec(txtIznDenZaDevDok.Text)
        Else
            iznStavka = TxtVoDec(txtIznos.Text)
        End If

        If vtoro = "+" Or vtoro = "." Or vtoro = " " Then
            ' Nothing left to close: beep and keep the row as it is.
            If (iznStavka - decVkIznStav) = 0 Then
                Beep()
                e.Handled = True
                Exit Sub
            End If
            CtrlOk.Text = "+"
            Sostojba = TxtVoDec(IznNeZatv.Text)
            VkIznSt = TxtVoDec(IznDok.Text)
            ' An entry and document of opposite signs give the close amount a negative multiplier.
            If (iznStavka > 0 And VkIznSt < 0) Or (iznStavka < 0 And VkIznSt > 0) Then iZnakSt = -1

            ' The cap compares magnitudes. With an entry of 100, a total of 30 and 50 open, 70
            ' exceeds 50, so 50 is used. With a total of 80, the remaining 20 is used.
            If Math.Abs(iznStavka) - Math.Abs(decVkIznStav) > Math.Abs(Sostojba) Then
                IznZaZatv.Text = Sostojba
            Else
                IznZaZatv.Text = ((iznStavka - decVkIznStav) * iZnakSt).ToString
            End If

            e.Handled = True
            lstStavki.OdiVoNarednaRedica()
        ElseIf vtoro = "-" Then
            CtrlOk.Text = " "
            IznZaZatv.Text = "0"

            e.Handled = True
            lstStavki.OdiVoNarednaRedica()
        End If

    End Sub
    ''' <summary>
    ''' The close amount must have the same sign as the document amount and a magnitude no larger
    ''' than the nezatv value; otherwise the status bar gets "neokznak" or "nemozepov" and False is
    ''' returned.
    ''' </summary>
    Private Function IznZaZatvProv() As Boolean
        Dim decIznDok As Decimal = TxtVoDec(IznDok.Text)
        Dim decIznZaZatv As Decimal = TxtVoDec(IznZaZatv.Text)
        If ((decIznDok < 0 And decIznZaZatv > 0) Or (decIznDok > 0 And decIznZaZatv < 0)) Then
            oForm.staPrv.Panels(0).Text = resTek.GetStrRob("neokznak")
            Return False
        End If

        Dim nezatvizn As Decimal = TxtVoDec(lstStavki.Pole("nezatv"))
        If Math.Abs(decIznZaZatv) > Math.Abs(nezatvizn) Then
            oForm.staPrv.Panels(0).Text = resTek.GetStrRob("nemozepov")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Total as the base from DodeliStavki plus a single amount.
    ''' </summary>
    Private Sub PresVkIznStav(ByVal decIzn As Decimal)
        decVkIznStav = decPrethSost + decIzn
    End Sub

    ''' <summary>
    ''' A non-empty code needs the user's permission for that order type and, when the list is set,
    ''' membership in acDozvTipNalKasa. Either failure cancels the action before the object is
    ''' changed.
    ''' </summary>
    Private Sub txtSifNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifNal.Validated
        If txtSifNal.Text.Trim <> "" Then
            If Not TekKorisnik.ProvDozvOrgTip("", "", "", SostDataObj.DefiniranNov, False, txtSifNal.Text.Trim) Then
                Call Korisnik.NemaPriv()
                Ponisti_Akc(True)
                Exit Sub
            End If

            ' Array.IndexOf matches the untrimmed text exactly and case-sensitively.
            If DozvTipNalKasaIma AndAlso Array.IndexOf(Me.acDozvTipNalKasa, txtSifNal.Text) < 0 Then
                MsgBox("Nedozvolena Sifra na nalog")
                Ponisti_Akc(True)
                Exit Sub
            End If
        End If

        StNal = txtSifNal.Text
        MojKasStav.Sifra_Nal = txtSifNal.Text

        ' The tariff field is enabled only for order codes in acTarVoTipKasa.
        If TarVoTipKasaIma Then
            If Array.IndexOf(Me.acTarVoTipKasa, txtSifNal.Text) >= 0 Then
                txtTarGrupa.Enabled = True
            Else
                txtTarGrupa.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keys of the entries in the left-hand menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() {"a-nalogotv", "a-zatvnal", "", "a-anal_kasovi", "a-kasa_primi", _
        "a-blag_izv", "a-zb_kaspregl", "", "a-kartdob", "a-kartkup"}

    End Function

    ''' <summary>
    ''' The converted amount is the amount times the rate, rounded to bZaokrDevVoDen decimals: 100
    ''' at 61.5 gives 6150. Both values go to the object.
    ''' </summary>
    Private Sub txtKurs_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKurs.Validated
        Dim KolkuNameti As Decimal = TxtVoDec(txtKurs.Text)
        Dim iznos As Decimal = TxtVoDec(txtIznos.Text)
        Dim zmnoz As Decimal = Zaokr(iznos * KolkuNameti, bZaokrDevVoDen)
        txtIznDenZaDevDok.Text = zmnoz.ToString
        MojKasStav.Kurs = KolkuNameti
        MojKasStav.DenIznosOdDev = zmnoz
    End Sub

    Private Sub txtSifVal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifVal.Validated
        CistoValSrediValid()
        TekCtrl = "val"
    End Sub

    ''' <summary>
    ''' A changed currency reloads open items, since they depend on it in currency mode.
    ''' </summary>
    Private Sub CistoValSrediValid()
        Dim bPromVal As Boolean = False
        If txtSifVal.Text.Trim <> MojKasStav.KojaVal Then bPromVal = True
        MojKasStav.KojaVal = txtSifVal.Text
        If bPromVal = True Then DajStavki()
    End Sub
    ''' <summary>
    ''' F6 outside the closing grid jumps to its marker column. Inside the grid it returns to the
    ''' field named by TekCtrl, and tags without a branch here, such as "mesto" or "opis", leave
    ''' focus where it is.
    ''' </summary>
    Private Sub MaskFinDok_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F6 Then
            bSoF6 = True
            If bGridAktiven = False Then
                Me.ActiveControl = CtrlOk
            Else
                If TekCtrl = "komint" Then
                    Me.ActiveControl = txtSifKom
                ElseIf TekCtrl = "konto" Then
                    Me.ActiveControl = txtKto
                ElseIf TekCtrl = "lice" Then
                    Me.ActiveControl = txtLice
                ElseIf TekCtrl = "dat" Then
                    Me.ActiveControl = txtDatDok
                ElseIf TekCtrl = "izn" Then
                    Me.ActiveControl = txtIznos
                ElseIf TekCtrl = "val" Then
                    Me.ActiveControl = txtSifVal
                ElseIf TekCtrl = "div" Then
                    Me.ActiveControl = txtSifraDiv
                End If
            End If
        End If
    End Sub
    Private Sub txtSifNal_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifNal.Enter
        If txtSifNal.Text = "" Then txtSifNal.Text = StNal
    End Sub

    ''' <summary>
    ''' An empty receipt/payout field defaults to "P".
    ''' </summary>
    Private Sub txtPI_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPI.Enter
        If txtPI.Text = "" Then txtPI.Text = "P"
    End Sub
    ''' <summary>
    ''' For a number below 1, the field is normalised and VidiNalog is consulted with the order
    ''' code. A non-empty reply sets Broj_Nal to 0.
    ''' </summary>
    Private Sub txtBrNal_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrNal.Enter
        Dim Pok As String
        Dim brN As Integer = TxtVoInt(txtBrNal.Text)
        If brN < 1 Then
            txtBrNal.Text = brN.ToString
            Pok = MojKasStav.VidiNalog(txtSifNal.Text, brN)
            If Pok <> "" Then
                MojKasStav.Broj_Nal = 0
            Else
                txtBrNal.Text = brN.ToString
            End If

        End If
    End Sub
#Region "PecatiStavka"

    ''' <summary>
    ''' Prints the cash slip the chosen number of times and then, when the order allows it, a fiscal
    ''' receipt. Both steps run only when fakt_od_kasa_AM is not "D"; otherwise PrasanjaPoPotvrdi
    ''' handles the output.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim i As Integer
        Dim kolku_kasi_pec As Integer = TekParam.ZemiInt("kolku_kasi_pec")
        ' A setting of 0 means one copy and -1 means none. The count shown in the copies dialog
        ' starts from this value.
        If kolku_kasi_pec = 0 Then
            kolku_kasi_pec = 1
        ElseIf kolku_kasi_pec = -1 Then
            kolku_kasi_pec = 0
        End If

        If TekParam.ZemiStr("fakt_od_kasa_AM") <> "D" Then
            If kolku_kasi_pec >= 0 AndAlso Izbor.Opcii("pec-kasa", "kolku-kasi", kolku_kasi_pec) Then
                Application.DoEvents()
                For i = 1 To kolku_kasi_pec
                    ' An ArithmeticException leads to exactly one more attempt of the same call.
                    ' Any other exception shows its message and stops the remaining copies.
                    Try
                        KasaPrimi("P", txtSifNal.Text, MojKasStav.Broj_dok, MojKasStav.Broj_dok, _
                            txtPI.Text, DaNe.Ne, "", 1, txtTipBlag.Text)
                    Catch ex As ArithmeticException
                        KasaPrimi("P", txtSifNal.Text, MojKasStav.Broj_dok, MojKasStav.Broj_dok, _
                            txtPI.Text, DaNe.Ne, "", 1, txtTipBlag.Text)
                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
                        Exit For
                    End Try

                Next
            End If

            ' With Ima0DDVVoKasa "D", a receipt needs the fiscal checkbox and the question carries
            ' DaNe.Ne. Otherwise it needs POsn above 0 and carries DaNe.Da. It is also printed
            ' only for listed order codes, "P" entries, a positive answer and a FiscPrn other than
            ' "D".
            If Me.TarVoTipKasaIma Then
                Dim DaliDeklarirajGoTo As Boolean = False
                Dim norrelorTekst As DaNe = DaNe.Da     ' ako e 0 ili pozitivno toa znaci da mu e dopolnavanje od ogranicuvanje na posnuvanje
                If Me.Ima0DDVVoKasa = "D" Then
                    norrelorTekst = DaNe.Ne
                    If chPecFisc.Checked Then DaliDeklarirajGoTo = True
                ElseIf MojKasStav.POsn > 0 Then
                    DaliDeklarirajGoTo = True
                End If
                If Array.IndexOf(Me.acTarVoTipKasa, txtSifNal.Text) >= 0 Then
                    If DaliDeklarirajGoTo _
                    AndAlso MojKasStav.P_I = "P" _
                    AndAlso Norrelor("pec-fisc", norrelorTekst) AndAlso Zemi.FiscPrn <> "D" Then
                        ' Odzemanje ddv-0
                        FiscSmetkaOdKasa(MojKasStav.Sifra_Nal, MojKasStav.Broj_dok, MojKasStav.P_I, MojKasStav.TipBlag)
                    End If
                End If
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Rate is the converted amount divided by the amount, rounded to 8 decimals: 6150 over 100
    ''' gives 61.5. A zero amount gives a rate of 0 instead of a division.
    ''' </summary>
    Private Sub txtIznDenZaDevDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIznDenZaDevDok.Validated
        Dim Kolku As Decimal = 0
        Dim Den As Decimal
        Dim Dev As Decimal
        Den = TxtVoDec(txtIznos.Text)
        Dev = TxtVoDec(txtIznDenZaDevDok.Text)
        If Den <> 0 Then Kolku = System.Math.Round(Dev / Den, 8)
        txtKurs.Text = Kolku.ToString
        MojKasStav.DenIznosOdDev = Dev
        MojKasStav.Kurs = Kolku

    End Sub

    Private Sub txtSifraDiv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraDiv.Validated
        MojKasStav.Sifra_Div = txtSifraDiv.Text
        TekCtrl = "div"
    End Sub

    ''' <summary>
    ''' Only for a new entry, and each time the date field is entered: it proposes the order date
    ''' and overwrites person, descriptions, account, place and org unit with the configured
    ''' defaults for "P" or other entries. The typed values are pushed to the object at the end.
    ''' </summary>
    Private Sub txtDatDok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDok.Enter
        If MojKasStav.SostObj = SostDataObj.DefiniranNov Then
            If BlagDatNalPredl = "D" Then
                txtDatDok.Value = MojKasStav.Datum_Nal
                MojKasStav.Datum_Dok = MojKasStav.Datum_Nal
            End If
            If MojKasStav.P_I = "P" Then
                txtLice.Text = BlagKPLice.Trim
                txtOpis.Text = BlagKPNaSmetka.Trim
                txtOpis2.Text = BlagKPZa.Trim
                txtKto.Text = BlagKPKonto.Trim
            Else
                txtLice.Text = BlagKILice.Trim
                txtOpis.Text = BlagKINaSmetka.Trim
                txtOpis2.Text = BlagKIZa.Trim
                txtKto.Text = BlagKIKonto.Trim
            End If
            If ValiDefKtoBlag = "D" Then
                CistoKtoSrediValid()
            End If
            txtMesto.Text = BlagMesto.Trim
            If txtMesto.Text = "" Then txtMesto.Text = BlagDefGrad.Trim
            If ObjVoInt(BlagDefOe) > 0 Then
                txtSifOe.Text = BlagDefOe.ToString
                lblImeOe.Text = BazaOrgEd.ImeDaj(txtSifOe.Text)
                MojKasStav.Sifra_Oe_Opc = txtSifOe.Text
            End If
            MojKasStav.Opis = txtOpis.Text
            MojKasStav.Opis2 = txtOpis2.Text
            MojKasStav.Lice = txtLice.Text
            MojKasStav.SMesto = txtMesto.Text
        End If
    End Sub

    Private Sub txtKurs_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKurs.Enter
        SrediKursFlex()
    End Sub

    ''' <summary>
    ''' A forced rate wins outright. Otherwise, only when the current rate is 0 or 1 and a currency
    ''' is set, the rate is the currency's rate for the document date divided by the rate of
    ''' SifOsnVal, rounded to 6 decimals. For example, 61.5 over 1 gives 61.5, and a zero from
    ''' either lookup leaves the rate unchanged.
    ''' </summary>
    Private Sub SrediKursFlex()
        Dim KrsBaza As Decimal
        Dim KrsDef As Decimal
        Dim KurOsn As Decimal
        KrsBaza = TxtVoDec(txtKurs.Text)
        If bForsKurs <> 0 Then
            lblKursDef.Text = bForsKurs.ToString
            txtKurs.Text = bForsKurs.ToString
            Exit Sub
        End If
        If KrsBaza = 0 OrElse KrsBaza = 1 Then
            If txtSifVal.Text.Trim <> "" Then
                '----- VALUTA IMA DEFAULT KURS ----- 
                KrsDef = BazaKrsVaznost.DajKursZaDatum(txtSifVal.Text, txtDatDok.Value, 0, 0, 0)
                ' SifOsnVal e devizna osnova za evidentiranje tr-ci
                KurOsn = BazaKrsVaznost.DajKursZaDatum(SifOsnVal, txtDatDok.Value, 0, 0, 0)
                If KurOsn <> 0 AndAlso KrsDef <> 0 Then
                    lblKursDef.Text = KrsDef.ToString
                    txtKurs.Text = (Math.Round(KrsDef / KurOsn, 6)).ToString
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' F10 on a payout ("I") asks for a group, calls sp_BlagSumKPZaGrupa for the current order,
    ''' group and payment method, and writes the returned sum into the amount and the group into
    ''' txtKasaGrupa. Any exception is shown as a message.
    ''' </summary>
    Private Sub txtIznos_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtIznos.KeyUp
        If txtPI.Text = "I" AndAlso e.KeyCode = Keys.F10 Then
            Dim sGrpP As String = ""
            Dim cmd As System.Data.SqlClient.SqlCommand
            Try
                If Izbor.Opcii("m-zbir-za-grp", "m-zbir-za-grp", sGrpP, 10) Then
                    sGrpP = sGrpP.ToUpper

                    cmd = New SqlCommand
                    With cmd
                        .Connection = cn
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_BlagSumKPZaGrupa"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@Sifra_Nal", txtSifNal.Text))
                        .Parameters.Add(New SqlParameter("@Broj_Nal", txtBrNal.Text))
                        .Parameters.Add(New SqlParameter("@KasaGrupa", sGrpP))
                        ' A blank payment method is sent as DBNull.
                        .Parameters.Add(New SqlParameter("@Sifra_Nac", IIf(txtSifNac.Text = "", DBNull.Value, txtSifNac.Text)))
                        .Parameters.Add(New SqlParameter("@Iznos", SqlDbType.Decimal))
                        .Parameters.Item("@Iznos").Direction = ParameterDirection.Output
                        ' Output parameter, read back through ObjVoDec after the call.
                        .Parameters.Item("@Iznos").Scale = 2

                        .ExecuteNonQuery()

                        txtIznos.Text = ObjVoDec(.Parameters.Item("@Iznos").Value).ToString
                        txtKasaGrupa.Text = sGrpP
                        txtKasaGrupa_Validated(Nothing, Nothing)

                    End With
                End If


            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try

        End If

    End Sub

    Private Sub txtSifNac_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifNac.Validated
        MojKasStav.Sifra_Nac = txtSifNac.Text
    End Sub

    ''' <summary>
    ''' F12 offers the allowed groups in a picker. They are placed in a temporary table on the
    ''' session of cn, and the picker receives the SELECT over that table.
    ''' </summary>
    Private Sub txtKasaGrupa_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtKasaGrupa.KeyUp
        If Me.acDozvGrpKasa Is Nothing Then Exit Sub
        If UBound(Me.acDozvGrpKasa) < 0 Then Exit Sub
        If e.KeyCode = Keys.F12 Then

            Dim ind As Integer
            Dim cmd As SqlCommand
            cmd = New SqlCommand
            With cmd
                .Connection = cn
                .CommandType = CommandType.Text
                ' Each group is inserted with its own parameterised INSERT, and the parameters are
                ' cleared before the SELECT is left in cmd.
                .CommandText = "CREATE TABLE #TmpGrp (Grupa varchar(10))"
                .ExecuteNonQuery()
                For ind = 0 To UBound(Me.acDozvGrpKasa)
                    .CommandText = "INSERT INTO #TmpGrp VALUES (@Grupa)"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Grupa", Me.acDozvGrpKasa(ind)))
                    .ExecuteNonQuery()
                Next
                .Parameters.Clear()
                .CommandText = "SELECT Grupa, Grupa FROM #TmpGrp ORDER BY Grupa"

            End With

            ' The picker may name a form to focus next, which becomes oForm's active control.
            Dim frmMt As New frmMatic("KasaGrupa", cmd)
            frmMt.ShowDialog()
            If Not frmMt.NarednaForma Is Nothing Then
                CType(oForm, Form).ActiveControl = frmMt.NarednaForma
            End If
            Dim sSif As String = frmMt.Sifra
            frmMt.Close()
            frmMt.Dispose()
            ' An empty choice leaves the typed group untouched.
            If sSif <> "" Then
                txtKasaGrupa.Text = sSif
            End If

            ' The temporary table is dropped only after the dialog has been closed and disposed.
            With cmd
                .CommandText = "DROP TABLE #TmpGrp"
                .ExecuteNonQuery()
            End With
        End If

    End Sub

    Private Sub txtSifPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifPat.Validated
        MojKasStav.Sifra_Pat = txtSifPat.Text

    End Sub

    Private Sub txtDDV1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDDV1.Validated
        MojKasStav.DDV1 = ObjVoDec(txtDDV1.Text)
    End Sub

    Private Sub txtDDV2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDDV2.Validated
        MojKasStav.DDV2 = ObjVoDec(txtDDV2.Text)
    End Sub


    Private Sub txtKtoOsnov_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKtoOsnov.Validated
        MojKasStav.KtoOsnov = txtKtoOsnov.Text.Trim
    End Sub


#Region "Analiticki konta detal"

    ''' <summary>
    ''' Rejects detail accounts whose DaliKupuv is "D" or "K" with "NeKtoSoSubanal". Empty codes and
    ''' codes BazaAnal cannot load pass.
    ''' </summary>
    Private Function txtAnal_Izlez() As Boolean

        Dim sifArt As String = txtAnal.Text.Trim
        If sifArt <> "" Then
            Dim objAnal As New BazaAnal
            If objAnal.Podigni(sifArt, PodigniOpcii.Postoecki, Nothing) Then
                If objAnal.DaliKupuv = "D" OrElse objAnal.DaliKupuv = "K" Then
                    Por("NeKtoSoSubanal")
                    Return False
                End If
            End If
        End If
        Return True
    End Function


    ''' <summary>
    ''' Returns True, with the row in KadeDupla, for the first other detail row whose account equals
    ''' wSifArt. An empty code is never a duplicate.
    ''' </summary>
    Private Function ProvIstoKto(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean

        If wSifArt = "" Then Return False
        Dim indx As Integer
        Dim sifra As String
        With lstKSDetal
            For indx = 1 To .BrojNaRedici
                sifra = .Pole("anal", indx)
                If sifra = wSifArt AndAlso indx <> NaKojaRedica Then
                    KadeDupla = indx
                    Return True
                End If
            Next
        End With
        Return False
    End Function

    ''' <summary>
    ''' Any pending jump is dropped when the detail grid moves to a new row.
    ''' </summary>
    Private Sub lstKSDetal_VoNovaRedica(ByVal Kojaredica As Integer) Handles lstKSDetal.VoNovaRedica
        bImaDaOdisNaLin = 0
    End Sub
    Private Sub VidiOdisNaLin()
        If bImaDaOdisNaLin > 0 Then
            lstKSDetal.OdiNaRedicaKolona(bImaDaOdisNaLin, "iznos")
            bImaDaOdisNaLin = 0
        End If
    End Sub
    ''' <summary>
    ''' Entering the amount cell performs a pending jump, if there is one.
    ''' </summary>
    Private Sub txtDetIznos_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDetIznos.Enter
        VidiOdisNaLin()
    End Sub

#End Region

    ''' <summary>
    ''' After confirmation, only for "P" entries with fakt_od_kasa_AM "D" and a financial document
    ''' (AnID above 0), asks how many documents to print (2 offered). It prints that document's own
    ''' single number and date as the range and then marks it through OznaciPrateniFinDok. The
    ''' fiscal receipt follows under the same conditions as in PecatiTekObjekt.
    ''' </summary>
    Protected Overrides Sub PrasanjaPoPotvrdi()
        If TekParam.ZemiStr("fakt_od_kasa_AM") = "D" AndAlso MojKasStav.P_I = "P" _
        AndAlso MojKasStav.AnFinDok.AnID > 0 Then

            Dim kolku_fakt_pec As Integer = 2
            If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", kolku_fakt_pec) Then
                Dim brojace As String = ""
                ObrVnesFaktOdUplati.CistoSprovedi(MojKasStav.AnFinDok.Sifra_Dok, MojKasStav.AnFinDok.Datum_Dok, _
                MojKasStav.AnFinDok.Datum_Dok, MojKasStav.AnFinDok.Broj_dok, MojKasStav.AnFinDok.Broj_dok, "", _
                kolku_fakt_pec, brojace, False, "10")
                BazaKasStav.OznaciPrateniFinDok(ObjVoInt(MojKasStav.Broj_dok), ObjVoInt(MojKasStav.Sifra_Nal), MojKasStav.P_I)
            End If

            If Me.TarVoTipKasaIma Then
                Dim DaliDeklarirajGoTo As Boolean = False
                Dim norrelorTekst As DaNe = DaNe.Da     ' ako e 0 ili pozitivno toa znaci da mu e dopolnavanje od ogranicuvanje na posnuvanje
                If Me.Ima0DDVVoKasa = "D" Then
                    norrelorTekst = DaNe.Ne
                    If chPecFisc.Checked Then DaliDeklarirajGoTo = True
                ElseIf MojKasStav.POsn > 0 Then
                    DaliDeklarirajGoTo = True
                End If
                If Array.IndexOf(Me.acTarVoTipKasa, txtSifNal.Text) >= 0 Then
                    If DaliDeklarirajGoTo _
                    AndAlso MojKasStav.P_I = "P" _
                    AndAlso Norrelor("pec-fisc", norrelorTekst) AndAlso Zemi.FiscPrn <> "D" Then
                        ' Odzemanje ddv-0
                        FiscSmetkaOdKasa(MojKasStav.Sifra_Nal, MojKasStav.Broj_dok, MojKasStav.P_I, MojKasStav.TipBlag)
                    End If
                End If
            End If

        End If
    End Sub
End Class
