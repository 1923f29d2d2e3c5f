' Drives the header part of an order-entry form and hands the item rows to a MaskNarStavBO
' companion. Construction reads the first Konfig row into the many option fields. NacrtajEkran
' then lays out the header according to those options, and DrugoLoad creates MatStavki and sets
' the initial focus. Whenever the BazaNaracki object raises DodeliOdObj, CistoMojNarDodeli copies
' its values into the controls, and each control's Validated handler writes its value back to
' MojNar. DrugoProveriAkc moves the items into the order and runs the acceptance checks. The
' sub-type letter PodTipNar ("S", "K", "P") changes defaults, locking and focus throughout.
Option Strict Off
Option Explicit On

Imports WTrgP.TekProm
Imports WTrgP.Konv
Imports WTrgP.Msg
Imports WTrgP.Izbor
Imports WTrgP.modPrv
Imports System.Data.SqlClient
Imports System.Math
Imports WTrgP.TekParam
Imports WTrgP.UnvFin
''' <summary>
''' Order header mask. Most public string fields hold raw Konfig values, and the code compares them
''' to one-letter codes such as "D", "N", "G" or "K".
''' </summary>
Public Class MaskNarBO

    ''' <summary>
    ''' Read from pakuv_maska. CistNov rewrites a value of "K" to "D" and moves the "K" into
    ''' PakuvOpc, so later code sees the mask as "D" with the option "K".
    ''' </summary>
    Public PakuvMaska As String 'Konfig
    ''' <summary>
    ''' Set to "" when settings are read and set to "K" only by the pakuv_maska rewrite in CistNov.
    ''' </summary>
    Public PakuvOpc As String
    Public TrosPakuv As String
    ''' <summary>
    ''' "D" or "Z" turns on the credit-limit prompt in DrugoProveriAkc; any other value skips it.
    ''' </summary>
    Private bVednasLimit As String
    ''' <summary>
    ''' "D" shows the balance with the foreign-currency part next to the customer. "G" shows it with
    ''' the customer's limit, and only when that limit is non-zero.
    ''' </summary>
    Private bPrikSaldoVednas As String
    Public KutijaNar As String 'Konfig
    Public ZabrNeaktArt As String 'Konfig
    Public RabatOdPodgr As String
    Public NarRabatVleziFlex As String 'Konfig
    Public RabatOdKom As String 'Konfig
    Public KasaOdKom As String 'Konfig
    Public RokOdKom As String 'Konfig
    ''' <summary>
    ''' With "D", outgoing ("I") orders take the salesperson from the customer, or from the chosen
    ''' delivery object in lstObj_Validated.
    ''' </summary>
    Public KomercOdKom As String 'Konfig
    ''' <summary>
    ''' "K", "S" and "A" take the customer's own price column (1 to 6) for outgoing orders. These
    ''' three and "1" fall back to price list 1 when the customer has no such column.
    ''' </summary>
    Public CenaOdKom As String 'Konfig
    ''' <summary>
    ''' With "D", acceptance requires MatStavki.ProvPrazniLokac to pass, unless ForsLokPraznaPecNar
    ''' is also "D".
    ''' </summary>
    Public PecNaracPoLok As String 'Konfig
    Public NarZabrNamCena As String
    Public CeniKomintTend As String 'Konfig
    ''' <summary>
    ''' Recomputed for the current customer in ZemiListaObj and reset to False in CistoMojNarDodeli
    ''' before that.
    ''' </summary>
    Public SegaCeniKomintTend As Boolean
    Public RabatPodgrTend As String
    Public ForsLokPraznaPecNar As String 'Konfig
    ''' <summary>
    ''' A positive value forces this price list for every customer and takes priority over CenaOdKom
    ''' in ZemiListaObj.
    ''' </summary>
    Public FixCenaNar As Integer 'Konfig
    Private bForsKomerc As String 'Konfig
    Private bForsDat As String 'Konfig
    ''' <summary>
    ''' "D" switches the header to a delivery date plus shift layout, without term, due date,
    ''' discount or salesperson fields.
    ''' </summary>
    Public bNarSamoDat As String 'Konfig
    Private bDefOe As String
    ''' <summary>
    ''' Default order type used by sub-type "S"; the second constructor can replace it.
    ''' </summary>
    Private bDefNar As String 'Konfig
    ''' <summary>
    ''' Optional second order type allowed for sub-type "S". It is "" when the setting is 0, and
    ''' then the type field is locked.
    ''' </summary>
    Private bDefNar2 As String 'Konfig
    Public KontrPovNarKup As String 'Konfig
    Private RabatNeLokac As String 'Konfig
    ''' <summary>
    ''' Comma-split of rabat_ne_lokac. A single empty element means no list, and CistNov clears
    ''' RabatOgrLokacIma in that case.
    ''' </summary>
    Public acRabatNeLokac() As String
    Public RabatOgrLokacIma As Boolean
    Private PodgSlobFix As String 'Konfig
    ''' <summary>
    ''' Comma-split of podg_slob_fix, with the same single-empty-element rule applied to
    ''' PodgSlobFixIma in CistNov.
    ''' </summary>
    Public acPodgSlobFix() As String
    Public PodgSlobFixIma As Boolean
    ''' <summary>
    ''' Only "", "1", "2" or "3" survive reading. When non-empty, AdjGotovina uses it as the price
    ''' list for one order type.
    ''' </summary>
    Private bFixCGotovina As String
    Public PosFraGrupa As String
    Public PosFraTipNar As String
    Public SpecRabatMod As String
    Public SpecGrpCenKom As String
    Public NarBezVredn As String
    Public CenKomRabatTend As String
    Public CenKomRabat0Spec As String
    Public NarMarza As String
    Public PrikTezStavka As String
    ''' <summary>
    ''' "D" gives the description field the full width and makes PresmGaranc return 0, so no
    ''' guarantee amount is shown.
    ''' </summary>
    Private GarKrijNar As String 'Konfig
    Private bPredlDefNar As String
    Public TendCeniTipd As String
    Public acTendCeniTipd() As String
    Public CeniTendNeto As String
    Public MozeC0Izlez As String
    Public KomercBrzNar As String
    Public OsnCenKom As String
    Private DozvTipNarProd As String
    Public UslCeniFixMap As String
    Public UslCeniFixIma As Boolean
    Public RezZalSporedTipNar As String
    Public BO_Dob As String
    ''' <summary>
    ''' Debt limit of the customer last loaded by ZemiListaObj. Zero turns off both the "G" balance
    ''' display and the limit check on acceptance.
    ''' </summary>
    Public SegaKomintLimit As Decimal
    Public SlobTekstRasiren As Boolean
    Public SlobTekstRasirenUsl As Boolean


    ''' <summary>
    ''' The order being edited. Its DodeliOdObj and SmenetBroj events refresh the controls, and the
    ''' Validated handlers write back into it.
    ''' </summary>
    Friend WithEvents MojNar As BazaNaracki
    ''' <summary>
    ''' Item grid companion. It is created in DrugoLoad, not in the constructor, so code that runs
    ''' earlier must not use it.
    ''' </summary>
    Protected MatStavki As MaskNarStavBO

    ''' <summary>
    ''' Form width and height passed to OpstiPodatociForma when the screen is drawn.
    ''' </summary>
    Private Const SirinaForma As Integer = 920
    Private Const VisinaForma As Integer = 610

    Private MonitKomint As New MonKomint

    ''' <summary>
    ''' Checkbox state captured on Enter so chkMagSoDanok_Validated can restore it when changing it
    ''' is not allowed.
    ''' </summary>
    Private bBeseMagSoDanok As Boolean

    ''' <summary>
    ''' Discount in force before the latest edit. txtUces_Validated compares against it to decide
    ''' whether to offer applying the new discount to all items.
    ''' </summary>
    Private bBeseUces As Decimal
    ''' <summary>
    ''' Customer code captured on Enter of the customer field and object code captured on Enter of
    ''' the object list; each is used to detect a real change.
    ''' </summary>
    Private bBeseSifraKup, bBeseSifraObj As String
    Public bForsUcesKom As String = ""
    Public PodTipNar As String = ""
    ''' <summary>
    ''' When True, leaving the identification field may open the fixed price list choice, depending
    ''' on MojNar.NorrelorFix.
    ''' </summary>
    Public PrasajFiksni As Boolean = True
    Public KomintTipKup As String = ""
    Public ImeCenaFakturna As String = ""
    Private PredlNarPoOdjava As String = "" 'Konfig
    Private bDefDatNarPlusDena As Integer = 0 'Konfig
    Private PredlNarOdZal0 As String = "" 'Konfig
    Private bDatNarDatIspor As String = "" 'Konfig
    Private bZatvNar As String = "" 'Konfig
    Public MojPodelArtKomUsl As New BzPodelArtKomUsl
    Private CijaFakt As String = ""
    Public PovRabatiVoGrid As String = ""
    Public KanalKupBezKolicRabat As String = ""
    Public SegaKomintSifraTip As String
    Public SegaKomintUcesKol As Decimal
    ''' <summary>
    ''' Group code of the chosen order type. It is refreshed in txtSifra_nar_Validated only when
    ''' that type is found, otherwise it keeps its old value.
    ''' </summary>
    Public wSifGrNar As String = ""

    ''' <summary>
    ''' Shared body of both constructors. Settings must be read before MojNar.DefDatNarPlusDena is
    ''' set, because that value comes from the DefDatNar setting.
    ''' </summary>
    Private Sub CistNov(ByVal LokObj As BazaNaracki, ByVal AktMoznost As String, ByVal wPodTipNar As String)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Fills every option field from Konfig; the normalising steps below depend on these
        ' values.
        InicParamOdKonfig()
        MojNar = LokObj
        PodTipNar = wPodTipNar
        MojNar.DefDatNarPlusDena = bDefDatNarPlusDena
        ' Example: pakuv_maska "K" leaves PakuvMaska "D" and PakuvOpc "K"; a value of "D" stays as
        ' read with PakuvOpc "".
        If PakuvMaska = "K" Then
            PakuvMaska = "D"
            PakuvOpc = "K"
        End If
        If RabatOgrLokacIma Then
            ' Splitting an empty setting yields one empty element, so UBound is 0. Example: ""
            ' gives {""} and the flag is cleared, while "3,7" gives two entries and the flag stays
            ' on.
            If UBound(acRabatNeLokac) = 0 Then
                If acRabatNeLokac(0) = "" Then
                    RabatOgrLokacIma = False
                End If
            End If
        End If
        If PodgSlobFixIma Then
            If UBound(acPodgSlobFix) = 0 Then
                If acPodgSlobFix(0) = "" Then
                    PodgSlobFixIma = False
                End If
            End If
        End If
        ' Loads the commercial conditions once per form; ImaUslovi and NajdiRabat_Def rely on them
        ' later.
        MojPodelArtKomUsl.ProcitajKomercUsl()
    End Sub

    ''' <summary>
    ''' Base constructor receives the order object first, then CistNov runs with the default OE and
    ''' order type from settings.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaNaracki, ByVal AktMoznost As String, ByVal wPodTipNar As String)
        MyBase.New(LokObj, True, AktMoznost)
        CistNov(LokObj, AktMoznost, wPodTipNar)
    End Sub

    ''' <summary>
    ''' The OE and order type passed here are assigned after CistNov, so they override the settings.
    ''' bDefNar2 still comes from Konfig.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaNaracki, ByVal AktMoznost As String, ByVal wPodTipNar As String, ByVal DefSifOE As String, ByVal DefSifNar As String)
        MyBase.New(LokObj, True, AktMoznost)
        CistNov(LokObj, AktMoznost, wPodTipNar)
        bDefOe = DefSifOE
        bDefNar = DefSifNar
    End Sub

    ''' <summary>
    ''' Reads the first Konfig row into the option fields. Any exception closes the reader if it was
    ''' opened, shows the message and returns False, leaving the fields not yet read at their
    ''' defaults.
    ''' </summary>
    Private Function InicParamOdKonfig() As Boolean
        Dim Citac As SqlDataReader
        Dim SqlCmd As New SqlCommand
        Dim Otvoren As Boolean = False
        Try
            With SqlCmd
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT * FROM Konfig"
                Citac = .ExecuteReader()
                ' Set only once ExecuteReader succeeded, so the Catch block closes the reader only
                ' when one exists.
                Otvoren = True
            End With
            With Citac
                .Read()
                PakuvMaska = TekParam.ZemiStrOdReader("pakuv_maska", Citac)
                PakuvOpc = ""
                TrosPakuv = TekParam.ZemiStrOdReader("tros_pakuv", Citac)
                KutijaNar = TekParam.ZemiStrOdReader("kutija_nar", Citac)
                ZabrNeaktArt = TekParam.ZemiStrOdReader("zabr_neakt_art", Citac)
                RabatOdPodgr = TekParam.ZemiStrOdReader("rabat_od_podgr", Citac)
                NarRabatVleziFlex = TekParam.ZemiStrOdReader("nar_rabat_vlezi_flex", Citac)
                RabatOdKom = TekParam.ZemiStrOdReader("rabat_od_kom", Citac)
                KasaOdKom = TekParam.ZemiStrOdReader("kasa_od_kom", Citac)
                RokOdKom = TekParam.ZemiStrOdReader("rok_od_kom", Citac)
                KomercOdKom = TekParam.ZemiStrOdReader("komerc_od_kom", Citac)
                CenaOdKom = TekParam.ZemiStrOdReader("cena_od_kom", Citac)
                PecNaracPoLok = TekParam.ZemiStrOdReader("pecnaracpolok", Citac)
                NarZabrNamCena = TekParam.ZemiStrOdReader("nar_zabr_nam_cena", Citac)
                CeniKomintTend = TekParam.ZemiStrOdReader("ceni_komint_dog", Citac)
                SegaCeniKomintTend = False

                ForsLokPraznaPecNar = TekParam.ZemiStrOdReader("fors_lok_prazna_pecnar", Citac)
                FixCenaNar = TekParam.ZemiIntOdReader("fix_cena_nar", Citac)
                bForsKomerc = TekParam.ZemiStrOdReader("nar_fors_komerc", Citac)
                bForsDat = TekParam.ZemiStrOdReader("nar_fors_dat", Citac)
                bNarSamoDat = TekParam.ZemiStrOdReader("nar_samo_dat", Citac)
                ' Integer settings become text, so an unset value of 0 becomes "0", not "";
                ' for the second default type "0" is turned into "", since it means none.
                bDefOe = TekParam.ZemiIntOdReader("nar_brz_oe", Citac).ToString
                bDefNar = TekParam.ZemiIntOdReader("nar_brz_dok", Citac).ToString
                bDefNar2 = TekParam.ZemiIntOdReader("nar_brz_dok2", Citac).ToString
                If bDefNar2 = "0" Then
                    bDefNar2 = ""
                End If
                KontrPovNarKup = TekParam.ZemiStrOdReader("kontr_pov_nar_kup", Citac)
                RabatNeLokac = TekParam.ZemiStrOdReader("rabat_ne_lokac", Citac)
                acRabatNeLokac = RabatNeLokac.Split(",")
                ' String.Split always returns at least one element, so this sets True here.
                ' CistNov then clears it when that element is empty.
                RabatOgrLokacIma = CType(IIf(acRabatNeLokac Is Nothing OrElse UBound(acRabatNeLokac) < 0, False, True), Boolean)
                PodgSlobFix = TekParam.ZemiStrOdReader("podg_slob_fix", Citac)
                acPodgSlobFix = PodgSlobFix.Split(",")
                ' Same rule as the location list: True after reading, cleared later by CistNov for
                ' an empty setting.
                PodgSlobFixIma = CType(IIf(acPodgSlobFix Is Nothing OrElse UBound(acPodgSlobFix) < 0, False, True), Boolean)

                bVednasLimit = TekParam.ZemiStrOdReader("komint_vednas_limit", Citac)
                bPrikSaldoVednas = TekParam.ZemiStrOdReader("prik_saldo_vednas", Citac)
                bFixCGotovina = TekParam.ZemiStrOdReader("fix_c_gotov", Citac)
                ' Example: "4" or "x" becomes "", which turns AdjGotovina off; "2" is kept.
                If bFixCGotovina <> "" AndAlso bFixCGotovina <> "1" AndAlso bFixCGotovina <> "2" _
                         AndAlso bFixCGotovina <> "3" Then
                    bFixCGotovina = ""
                End If
                ' Trimmed so the values compare cleanly in the item checks that read them.
                PosFraGrupa = TekParam.ZemiStrOdReader("posfragrupa", Citac).Trim
                PosFraTipNar = TekParam.ZemiStrOdReader("posfratipnar", Citac).Trim
                RabatPodgrTend = TekParam.ZemiStrOdReader("rabat_podgr_tend", Citac)
                SpecRabatMod = TekParam.ZemiStrOdReader("specrabat", Citac)
                SpecGrpCenKom = TekParam.ZemiStrOdReader("spec_grp_cen_kom", Citac)
                NarBezVredn = TekParam.ZemiStrOdReader("nar_bez_vredn", Citac)
                CenKomRabatTend = TekParam.ZemiStrOdReader("cen_kom_rabat", Citac)
                CenKomRabat0Spec = TekParam.ZemiStrOdReader("cen_kom_rabat0_spec", Citac)
                NarMarza = TekParam.ZemiStrOdReader("nar_marza", Citac)
                PrikTezStavka = TekParam.ZemiStrOdReader("dok_prik_tez", Citac)
                GarKrijNar = TekParam.ZemiStrOdReader("gar_krij_nar", Citac)
                bPredlDefNar = TekParam.ZemiStrOdReader("predl_def_nar", Citac)
                TendCeniTipd = TekParam.ZemiStrOdReader("tend_ceni_tipd", Citac).Trim
                ' Split after trimming; an empty setting still yields one empty element.
                acTendCeniTipd = TendCeniTipd.Split(",")


                CeniTendNeto = TekParam.ZemiStrOdReader("ceni_tend_neto", Citac)
                MozeC0Izlez = TekParam.ZemiStrOdReader("moze_c0_izl", Citac)
                KomercBrzNar = TekParam.ZemiStrOdReader("komerc_brznar", Citac)
                PredlNarPoOdjava = TekParam.ZemiStrOdReader("PredlNarPoOdjava", Citac)
                bDefDatNarPlusDena = TekParam.ZemiIntOdReader("DefDatNar", Citac)
                PredlNarOdZal0 = TekParam.ZemiStrOdReader("nar_od_zal0", Citac)
                bDatNarDatIspor = TekParam.ZemiStrOdReader("DatNarDatIspor", Citac)
                OsnCenKom = TekParam.ZemiStrOdReader("osn_cen_kom", Citac)
                bZatvNar = TekParam.ZemiStrOdReader("ZatvNar", Citac)
                CijaFakt = TekParam.ZemiStrOdReader("CijaFakt", Citac).Trim
                DozvTipNarProd = TekParam.ZemiStrOdReader("DozvTipNarProd", Citac).Trim
                PovRabatiVoGrid = TekParam.ZemiStrOdReader("PovRabatiVoGrid", Citac)
                KanalKupBezKolicRabat = TekParam.ZemiStrOdReader("KanalKupBezKolicRabat", Citac)

                UslCeniFixMap = TekParam.ZemiStrOdReader("usl_ceni_fix_map", Citac)
                ' A setting made only of spaces counts as absent.
                If UslCeniFixMap.Trim <> "" Then
                    UslCeniFixIma = True
                Else
                    UslCeniFixIma = False
                End If
                RezZalSporedTipNar = TekParam.ZemiStrOdReader("RezZalSporedTipNar", Citac)
                BO_Dob = TekParam.ZemiStrOdReader("Bo_Dob", Citac)
                ' The reader is closed on the success path here and on the failure path in Catch,
                ' so the shared connection is free for the next command.
                .Close()
            End With
        Catch ex As Exception
            If Otvoren Then
                Citac.Close()
            End If
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function

#Region " Override-ed Forma Metodi "

    ''' <summary>
    ''' Record navigation buttons are always disabled on this form.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The review button is always disabled on this form.
    ''' </summary>
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Preview navigation is refused while the item grid reports itself active.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If MatStavki.bAktiven Then
            Return False
        End If
        Return True
    End Function

    '*************************************************************************************
    '**********        NacrtajEkran
    '*************************************************************************************
    Protected Overrides Sub NacrtajEkran()
        ' Lays out the header in two groups. Which fields are added depends on GarKrijNar,
        ' bNarSamoDat, bForsDat, PovekeSmetki, NarMarza and PodTipNar, so the Validated handlers
        ' only fire for fields that are placed.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-naracki", VisinaForma, fontTekNum, 9, SirinaForma)
        SetirajParamForma(TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPoleOpis("m-SifOE", 3, lblSifra_oe, txtSifra_oe, lblImeOrg, 30)
        DodPoleOpis("m-SifNar", 3, lblSifra_nar, txtSifra_nar, lblImeDok, 30)
        DodPole("p-br_naracka", 6, lblBroj_nar, txtBroj_nar)
        DodPoleOpis("mp-Sifra_dob", 6, lblSifra_kup, txtSifra_kup, lblImeKup, 30)
        DodPole("m-obj", 30, lblSifra_Obj, lstObj)
        ZavrsiGroup(624)
        NovGroup(grboxEkst)
        ' With "D" the description takes the full width (22); otherwise it is 13 wide and the
        ' guarantee amount is shown to its right.
        If GarKrijNar = "D" Then
            DodPole("m-opis", 22, lblIdentif_br, txtIdentif_br)
        Else
            DodPole("m-opis", 13, lblIdentif_br, txtIdentif_br)
            DodPoleDesno("mp-garancija", 25, lblGarancija, lbltxtGarancija)
        End If
        ' Date-only layout: delivery date plus a one-digit shift, and nothing else in this group.
        If bNarSamoDat = "D" Then
            DodPole("m-dat-ispor", 8, lblDatum_dok, txtDatum_dok)
            DodPole("m-koja-isporaka", 2, lblSmena, txtSmena, lblPrvaVtora, "m-prva-vtora")
        Else
            Dim DefNazDatNar As String
            ' With bForsDat "D" no date field is placed, only the level.
            If bForsDat = "D" Then
                DodPoleOpis("mp-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
            Else
                DefNazDatNar = "p-dat_naracka"
                ' Only the label resource key changes; the same date control is used in both
                ' cases.
                If bDatNarDatIspor = "D" Then
                    DefNazDatNar = "m-dat-ispor"
                End If
                DodPole(DefNazDatNar, 8, lblDatum_dok, txtDatum_dok)
                DodPoleDesnoOpis("mp-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
            End If
            DodPole("mp-Rok", 4, lblRok, txtRok)
            DodPoleDesno("mp-Datum_dosp", 8, lblDatum_dosp, txtDatum_dosp)
            ' "D" and "K" produce the same account selector with a fixed 130-pixel description
            ' label.
            If TekParam.PovekeSmetki = "D" Then
                DodPoleOpis("m-kojasmetka", 2, lblKojaSmetka, txtKojaSmetka, lblKojaSmetkaOpis, 10)
                lblKojaSmetkaOpis.AutoSize = False
                lblKojaSmetkaOpis.Width = 130
            ElseIf TekParam.PovekeSmetki = "K" Then
                DodPoleOpis("m-kojasmetka", 2, lblKojaSmetka, txtKojaSmetka, lblKojaSmetkaOpis, 10)
                lblKojaSmetkaOpis.AutoSize = False
                lblKojaSmetkaOpis.Width = 130
            End If
            DodPole("mp-Uces", 5, lblUces, txtUces)
            DodPoleDesno("mp-Kasa", 5, lblKasa, txtKasa)
            DodPoleOpis("mp-Sifra_pat", 4, lblSifra_Pat, txtSifra_Pat, lblImePat, 15)
            ' The balance label exists for both display modes; its text and colour are set in
            ' txtSifra_kup_Validated.
            If bPrikSaldoVednas = "D" OrElse bPrikSaldoVednas = "G" Then
                DodPoleDesno("p-saldo", 13, lblSaldo, lbltxtSaldo)
                lbltxtSaldo.Font = New System.Drawing.Font(fontTekNum, 10)
            End If
        End If
        ZavrsiGroup(624)
        NovBezGroup()
        If NarMarza = "U" Then
            DodPoleMe("mp-ProcMarza", 5, lblProcMarza, txtProcMarza)
        End If
        ' Sub-type "S" gets no tax checkboxes. The TabStop lines below still touch those controls.
        If PodTipNar <> "S" Then
            DodPoleMe("mp-So_danok", 2, lblSoDanok, chkSoDanok)
            DodPoleMeDesnoSkr("mp-So_magdanok", 2, lblMagSoDanok, chkMagSoDanok, 1)
            DodPoleMeDesnoSkr("mp-platen-ddv", 2, lblPlatenDDV, chkPlatenDDV, 2)
            ' Moves the VAT label 40 pixels left so it fits beside the other checkbox.
            lblPlatenDDV.Location = New Point(lblPlatenDDV.Location.X - 40, lblPlatenDDV.Location.Y)
            lblPlatenDDV.AutoSize = True
        End If
        chkMagSoDanok.TabStop = False
        chkPlatenDDV.TabStop = False
        ' Marks OE, order type and number as parts of the document key.
        txtSifra_oe.DelOdKluc = True
        txtSifra_nar.DelOdKluc = True
        txtBroj_nar.DelOdKluc = True

        lstObj.Height = 400
        ' Free text starts collapsed and is added straight to the form so its expanded size can
        ' overlay the groups.
        SlobTekstLok(False)
        Me.Controls.Add(SlobTekst)

        SlobTekstLokUsl(False)
        Me.Controls.Add(SlobTekstUsl)

        'NedNar
        cmdNedNar.Location = New Point(650, 150)
        ' The weekly-order button is configured here but added to the form for only one KojaFirma
        ' value.
        cmdNedNar.Size = New Size(120, 35)
        cmdNedNar.Text = resTek.GetStrRob("cmd-nednar")
        cmdNedNar.TabStop = False
        cmdNedNar.BackColor = Color.FromArgb(&HBD, &HBD, &HD6)
        cmdNedNar.FlatStyle = FlatStyle.Flat
        cmdNedNar.TextAlign = ContentAlignment.MiddleCenter
        If TekParam.KojaFirma = "ELBELIA" Then
            Me.Controls.Add(cmdNedNar)
        End If

        '*********         Scanpal  ******************
        cmdScanpal.Location = New Point(650, 200)
        ' Scanpal button is configured but not added to Controls here; PrevzOdScanpalAct exits
        ' when it has no parent.
        cmdScanpal.Size = New Size(120, 35)
        cmdScanpal.Text = resTek.GetStrRob("cmd-scanpal")
        cmdScanpal.TabStop = False
        cmdScanpal.BackColor = Color.FromArgb(&HBD, &HBD, &HD6)
        cmdScanpal.FlatStyle = FlatStyle.Flat
        cmdScanpal.TextAlign = ContentAlignment.MiddleCenter
        '**************************  Prof-ra  *********************************
        cmdOdProfra.Location = New Point(650, 250)
        cmdOdProfra.Size = New Size(120, 35)
        cmdOdProfra.Text = resTek.GetStrRob("cmd-od-profra")
        cmdOdProfra.TabStop = False
        cmdOdProfra.BackColor = Color.FromArgb(&HBD, &HBD, &HD6)
        cmdOdProfra.FlatStyle = FlatStyle.Flat
        cmdOdProfra.TextAlign = ContentAlignment.MiddleCenter
        ' The proforma-copy button is always added.
        Me.Controls.Add(cmdOdProfra)

        '**************************  PredlOdOdjava  *********************************
        With cmdPredlOdOdjava
            .Location = New Point(650, 300)
            .Size = New Size(120, 35)
            .Text = resTek.GetStrRob("p-odj")
            .TabStop = False
            .BackColor = Color.FromArgb(&HBD, &HBD, &HD6)
            .FlatStyle = FlatStyle.Flat
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        ' The suggestion-from-sales button appears only when PredlNarPoOdjava is set.
        If PredlNarPoOdjava <> "" Then
            Me.Controls.Add(cmdPredlOdOdjava)
        End If
        '**************************  PredlOdZalZero  *********************************
        With cmdPredlOdZal0
            .Location = New Point(650, 350)
            .Size = New Size(120, 35)
            .Text = resTek.GetStrRob("p-zal0")
            .TabStop = False
            .BackColor = Color.FromArgb(&HBD, &HBD, &HD6)
            .FlatStyle = FlatStyle.Flat
            .TextAlign = ContentAlignment.MiddleCenter
        End With
        ' The zero-stock suggestion button appears only when nar_od_zal0 is set.
        If PredlNarOdZal0 <> "" Then
            Me.Controls.Add(cmdPredlOdZal0)
        End If
        ' Title of the invoice price list, appended as the last choice in PrasajFiksniCeni when
        ' FakturnaSifrovnik is "D".
        If FakturnaSifrovnik = "D" Then
            ImeCenaFakturna = TekParam.ZemiStr("cena_naslov_fakt").Trim
        End If
    End Sub

    ''' <summary>
    ''' Runs after the layout is built. It creates MatStavki, hooks the Enter handlers and sets the
    ''' initial focus. Sub-type "S" gets fixed OE and order type and a disabled date field.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        lbltxtGarancija.BorderStyle = BorderStyle.FixedSingle
        ' Narrows the guarantee label by 140 pixels after the border is added.
        lbltxtGarancija.Width -= 140
        ' Must come before DodajHandleri and any focus change, because Pole_Enter and the
        ' Validated handlers call into MatStavki.
        MatStavki = New MaskNarStavBO(Me)
        DodajHandleri()
        ForsirajMinLocation()
        If PodTipNar = "S" Then
            PopolniOeDok()

            PopolniDrugoDef()
            ' With no second order type the type field is read-only, so focus goes to the number;
            ' otherwise the user may still pick the type.
            If bDefNar2.Trim = "" Then
                Me.ActiveControl = txtBroj_nar
            Else
                Me.ActiveControl = txtSifra_nar
            End If

        Else
            ' Only shows the default OE and type in the controls; MojNar receives them when the
            ' user validates those fields.
            If bPredlDefNar = "D" Then
                PrikOeDok()
            End If

            Me.ActiveControl = txtSifra_oe
        End If
        SlobTekst.Font = New Font(fontTek, 10)
        SlobTekstUsl.Font = New Font(fontTek, 10)
        ' Context menu is built once per load; each call appends three more items.
        SrediDesnoMeniKomint()
    End Sub

#End Region

    ''' <summary>
    ''' Attaches customer card, supplier card and customer balance actions to the right-click menu
    ''' of the customer code field.
    ''' </summary>
    Protected Sub SrediDesnoMeniKomint()
        With MeniKomint.MenuItems
            .Add(New MenuItem(resTek.GetStrRob("p-kart") & " " & _
                              resTek.GetStrRob("m-kupuvac"), New System.EventHandler(AddressOf KartKup)))
            .Add(New MenuItem(resTek.GetStrRob("p-kart") & " " & _
                              resTek.GetStrRob("m-dobavuvac"), New System.EventHandler(AddressOf KartDob)))
            .Add(New MenuItem(resTek.GetStrRob("p-saldo") & " " & _
                              resTek.GetStrRob("m-kupuvac"), New System.EventHandler(AddressOf SaldoKup)))
        End With
        txtSifra_kup.ContextMenu = MeniKomint
    End Sub

    ''' <summary>
    ''' Asks UnvFin.SaldoKup for the balance of the typed code over all transactions (SiteTrans
    ''' True), passing locals for the domestic and foreign amounts.
    ''' </summary>
    Public Sub SaldoKup(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim SifKup As String = txtSifra_kup.Text.Trim
        Dim SiteTrans As Boolean = True
        Dim SaldoDins As Decimal = 0
        Dim SaldoValuta As Decimal = 0
        UnvFin.SaldoKup(SifKup, SiteTrans, SaldoDins, SaldoValuta)


    End Sub

    ''' <summary>
    ''' Opens the card report for the code in the customer field as a customer; KartDob differs only
    ''' by the Dobavuvac argument.
    ''' </summary>
    Private Sub KartKup(ByVal sender As Object, ByVal e As System.EventArgs)
        IzvFin.KartIOS("E", txtSifra_kup.Text.Trim, "", "", DaNe.Ne, _
                KupuvacDobavuvac.Kupuvac, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", _
                DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub

    ''' <summary>
    ''' Same card report as KartKup for the same typed code, but as a supplier.
    ''' </summary>
    Private Sub KartDob(ByVal sender As Object, ByVal e As System.EventArgs)
        IzvFin.KartIOS("E", txtSifra_kup.Text.Trim, "", "", DaNe.Ne, _
                 KupuvacDobavuvac.Dobavuvac, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", _
                 DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
    End Sub

    ''' <summary>
    ''' Starts a new entry. The order is reset first, then the item grid, then the header is
    ''' refilled from the reset order.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojNar.Odnovo()

        MatStavki.StavkiOdPocetok()
        MojNar_DodeliOdObj()
        ' MojNar_DodeliOdObj just set KoiOeZalF12 from the OE field; clearing it here leaves it
        ' empty until the OE is validated again.
        KoiOeZalF12 = ""
        If PodTipNar = "S" Then
            PopolniOeDok()

            PopolniDrugoDef()
            ' Unlike DrugoLoad, the date-only layout also sends focus to the number, since the
            ' type then needs no choice.
            If bDefNar2.Trim = "" OrElse bNarSamoDat = "D" Then
                Me.ActiveControl = txtBroj_nar
            Else
                Me.ActiveControl = txtSifra_nar
            End If
        Else
            ' The default OE and type are only proposed when the OE field is usable.
            If txtSifra_oe.Visible And txtSifra_oe.Enabled Then
                If bPredlDefNar = "D" Then
                    PrikOeDok()
                End If

                Me.ActiveControl = txtSifra_oe
            End If

        End If
    End Sub

    ''' <summary>
    ''' Moves focus to the customer code, pumping the message loop before and after so pending focus
    ''' and validation events finish first.
    ''' </summary>
    Public Sub NeutralizirajPozicija()
        Application.DoEvents()
        Me.ActiveControl = txtSifra_kup
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Starts a new number for items taken over from Scanpal, then sets customer and date and
    ''' refreshes header and grid from the order.
    ''' </summary>
    Public Sub DodeliAdhOdScanpal(ByVal wBeseKup As String, ByVal wBeseDat As Date)
        Application.DoEvents()
        ' The item array is held before the next number is assigned and put back afterwards, so
        ' the order ends with the same items under the new number.
        Dim LokStavki As StaNaracki() = MojNar.Stavki
        MojNar.Broj_Nar = MojNar.SledenBroj
        MojNar.Stavki = LokStavki
        MojNar.Sifra_Kup = wBeseKup
        MojNar.Datum_dok = wBeseDat
        Application.DoEvents()
        MojNar_DodeliOdObj()
        MatStavki.ZemiStavkiOdObj(MojNar)
        Application.DoEvents()
    End Sub


#Region " Locals -> Dialog "


    ''' <summary>
    ''' Handler for the order's DodeliOdObj event; KoiOeZalF12 follows the OE shown after the
    ''' refill.
    ''' </summary>
    Protected Sub MojNar_DodeliOdObj() Handles MojNar.DodeliOdObj
        CistoMojNarDodeli()
        KoiOeZalF12 = txtSifra_oe.Text
    End Sub

    ''' <summary>
    ''' Copies the order into every header control, resolves customer data and tax flags, and loads
    ''' items for saved orders. It then blocks editing of realised, transferred, placed,
    ''' foreign-currency or closed orders.
    ''' </summary>
    Private Sub CistoMojNarDodeli()
        SegaCeniKomintTend = False
        Dim wImaObj As String
        Dim LokBazaNar As BazaNaracki = MojNar
        txtSifra_oe.Text = LokBazaNar.Sifra_oe
        txtSifra_nar.Text = LokBazaNar.Sifra_nar
        txtBroj_nar.Text = LokBazaNar.Broj_Nar
        txtSifra_kup.Text = LokBazaNar.Sifra_kup

        lstObj.BrisiCelaLista()
        ' For sub-type "K" the salesperson is shown only when KomercBrzNar is "D"; otherwise the
        ' field keeps its previous text.
        If PodTipNar = "K" Then
            If KomercBrzNar = "D" Then
                txtSifra_Pat.Text = LokBazaNar.Sifra_pat
            End If
        Else
            txtSifra_Pat.Text = LokBazaNar.Sifra_pat
        End If
        txtKojaSmetka.Text = LokBazaNar.KojaSmetka
        txtIdentif_br.Text = LokBazaNar.Identif_Br
        lbltxtGarancija.Text = ""

        ' A new date-only "S" order defaults to tomorrow and shift "1" before the controls are
        ' filled.
        If PodTipNar = "S" AndAlso bNarSamoDat = "D" AndAlso MojNar.SostObj = SostDataObj.DefiniranNov Then
            MojNar.Datum_dok = Date.Today.AddDays(1)
            MojNar.Smena = "1"
        End If
        txtDatum_dok.Value = LokBazaNar.Datum_dok
        txtSmena.Text = LokBazaNar.Smena
        txtRok.Text = LokBazaNar.Rok.ToString

        ' Due date is the document date plus the term, e.g. 10 March with Rok 30 gives 9 April.
        ' PresmDospevanje below recomputes it from the control values.
        txtDatum_dosp.Value = LokBazaNar.Datum_dok.AddDays(LokBazaNar.Rok)
        txtUces.Text = LokBazaNar.Uces.ToString
        txtKasa.Text = LokBazaNar.Kasa.ToString

        txtNivo.Text = LokBazaNar.Sifra_Nivo
        lbltxtSaldo.Text = ""
        lbltxtSaldo.BackColor = lblSaldo.BackColor
        PresmDospevanje(True)

        If LokBazaNar.DanDokCena = "D" Then
            chkSoDanok.Checked = True
        Else
            chkSoDanok.Checked = False
        End If

        If LokBazaNar.DanMagCena = "D" Then
            chkMagSoDanok.Checked = True
        Else
            chkMagSoDanok.Checked = False
        End If

        ' Kod_Danok "C" means VAT not paid, so the checkbox is unticked; any other code ticks it.
        If LokBazaNar.Kod_Danok = "C" Then
            chkPlatenDDV.Checked = False
        Else
            chkPlatenDDV.Checked = True
        End If
        ' New orders ignore the stored tax flags and take both price flags from the OE, with VAT
        ' paid ticked.
        If LokBazaNar.SostObj = SostDataObj.DefiniranNov Then
            If LokBazaNar.OEDanCena = "D" Then
                chkSoDanok.Checked = True
                chkMagSoDanok.Checked = True
            Else
                chkSoDanok.Checked = False
                chkMagSoDanok.Checked = False
            End If
            chkPlatenDDV.Checked = True
        End If

        SlobTekst.Text = LokBazaNar.TekstPosle
        SlobTekstUsl.Text = ""

        '**** Naslovi ***
        If txtSifra_nar.Text.Trim = "" Then
            lblImeDok.Text = ""
        End If
        If txtSifra_oe.Text.Trim = "" Then
            lblImeOrg.Text = ""
        End If
        If LokBazaNar.Sifra_kup.Trim <> "" Then
            ' DrugKomint is False, so customer defaults (term, discount, price list) are applied
            ' only when the order is new.
            ZemiListaObj(LokBazaNar.Sifra_kup, LokBazaNar.Sifra_obj, False, Nothing, wImaObj)
            lbltxtGarancija.Text = PresmGaranc(LokBazaNar.Sifra_kup).ToString
        End If
        lblImeKup.Text = ""
        lblImePat.Text = ""
        lblImeNivo.Text = ""

        '**** Stavki ***
        If MojNar.SostObj = SostDataObj.DefiniranOdBaza Then
            MatStavki.ZemiStavkiOdObj(MojNar)
        End If
        '**** Prekin ***
        If MojNar.SostObj = SostDataObj.DefiniranOdBaza AndAlso TekParam.IzmMatPredupredi AndAlso Not MaskOpst.DaliDaProdolziSoIzm() Then
            Ponisti_Akc()
            Exit Sub
        End If

        'Mizerno
        If LokBazaNar.Realiziran = "D" Then
            Msg.Por("RealDokNeMoze")
            Ponisti_Akc(True)
        ElseIf LokBazaNar.Prenesen = "D" Then
            MsgBox("Prenesen dokument--ne moze da se menuva")
            Ponisti_Akc(True)
        ElseIf LokBazaNar.StatDokNar = "N" Then
            MsgBox("Narackata e veke nalozena--ne moze da se menuva")
            Ponisti_Akc(True)
        ElseIf LokBazaNar.DaliDev = "D" AndAlso LokBazaNar.Sifra_Nar.Trim <> "" Then
            MsgBox("Tipot na naracka e devizen -- odi vo soodvetnata moznost vo menito")
            txtSifra_nar.Text = ""
            MojNar.Sifra_Nar = ""
            Ponisti_Akc(True)
        ElseIf bZatvNar = "D" AndAlso LokBazaNar.StatNar = "Z" Then
            MsgBox("Narackata e veke zatvorena--ne moze da se menuva")
            Ponisti_Akc(True)
        End If

        Dim VlezCena As String
        Dim VlezCenaM As String
        ' Anything other than "N", including an empty value, counts as "D".
        If LokBazaNar.VleziCena = "N" Then
            VlezCena = "N"
        Else
            VlezCena = "D"
        End If
        If LokBazaNar.VleziCenaM = "N" Then
            VlezCenaM = "N"
        Else
            VlezCenaM = "D"
        End If
        MatStavki.PredvideniCeniStavi(VlezCena, VlezCenaM)
    End Sub

    ''' <summary>
    ''' Loads the customer and refreshes customer-dependent header defaults. It fills the delivery
    ''' object list from SP_PregledKObjekti and hides it when there are no real objects. DrugKomint
    ''' True applies the defaults even to saved orders, and MozeIsporaka and Garancija are returned
    ''' to the caller.
    ''' </summary>
    Protected Sub ZemiListaObj(ByVal SifKup As String, ByVal SifObj As String, ByVal DrugKomint As Boolean _
                              , ByRef MozeIsporaka As String, ByRef Garancija As String) '26/02/2008
        Dim LokKomint As New BazaKomint
        Dim KojaObj As String
        Dim SifPat As String
        Dim UcKom As Decimal
        Dim KasaKom As Decimal
        Dim RokKom As Integer
        Dim KojaCen As String
        Dim BrObj As Integer = 0
        Dim CenaFix As Integer
        Dim Greska As Greski
        lstObj.BrisiCelaLista()

        ' If the customer is not found, KojaObj becomes "N". The list then stays empty and the
        ' order's object code is cleared below.
        If LokKomint.Podigni(SifKup, PodigniOpcii.Postoecki, Greska) Then
            With LokKomint
                MozeIsporaka = .MozeIsporaka
                Garancija = .Garancija
                KomintTipKup = .TipKup.Trim
                KojaObj = .ImaObj
                RokKom = .Rok_Dosp
                UcKom = .UcesKom
                KasaKom = .Kasa
                KojaCen = .KojaCenaKom
                bForsUcesKom = .ForsUces
                SegaCeniKomintTend = False
                SegaKomintLimit = .LimitDolzi 'Od 26/06/2014
                SegaKomintSifraTip = .Sifra_Tip
                SegaKomintUcesKol = .Uces_Kol
                ' Tender prices apply only to outgoing orders: either the customer has own prices
                ' counted by CenKolkuZaKom, or SpecGrpCenKom is "B", "R" or "2".
                If CeniKomintTend = "D" AndAlso MojNar.VlIzl = "I" Then
                    If UnvKomObj.CenKolkuZaKom(SifKup) > 0 Then
                        SegaCeniKomintTend = True
                    Else
                        If SpecGrpCenKom = "B" OrElse SpecGrpCenKom = "R" OrElse SpecGrpCenKom = "2" Then
                            SegaCeniKomintTend = True
                        End If
                    End If
                End If
            End With

            ' The term is copied only for a new order or a changed customer, and the due date is
            ' recomputed through the Validated handler.
            If RokOdKom = "D" Then
                If MojNar.SostObj = SostDataObj.DefiniranNov OrElse DrugKomint Then
                    txtRok.Text = RokKom.ToString
                    txtRok_Validated(Nothing, Nothing)
                End If
            End If
            ' Validation runs even for saved orders so MojNar.Uces matches the field. bBeseUces is
            ' updated only afterwards, so that call compares against the previous discount.
            If RabatOdKom = "D" AndAlso MojNar.VlIzl = "I" Then
                If MojNar.SostObj = SostDataObj.DefiniranNov OrElse DrugKomint Then
                    ' A zero or negative customer discount empties the field, which TxtVoDec then
                    ' stores as the order's discount.
                    If RabatOdKom = "D" AndAlso UcKom > 0 Then
                        txtUces.Text = UcKom.ToString
                    Else
                        txtUces.Text = ""
                    End If
                End If
                txtUces_Validated(Nothing, Nothing)
                bBeseUces = MojNar.Uces
            End If
            If KasaOdKom = "D" AndAlso MojNar.VlIzl = "I" Then
                If MojNar.SostObj = SostDataObj.DefiniranNov OrElse DrugKomint Then
                    If KasaOdKom = "D" AndAlso KasaKom > 0 Then
                        txtKasa.Text = KasaKom.ToString
                    Else
                        txtKasa.Text = ""
                    End If
                    txtKasa_Validated(Nothing, Nothing)
                End If
            End If
            If KomercOdKom = "D" AndAlso MojNar.VlIzl = "I" Then
                ' The salesperson is also filled when the field is empty, even on a saved order
                ' with the same customer.
                If MojNar.SostObj = SostDataObj.DefiniranNov OrElse DrugKomint OrElse txtSifra_Pat.Text.Trim = "" Then
                    txtSifra_Pat.Text = LokKomint.Sifra_pat.Trim
                    txtSifra_pat_Validated(Nothing, Nothing)
                End If
            End If

            ' First match wins: a fixed setting, then the customer's own column 1 to 6 (compared
            ' as text), then price list 1. AdjGotovina can still swap the last two.
            If FixCenaNar > 0 Then
                CenaFix = FixCenaNar
                MatStavki.PostaviVoMatstavki(CenaFix, False)
            ElseIf (CenaOdKom = "K" OrElse CenaOdKom = "S" OrElse CenaOdKom = "A") AndAlso _
            KojaCen >= "1" AndAlso KojaCen <= "6" AndAlso MojNar.VlIzl = "I" Then
                ' Both branches do the same. An order in any other state gets no price list from
                ' the customer.
                If MojNar.SostObj = SostDataObj.DefiniranNov OrElse DrugKomint Then
                    CenaFix = TxtVoInt(KojaCen)
                    AdjGotovina(CenaFix)
                    MatStavki.PostaviVoMatstavki(CenaFix, False)
                ElseIf MojNar.SostObj = SostDataObj.DefiniranOdBaza Then
                    CenaFix = TxtVoInt(KojaCen)
                    AdjGotovina(CenaFix)
                    MatStavki.PostaviVoMatstavki(CenaFix, False)
                End If
            ElseIf CenaOdKom = "K" OrElse CenaOdKom = "S" OrElse CenaOdKom = "1" OrElse CenaOdKom = "A" Then
                If MojNar.VlIzl = "I" Then
                    If MojNar.SostObj = SostDataObj.DefiniranNov OrElse DrugKomint Then
                        CenaFix = TxtVoInt("1")
                        AdjGotovina(CenaFix)
                        MatStavki.PostaviVoMatstavki(CenaFix, False)
                    ElseIf MojNar.SostObj = SostDataObj.DefiniranOdBaza Then
                        CenaFix = TxtVoInt("1")
                        AdjGotovina(CenaFix)
                        MatStavki.PostaviVoMatstavki(CenaFix, False)
                    End If
                End If
            End If
            ' Looks up the default discount for the chosen price list; CenaFix is 0 when no branch
            ' above set it.
            MojPodelArtKomUsl.NajdiRabat_Def(CenaFix.ToString, 0)
        Else
            KojaObj = "N"
        End If
        ' Only customers marked with objects query the stored procedure; the rows fill lstObj in
        ' the order returned.
        If KojaObj = "D" Then
            Dim CmdObj As New SqlCommand
            Dim kraen As String = "SP_PregledKObjekti"
            Dim Citac As SqlDataReader
            Dim UspesnoCitanje As Boolean
            Dim SifraObj As String
            Dim ImeObj As String
            Try
                With CmdObj
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = kraen
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKup))
                    .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    Citac = .ExecuteReader(CommandBehavior.Default)
                    While Citac.Read
                        SifraObj = Citac.Item("Sifra_Obj").ToString()
                        ImeObj = Citac.Item("ImeObj").ToString()
                        lstObj.Dodaj(SifraObj, ImeObj)
                        ' An entry with code "0" is listed but not counted. A customer whose only
                        ' row is "0" therefore ends with a hidden list.
                        If SifraObj <> "0" Then
                            BrObj = BrObj + 1
                        End If
                    End While
                    Citac.Close()
                    ' The return value is set only after the reader is closed.
                    If Convert.ToInt32(.Parameters("@Greska").Value) = Greski.NemaGreska Then
                        UspesnoCitanje = True
                    Else
                        UspesnoCitanje = False
                    End If
                    If UspesnoCitanje Then
                        ' Reselects the object already on the order; on a procedure error the list
                        ' is emptied and counted as zero.
                        lstObj.OdberiZapis(SifObj, False)
                    Else
                        lstObj.BrisiCelaLista()
                        BrObj = 0
                    End If
                End With
            Catch e As Exception
                UspesnoCitanje = False
                MessageBox.Show(e.GetBaseException.ToString + " " + e.Message)
                If Citac IsNot Nothing Then
                    If Not Citac.IsClosed Then
                        Citac.Close()
                    End If
                End If
            End Try
        End If
        ' With real objects the order takes the selected one. Otherwise the order's object is
        ' cleared, and a focused list is left with Tab before it is hidden.
        If BrObj > 0 Then
            MojNar.Sifra_Obj = lstObj.SelektiranaSifra
            lstObj.Visible = True
            lblSifra_Obj.Visible = True
        Else
            MojNar.Sifra_Obj = ""
            If Me.ActiveControl Is lstObj Then
                SendKeys.Send(vbTab)
            End If
            lstObj.Visible = False
            lblSifra_Obj.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' When bFixCGotovina is set, order type "11" switches to that price list except for one fixed
    ''' customer code. Example: setting "2", type "11", customer "100" gives list 2.
    ''' </summary>
    Private Sub AdjGotovina(ByRef wStaviCena As Integer)
        If bFixCGotovina <> "" Then
            Dim wTipNarOpis As String = txtSifra_nar.Text.Trim()
            If wTipNarOpis = "11" AndAlso txtSifra_kup.Text <> "555555" Then
                wStaviCena = TxtVoInt(bFixCGotovina)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Proposes the next free number only when the field is empty; sub-type "K" never proposes one.
    ''' </summary>
    Private Sub txtBroj_nar_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_nar.Enter
        If PodTipNar = "K" Then Exit Sub
        If txtBroj_nar.Text = "" Then

            txtBroj_nar.Text = MojNar.SledenBroj()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the number field in step when the order object changes its own number.
    ''' </summary>
    Private Sub MojNar_SmenetBroj() Handles MojNar.SmenetBroj
        txtBroj_nar.Text = MojNar.Broj_Nar
    End Sub

#End Region

#Region " Dialog -> Locals "
    ''' <summary>
    ''' Stores the OE and flags the grid to look at its items again; KoiOeZalF12 follows the OE.
    ''' </summary>
    Protected Sub txtSifra_oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_oe.Validated
        MojNar.Sifra_oe = txtSifra_oe.Text
        MatStavki.bGledajStavki = True
        KoiOeZalF12 = txtSifra_oe.Text
    End Sub

    ''' <summary>
    ''' Checks and stores the order type, then picks the customer or supplier label. Sub-type "P"
    ''' accepts only types listed in DozvTipNarProd, and sub-type "S" forces the default type.
    ''' </summary>
    Protected Sub txtSifra_nar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_nar.Validated
        Dim LTmp As String 'Greski
        Dim Greska As Greski
        LTmp = txtSifra_nar.Text.Trim
        If PodTipNar = "P" AndAlso LTmp <> "" Then
            ' Example: DozvTipNarProd "5,7" rejects "6" and clears both the field and the order's
            ' type. An empty setting splits to {""}, so every non-empty type is rejected.
            If Array.IndexOf(DozvTipNarProd.Split(","), LTmp) < 0 Then
                MsgBox("Nedozvolen tip na naracka")
                txtSifra_nar.Text = ""
                lblImeDok.Text = ""
                MojNar.Sifra_Nar = ""
                Exit Sub
            End If
        End If
        ' Example: bDefNar "4" with no second type turns a typed "9" into "4"; with bDefNar2 "9"
        ' the "9" is kept.
        If PodTipNar = "S" AndAlso LTmp <> bDefNar Then
            If bDefNar2.Trim = "" OrElse LTmp <> bDefNar2 Then
                LTmp = bDefNar
                txtSifra_nar.Text = LTmp
                lblImeDok.Text = ""
            End If
        End If
        MojNar.Sifra_Nar = LTmp
        Dim TipNarac As New BazaTipNar
        If TipNarac.Podigni(LTmp, PodigniOpcii.Postoecki, Greska) Then
            wSifGrNar = TipNarac.Sifra_GrNar
        End If
        ' Incoming "V" orders, and three particular type codes under one CijaFakt setting, label
        ' the partner as supplier.
        If MojNar.VlIzl = "V" OrElse ((LTmp = "94" OrElse LTmp = "95" OrElse LTmp = "96") AndAlso CijaFakt = "QUALEREX") Then
            lblSifra_kup.Text = " " & resTek.GetStrRob("mp-Sifra_dob")
        Else
            lblSifra_kup.Text = " " & resTek.GetStrRob("mp-Sifra_kup")
        End If

    End Sub

    ''' <summary>
    ''' Writes the number and reads it back, so the field shows the number as the order holds it
    ''' after assignment; sub-type "K" skips both.
    ''' </summary>
    Private Sub txtBroj_nar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_nar.Validated
        If PodTipNar = "K" Then Exit Sub

        MojNar.Broj_Nar = txtBroj_nar.Text
        txtBroj_nar.Text = MojNar.Broj_Nar
    End Sub

    Private Sub txtToc200_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtToc200.Validated
        MojNar.Toc200 = CType(txtToc200.Text, Decimal)
    End Sub

    ''' <summary>
    ''' Free text is stored on the order only when the box is validated.
    ''' </summary>
    Private Sub SlobTekst_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Validated
        MojNar.TekstPosle = SlobTekst.Text
    End Sub

    Private Sub SlobTekstUsl_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstUsl.Validated
        ' The conditions text is handed to the item grid rather than to MojNar.
        MatStavki.SlobTekstSmesti()

    End Sub
    Private Sub SlobTekst_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Enter
        ' Entering either free-text box expands it and leaving collapses it, so the large size
        ' lasts only while it has focus.
        SlobTekstLok(True)
    End Sub
    Private Sub SlobTekstUsl_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstUsl.Enter
        SlobTekstLokUsl(True)
    End Sub


    Private Sub SlobTekst_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Leave
        SlobTekstLok(False)
    End Sub
    Private Sub SlobTekstUsl_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstUsl.Leave
        SlobTekstLokUsl(False)
    End Sub
    ''' <summary>
    ''' Expanded, the box moves to the top left at 765x205 and is brought to front over the header.
    ''' Collapsed, it returns to the 210x45 corner slot behind other controls; SlobTekstRasiren
    ''' records which.
    ''' </summary>
    Private Sub SlobTekstLok(ByVal Rasiren As Boolean)
        If Rasiren Then
            SlobTekst.Location = New Point(16, 100)            'Koga e multy
            SlobTekst.Size = New Size(765, 205)
            SlobTekst.BringToFront()
            SlobTekst.SelectionLength = 0
            SlobTekstRasiren = True
        Else


            SlobTekst.Location = New Point(650, 85)
            SlobTekst.Size = New Size(210, 45)
            SlobTekst.SendToBack()
            SlobTekstRasiren = False
        End If
    End Sub
    ''' <summary>
    ''' Same expand and collapse scheme for the conditions text, between a 265x150 box at the lower
    ''' left and a 310x45 strip at the lower right.
    ''' </summary>
    Private Sub SlobTekstLokUsl(ByVal Rasiren As Boolean)
        If Rasiren Then
            SlobTekstUsl.Location = New Point(16, 435)
            SlobTekstUsl.Size = New Size(265, 150)
            SlobTekstUsl.BringToFront()
            SlobTekstUsl.SelectionLength = 0
            SlobTekstRasirenUsl = True
        Else
            SlobTekstUsl.Location = New Point(550, 535)
            SlobTekstUsl.Size = New Size(310, 45)
            SlobTekstUsl.SendToBack()
            SlobTekstRasirenUsl = False
        End If
    End Sub

    ''' <summary>
    ''' Stores the customer, reloads its data and objects, refuses or warns about customers barred
    ''' from delivery, then refreshes the balance label. The change flag compares with the code
    ''' captured on Enter, so defaults are reapplied only when the customer really changed.
    ''' </summary>
    Private Sub txtSifra_kup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_kup.Validated
        Dim Nov_SifraKup As String
        Dim TrebaMisliLimit As Boolean
        Dim SaldoDins As Decimal
        Dim SaldoValutni As Decimal
        Dim NovSaldo As Decimal
        Dim MozeIsporaka As String
        Dim Garancija As String
        With MojNar
            .Sifra_kup = txtSifra_kup.Text
            ' An empty customer sends focus back unless NeVnesenKom(True) returns True after the
            ' user's answer; order types marked "3" are exempt.
            If .Sifra_Kup.Trim = "" AndAlso .SostObj <> SostDataObj.Nedefiniran AndAlso .OdiVo_Sifra_Dok_Sifra_Za <> "3" _
                    AndAlso Not NeVnesenKom(True) Then
                txtSifra_kup.Focus()
            End If
            Nov_SifraKup = .Sifra_Kup.Trim
            If Nov_SifraKup <> "" Then
                TrebaMisliLimit = True
                If Nov_SifraKup = bBeseSifraKup Then
                    TrebaMisliLimit = False
                End If

                ZemiListaObj(.Sifra_kup, .Sifra_obj, TrebaMisliLimit, MozeIsporaka, Garancija)
                lbltxtGarancija.Text = PresmGaranc(.Sifra_Kup).ToString
                ' For outgoing orders "N" or "B" blocks delivery. With SifAvtoDel "D" it only
                ' warns; otherwise the customer is cleared.
                If MozeIsporaka = "N" OrElse MozeIsporaka = "B" Then
                    If MojNar.VlIzl = "I" Then
                        If TekParam.SifAvtoDel = "D" Then
                            MsgBox("Ne e dozvoleno da se isporacuva na komintentot (osven za na gotovo)")
                        Else
                            MsgBox("Ne e dozvoleno da se isporacuva na komintentot")
                            .Sifra_kup = ""
                            txtSifra_kup.Text = ""
                        End If
                    End If
                End If
            End If
        End With

        If bPrikSaldoVednas = "D" OrElse bPrikSaldoVednas = "G" Then
            If MojNar.Sifra_Kup <> "" Then
                ' "G" with no limit shows nothing. Example: balance 1500 and limit 2000 show "1500
                ' (L:2000)" in pink.
                If bPrikSaldoVednas = "G" AndAlso SegaKomintLimit = 0 Then
                    lbltxtSaldo.Text = ""
                    lbltxtSaldo.BackColor = lblSaldo.BackColor
                Else
                    UnvFin.SaldoKup(txtSifra_kup.Text.Trim, False, SaldoDins, SaldoValutni)
                    If bPrikSaldoVednas = "G" Then
                        lbltxtSaldo.Text = SaldoDins.ToString & " (L:" & SegaKomintLimit.ToString & ")"
                        lbltxtSaldo.BackColor = Color.HotPink
                    Else
                        lbltxtSaldo.Text = SaldoDins.ToString & " (" & SaldoValutni.ToString & ")"
                        ' In "D" mode a positive foreign part turns pink, otherwise a positive
                        ' domestic balance turns yellow, otherwise the normal colour.
                        If SaldoValutni > 0 Then
                            lbltxtSaldo.BackColor = Color.HotPink
                        ElseIf SaldoDins > 0 Then
                            lbltxtSaldo.BackColor = Color.Yellow
                        Else
                            lbltxtSaldo.BackColor = lblSaldo.BackColor
                        End If
                    End If
                End If
            Else
                lbltxtSaldo.Text = ""
                lbltxtSaldo.BackColor = lblSaldo.BackColor
            End If
        End If
    End Sub

    ''' <summary>
    ''' Remembers the object so validation can tell whether the choice changed.
    ''' </summary>
    Private Sub lstObj_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObj.Enter
        bBeseSifraObj = MojNar.Sifra_obj
    End Sub

    ''' <summary>
    ''' Stores the chosen object. For outgoing orders with KomercOdKom "D", a new order or a changed
    ''' object takes its salesperson from the object, or from the customer when the object has none.
    ''' </summary>
    Protected Sub lstObj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObj.Validated

        MojNar.Sifra_Obj = lstObj.SelektiranaSifra()

        If KomercOdKom = "D" AndAlso MojNar.VlIzl = "I" Then
            If MojNar.SostObj = SostDataObj.DefiniranNov OrElse _
                    MojNar.Sifra_Obj <> bBeseSifraObj Then
                Dim BazaKObj As New BazaKObj
                Dim Greska As Greski
                If BazaKObj.Podigni(MojNar.Sifra_Kup, MojNar.Sifra_Obj, PodigniOpcii.Postoecki, Greska) Then
                    Dim LPat As String = BazaKObj.Sifra_Pat.Trim
                    If LPat = "" Then
                        Dim LokKomint As New BazaKomint
                        If LokKomint.Podigni(MojNar.Sifra_Kup, PodigniOpcii.Postoecki, Greska) Then
                            LPat = LokKomint.Sifra_pat.Trim
                        End If
                    End If
                    txtSifra_Pat.Text = LPat
                    txtSifra_pat_Validated(Nothing, Nothing)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called from code with sender Nothing, so only a user validation in sub-type "S" jumps
    ''' straight to the article field.
    ''' </summary>
    Private Sub txtSifra_pat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Pat.Validated
        MojNar.Sifra_Pat = txtSifra_Pat.Text
        If PodTipNar = "S" And Not sender Is Nothing Then
            Me.ActiveControl = MatStavki.txtSifraArt
        End If
    End Sub

    ''' <summary>
    ''' Stores the chosen account code on the order.
    ''' </summary>
    Private Sub txtKojaSmetka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojaSmetka.Validated
        MojNar.KojaSmetka = txtKojaSmetka.Text
    End Sub

    Private Sub txtIdentif_br_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIdentif_br.Validated
        ' The identification text is stored before the fixed price buttons are handled.
        MojNar.Identif_Br = txtIdentif_br.Text
        ' NorrelorFix "N" enables the fixed-price buttons without asking, "Z" disables them, and any
        ' other value enables them and asks which list to use.
        If PrasajFiksni Then
            If MojNar.NorrelorFix = "N" Then
                MatStavki.DozvBtnFix(True)
            ElseIf MojNar.NorrelorFix = "Z" Then
                MatStavki.DozvBtnFix(False)
            Else
                MatStavki.DozvBtnFix(True)
                PrasajFiksniCeni()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the date-only layout uses the shift; after it, focus moves to the article field.
    ''' </summary>
    Private Sub txtSmena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSmena.Validated
        If bNarSamoDat = "D" Then
            MojNar.Smena = txtSmena.Text
            Me.ActiveControl = MatStavki.txtSifraArt
        End If
    End Sub
    ''' <summary>
    ''' Offers the fixed price lists for outgoing orders with the current grid button preselected,
    ''' then checks the chosen button. Codes are 1 to CeniFixKolku for the fixed lists, CeniFixKolku
    ''' + 1 for list 0 and CeniFixKolku + 2 for the invoice list.
    ''' </summary>
    Public Sub PrasajFiksniCeni()
        If CeniFixKolku > 0 AndAlso MojNar.VlIzl = "I" Then
            Dim Cenovnici() As String

            ' Example: with 2 fixed lists and button 0 checked, the dialog opens on entry 3.
            Dim KojaF As Integer = 0
            If MatStavki.btnCena1.Checked Then
                KojaF = 1
            ElseIf MatStavki.btnCena2.Checked Then
                KojaF = 2
            ElseIf MatStavki.btnCena3.Checked Then
                KojaF = 3
            ElseIf MatStavki.btnCena0.Checked Then
                KojaF = TekParam.CeniFixKolku + 1
            ElseIf MatStavki.btnFakturna.Checked Then
                KojaF = TekParam.CeniFixKolku + 2
            End If
            Dim ImeCen() As String
            ' Sub-type "K" lists only the fixed lists when there are any, so entry positions
            ' differ from the codes.
            If PodTipNar = "K" Then
                If TekParam.CeniFixKolku = 3 Then
                    ImeCen = New String() {CenaNaslov1, CenaNaslov2, CenaNaslov3}
                    Cenovnici = ImeCen
                ElseIf TekParam.CeniFixKolku = 2 Then
                    ImeCen = New String() {CenaNaslov1, CenaNaslov2}
                    Cenovnici = ImeCen
                ElseIf TekParam.CeniFixKolku = 1 Then
                    ImeCen = New String() {CenaNaslov1}
                    Cenovnici = ImeCen
                Else
                    ImeCen = New String() {CenaNaslov0}
                    Cenovnici = ImeCen
                End If
            Else
                If TekParam.CeniFixKolku = 3 Then
                    ImeCen = New String() {CenaNaslov1, CenaNaslov2, CenaNaslov3, TekParam.CenaNaslov0}
                    Cenovnici = ImeCen
                ElseIf TekParam.CeniFixKolku = 2 Then
                    ImeCen = New String() {CenaNaslov1, CenaNaslov2, CenaNaslov0}
                    Cenovnici = ImeCen
                ElseIf TekParam.CeniFixKolku = 1 Then
                    ImeCen = New String() {CenaNaslov1, CenaNaslov0}
                    Cenovnici = ImeCen
                Else
                    ImeCen = New String() {CenaNaslov0}
                    Cenovnici = ImeCen
                End If
            End If
            If TekParam.FakturnaSifrovnik = "D" Then
                ' The invoice list is appended last, e.g. {1, 2, 0, invoice} for two fixed lists
                ' outside "K".
                ReDim Preserve Cenovnici(UBound(Cenovnici) + 1)
                Cenovnici(UBound(Cenovnici)) = ImeCenaFakturna
            End If
            If OpciiGrp("koi-fix-ceni", Cenovnici, KojaF) Then
                ' For "K" the list has no CenaNaslov0 entry, so the entries after the fixed lists
                ' come back one lower than their codes.
                If PodTipNar = "K" AndAlso TekParam.CeniFixKolku > 0 AndAlso KojaF > TekParam.CeniFixKolku Then KojaF += 1
                ' List 0 is tested first. With one fixed list, code 2 is list 0 and never reaches
                ' the btnCena2 branch.
                If KojaF = TekParam.CeniFixKolku + 1 Then
                    MatStavki.btnCena0.Checked = True
                ElseIf KojaF = 1 Then
                    MatStavki.btnCena1.Checked = True
                ElseIf KojaF = 2 Then
                    MatStavki.btnCena2.Checked = True
                ElseIf KojaF = 3 Then
                    MatStavki.btnCena3.Checked = True
                ElseIf KojaF = TekParam.CeniFixKolku + 2 Then
                    MatStavki.btnFakturna.Checked = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Due date is recomputed from the control values before the date is stored.
    ''' </summary>
    Private Sub txtDatum_dok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_dok.Validated
        PresmDospevanje(True)
        MojNar.Datum_dok = txtDatum_dok.Value
    End Sub

    ''' <summary>
    ''' Term changes move the due date; due date changes move the term, and both store the term on
    ''' the order.
    ''' </summary>
    Private Sub txtRok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRok.Validated
        PresmDospevanje(True)
        MojNar.Rok = TxtVoInt(txtRok.Text)
    End Sub
    Private Sub txtDatum_dosp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_dosp.Validated
        PresmDospevanje(False)
        MojNar.Rok = TxtVoInt(txtRok.Text)
    End Sub
    ''' <summary>
    ''' Without commercial conditions, a changed discount on a grid with items asks, defaulting to
    ''' yes, whether to apply it to every item.
    ''' </summary>
    Private Sub txtUces_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUces.Validated
        MojNar.Uces = TxtVoDec(txtUces.Text)
        If Not MojPodelArtKomUsl.ImaUslovi Then
            If MojNar.Uces <> bBeseUces AndAlso MatStavki.ImaBaremEdenArtiklPriblizno Then
                If Msg.Norrelor("rabat-na-site", DaNe.Da) Then
                    MatStavki.PostaviRabat(MojNar.Uces)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the cash discount from the field.
    ''' </summary>
    Private Sub txtKasa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKasa.Validated
        MojNar.Kasa = TxtVoDec(txtKasa.Text)
    End Sub
    ''' <summary>
    ''' When the option is locked ("N") a changed tick is reverted to the Enter value with a beep
    ''' and message; otherwise "D" or "N" is stored.
    ''' </summary>
    Private Sub chkMagSoDanok_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMagSoDanok.Validated
        If MagCenaDozvDanOpc = "N" Then
            If bBeseMagSoDanok <> chkMagSoDanok.Checked Then
                Beep()
                chkMagSoDanok.Checked = bBeseMagSoDanok
                Msg.Por("OpcNeMoze")
            End If
        Else
            If chkMagSoDanok.Checked Then
                MojNar.DanMagCena = "D"
            Else
                MojNar.DanMagCena = "N"
            End If
        End If
        Me.ActiveControl = MatStavki.txtSifraArt

    End Sub

    ''' <summary>
    ''' Mirror of the load rule: ticked stores "" and unticked stores "C"; focus then returns to the
    ''' article field.
    ''' </summary>
    Private Sub chkPlatenDDV_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPlatenDDV.Validated
        If chkPlatenDDV.Checked Then
            MojNar.Kod_Danok = ""
        Else
            MojNar.Kod_Danok = "C"
        End If
        Me.ActiveControl = MatStavki.txtSifraArt
    End Sub

    ''' <summary>
    ''' Stores "D" or "N" for tax-inclusive document prices and returns focus to the article field.
    ''' </summary>
    Private Sub chkSoDanok_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSoDanok.Validated
        If chkSoDanok.Checked Then
            MojNar.DanDokCena = "D"
        Else
            MojNar.DanDokCena = "N"
        End If
        Me.ActiveControl = MatStavki.txtSifraArt
    End Sub

    ''' <summary>
    ''' Captures the checkbox state so a refused change can be undone.
    ''' </summary>
    Private Sub ChkMagSoDanok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMagSoDanok.Enter
        bBeseMagSoDanok = chkMagSoDanok.Checked
    End Sub

    ''' <summary>
    ''' Captures the discount before editing for the change test in txtUces_Validated.
    ''' </summary>
    Private Sub txtUces_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUces.Enter
        bBeseUces = TxtVoDec(txtUces.Text)
    End Sub


#End Region

#Region " Zajkani Handleri "

    ''' <summary>
    ''' Hooks Enter on the text boxes of both header groups; controls outside those groups get no
    ''' handler.
    ''' </summary>
    Private Sub DodajHandleri()
        DodajHandleriBlok(grboxOsn)
        DodajHandleriBlok(grboxEkst)
    End Sub
    ''' <summary>
    ''' Only direct children of type OpstTextBox are hooked; boxes nested deeper in the block are
    ''' not.
    ''' </summary>
    Protected Sub DodajHandleriBlok(ByVal MojBlok As Control)
        Dim TextBox1 As System.Windows.Forms.Control
        For Each TextBox1 In MojBlok.Controls
            If TypeOf TextBox1 Is OpstTextBox Then
                AddHandler TextBox1.Enter, AddressOf Pole_Enter
            End If
        Next TextBox1
    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Each entry into a header field calls the grid's ProbajNazadStavki.
        MatStavki.ProbajNazadStavki()
    End Sub

#End Region

#Region " Pred A_Akceptiraj/ A_Brisi "

    ''' <summary>
    ''' Items are copied into the order and totals computed before any check, so every check sees
    ''' the current grid. The checks run in fixed order and the first failure returns False.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim SoDanok As String
        Dim MagSoDanok As String
        Dim PlatenDDv As String
        Dim PosFraGrNedozvPrv As Integer

        If chkSoDanok.CheckState = CheckState.Checked Then
            SoDanok = "D"
        Else
            SoDanok = "N"
        End If
        If chkMagSoDanok.CheckState = CheckState.Checked Then
            MagSoDanok = "D"
        Else
            MagSoDanok = "N"
        End If
        If chkPlatenDDV.CheckState = CheckState.Checked Then
            PlatenDDv = ""
        Else
            PlatenDDv = "C"
        End If
        MatStavki.ZacuvajStavkiVoObj(MojNar, PlatenDDv)
        MojNar.NajdiSmestiZbirovi(SoDanok, MagSoDanok, PlatenDDv)
        ' A missing customer fails unless the order type is marked "3"; the message comes from
        ' NeVnesenKom(False).
        If MojNar.Sifra_Kup.Trim = "" AndAlso MojNar.OdiVo_Sifra_Dok_Sifra_Za <> "3" Then
            NeVnesenKom(False)
            Return False
        End If
        If bForsKomerc = "D" AndAlso MojNar.Sifra_Pat.Trim = "" Then
            MsgBox("Ne e vnesen Komercijalist")
            Return False
        End If

        If PecNaracPoLok = "D" AndAlso ForsLokPraznaPecNar <> "D" Then
            If Not MatStavki.ProvPrazniLokac Then
                Return False
            End If
        End If
        ' PosFraGrNedozvPrv is filled by the grid check and not used afterwards.
        If Not MatStavki.ProvPosFraGrupa(PosFraGrNedozvPrv) Then
            Return False
        End If

        If Not MatStavki.ProvNulaKolic() Then
            Return False
        End If

        ' Subclass checks run after the item checks and before the credit limit.
        If Not UsteDrugoProveriAkc() Then
            Return False
        End If


        If bVednasLimit = "D" OrElse bVednasLimit = "Z" Then
            Dim SaldoDins As Decimal
            Dim SaldoValutni As Decimal
            Dim NovSaldo As Decimal
            If MojNar.VlIzl = "I" AndAlso MojNar.Znak > 0 AndAlso MojNar.Sifra_Kup <> "" Then
                If SegaKomintLimit > 0 Then

                    UnvFin.SaldoKup(MojNar.Sifra_Kup, False, SaldoDins, SaldoValutni)
                    ' Example: balance 8000, order total 3000, limit 10000 gives 1000, which is
                    ' over 0.9 and asks, defaulting to no; declining fails acceptance.
                    NovSaldo = SaldoDins + MojNar.Toc200 - SegaKomintLimit
                    If NovSaldo > 0.9 Then
                        If Not Msg.Norrelor("nadminat-limit", "(limit=" & SegaKomintLimit.ToString & _
                                        ") za " & NovSaldo.ToString & " den", DaNe.Ne, True) Then
                            Return False
                        End If
                    End If
                End If
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' With MozeNatamu the user is asked, defaulting to no, and the answer is returned. Otherwise
    ''' only a message is shown and True is returned.
    ''' </summary>
    Private Function NeVnesenKom(ByVal MozeNatamu As Boolean) As Boolean
        Dim KojaPor As String
        If MojNar.VlIzl = "V" Then
            KojaPor = "ne-vnesen-dob"
        Else
            KojaPor = "ne-vnesen-kup"
        End If
        If MozeNatamu Then
            Return Msg.Norrelor(KojaPor, DaNe.Ne, True)
        Else
            Msg.Kazi(KojaPor)
            Return True
        End If

    End Function

    ''' <summary>
    ''' Extra acceptance checks for derived masks; returning False stops acceptance before the
    ''' credit limit check.
    ''' </summary>
    Protected Overridable Function UsteDrugoProveriAkc() As Boolean
        Return True
    End Function

#End Region

#Region " Pred Pecati Izgled "
    ''' <summary>
    ''' Prints the order F3NarNar times (at least 1) after a dialog. With per-location printing one
    ''' run per location returned by sp_VratiLokacii repeats that count, e.g. 2 locations and 3
    ''' copies give 6 prints.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim KolkuNar As Integer
        Dim RadioButton As String
        Dim VoFFGrupa As Boolean = False
        Dim SifDok As String
        Dim SifOE As String = txtSifra_oe.Text.Trim
        KolkuNar = TekParam.ZemiInt("F3NarNar")
        If KolkuNar <= 0 Then
            KolkuNar = 1
        End If
        Dim All As New DaNe
        RadioButton = "D"
        All = DaNe.Da
        Dim VOK As Integer
        Dim SP As System.Data.SqlClient.SqlDataAdapter
        Dim KojaPecNarPoLok As String
        Dim ZacuvajF As System.Data.SqlClient.SqlDataReader
        Dim FrSma As System.Data.SqlClient.SqlCommand
        Dim MaLok() As String
        Dim ColBr As Integer
        Dim StalniF As Boolean = False

        If Not KolkuNar = 0 AndAlso Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", KolkuNar, "vredn-da-ne", RadioButton) Then
            If RadioButton = "D" Then
                All = DaNe.Da
            Else
                All = DaNe.Ne
            End If
            ' The per-location switch is read again through TekParam here, not taken from the
            ' PecNaracPoLok field.
            KojaPecNarPoLok = TekParam.ZemiStr("PecNaracPoLok")
            If KojaPecNarPoLok = "D" Then
                Dim ie, je As Integer
                Dim LoopF As Integer
                Dim IOF As Integer
                FrSma = New SqlCommand
                With FrSma
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_VratiLokacii"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_OE", CType(txtSifra_oe.Text.Trim, Int16)))
                    .Parameters.Add(New SqlParameter("@Sifra_Nar", CType(txtSifra_nar.Text.Trim, Int16)))
                    .Parameters.Add(New SqlParameter("@Broj_Nar", CType(MojNar.Broj_Nar.Trim, Int32)))
                    ZacuvajF = .ExecuteReader()
                End With
                IOF = -1
                Dim VoFF As Boolean
                While ZacuvajF.Read
                    IOF = IOF + 1
                    ReDim Preserve MaLok(IOF)
                    ' Blank locations are passed on as "X" instead of an empty string.
                    If Not Konv.ObjVoStr(ZacuvajF.Item("Lokacija")).Trim = "" Then
                        MaLok(IOF) = Konv.ObjVoStr(ZacuvajF.Item("Lokacija"))
                    Else
                        MaLok(IOF) = "X"
                    End If
                End While
                ZacuvajF.Close()

                Application.DoEvents()
                For LoopF = 0 To IOF
                    For ie = 1 To KolkuNar
                        IzvMater.Naracka("P", SifOE, txtSifra_nar.Text.Trim, MojNar.Broj_Nar.Trim, False, MaLok(LoopF), All, DaNe.Ne, DaNe.Ne, TipObrazec.Naracka)
                    Next
                Next
            Else
                Application.DoEvents()
                For je = 1 To KolkuNar
                    IzvMater.Naracka("P", SifOE, txtSifra_nar.Text.Trim, MojNar.Broj_Nar.Trim, False, "", All, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
                Next
            End If
        End If
    End Sub


#End Region
    ''' <summary>
    ''' With order placing switched on, confirming the order offers to place it at once.
    ''' </summary>
    Protected Overrides Sub PrasanjaPoPotvrdi()
        If TekParam.SistemNarNalozuv = "D" Then
            ProvNalozuvanjeOdma()

        End If
    End Sub
    Private Sub ProvNalozuvanjeOdma()
        ' A yes, which is the default, sets the order status to "Z"; a failed status change only
        ' shows a message.
        If Msg.Norrelor("nalozi-vednas", DaNe.Da) Then
            Dim NE As String = ""

            If Not ObrStatNar.StaviStatusNar(txtSifra_oe.Text, txtSifra_nar.Text, MojNar.Broj_Nar.Trim, "Z", NE) Then
                Msg.Por("Neuspesno")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Action keys for the left menu, returned to the base form.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()

        Return New String() {"a-profak", "a-devnar", "", "a-naracka_scan", _
                             "a-pec_devprofakt", "", "a-anal_naracki", _
                             "a-analmatdok", "", "a-kartkup", "a-kartdob", _
                             "h-F12", "h-MF11", "h-MF10", "h-MF9", "h-MF7", "h-MF6", "h-MF5", "h-MF4"}
    End Function


    '*********************************************************************
    '   PresmDospevanje
    '*********************************************************************

    Private Sub PresmDospevanje(ByVal PresmDatum As Boolean) 'True - presmetka datum dospevanje, False - presmetka rok
        ' Example: Rok "15" and document date 1 May give a due date of 16 May; the other branch
        ' turns 1 to 31 March back into 30.
        If PresmDatum Then
            txtDatum_dosp.Value = DateAdd(DateInterval.Day, CType(TxtVoInt(txtRok.Text), Double), txtDatum_dok.Value)
        Else
            txtRok.Text = CType(DateDiff(DateInterval.Day, txtDatum_dok.Value, txtDatum_dosp.Value), String)
        End If
    End Sub
    ''' <summary>
    ''' Stores the level code on the order.
    ''' </summary>
    Private Sub txtNivo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNivo.Validated
        MojNar.Sifra_Nivo = txtNivo.Text
    End Sub
    ''' <summary>
    ''' Once the grid has an exact article the customer field becomes read-only, except in date-only
    ''' layout or sub-type "P". The object list is shown on entry and hidden again by ZemiListaObj
    ''' when it is empty.
    ''' </summary>
    Private Sub txtSifra_kup_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_kup.Enter
        If bNarSamoDat <> "D" AndAlso PodTipNar <> "P" Then
            If MatStavki.ImaBaremEdenArtiklPrecizno Then
                txtSifra_kup.ReadOnly = True
            End If
        End If
        lblSifra_Obj.Visible = True
        lstObj.Visible = True
        bBeseSifraKup = txtSifra_kup.Text.Trim

    End Sub
    Public Sub PrevzOdDokAct()
    End Sub
    ''' <summary>
    ''' Sub-type "S" cannot change the date.
    ''' </summary>
    Private Sub PopolniDrugoDef()
        txtDatum_dok.Enabled = False
    End Sub
    ''' <summary>
    ''' Setting Text raises no Validated event, so the handlers are called directly to push the
    ''' defaults into MojNar. The type field stays editable only when a second type exists.
    ''' </summary>
    Private Sub PopolniOeDok()
        txtSifra_oe.Text = bDefOe
        txtSifra_nar.Text = bDefNar

        txtSifra_oe_Validated(Nothing, Nothing)
        txtSifra_nar_Validated(Nothing, Nothing)

        txtSifra_oe.ReadOnly = True
        If bDefNar2.Trim = "" Then
            txtSifra_nar.ReadOnly = True
        Else
            txtSifra_nar.ReadOnly = False
        End If

    End Sub
    ''' <summary>
    ''' Unlike PopolniOeDok it only fills the controls, without validation or locking.
    ''' </summary>
    Private Sub PrikOeDok()
        txtSifra_oe.Text = bDefOe
        txtSifra_nar.Text = bDefNar
    End Sub

    '****************************************** Izgled Metodi 
    Private Sub cmdNedNar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNedNar.Click
        CistoNedNar()
    End Sub
    ''' <summary>
    ''' Opens the planning action for the typed customer code.
    ''' </summary>
    Public Sub CistoNedNar()
        MeniAktSite.MeniAkt("a-planper", txtSifra_kup.Text)
    End Sub
    Private Sub cmdScanpal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdScanpal.Click
        PrevzOdScanpal()
    End Sub
    Private Sub cmdOdProfra_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOdProfra.Click
        PrevzOdProfra()
    End Sub

    ''' <summary>
    ''' Keyboard path to the Scanpal import: it runs only when the button is enabled, visible and
    ''' placed on the form.
    ''' </summary>
    Public Sub PrevzOdScanpalAct()
        If cmdScanpal.Enabled Then
            If Not cmdScanpal.Visible Then
                Exit Sub
            End If
            If cmdScanpal.Parent Is Nothing Then
                Exit Sub
            End If
            Me.ActiveControl = cmdScanpal
            PrevzOdScanpal()
        End If
    End Sub
    ''' <summary>
    ''' Keyboard path to the proforma copy with the same three guards as the Scanpal path.
    ''' </summary>
    Public Sub PrevzOdProfraAct()
        If cmdOdProfra.Enabled Then
            If Not cmdOdProfra.Visible Then
                Exit Sub
            End If
            If cmdOdProfra.Parent Is Nothing Then
                Exit Sub
            End If
            Me.ActiveControl = cmdOdProfra
            PrevzOdProfra()
        End If
    End Sub

    ''' <summary>
    ''' Imports are allowed only into a started, unsaved document.
    ''' </summary>
    Private Sub PrevzOdScanpal()

        If MojNar.SostObj = SostDataObj.DefiniranOdBaza Then
            MsgBox("Moze da se prevzema samo vo NOV dokument")
            Exit Sub
        End If
        If MojNar.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Prvo zapocni NOV dokument")
            Exit Sub
        End If

        PrevzVoZivoOdScanpal()

    End Sub

    ''' <summary>
    ''' Items from Scanpal go to the grid, then the order, then predicted prices and a grid reset.
    ''' The header refill runs before items are shown again for new orders.
    ''' </summary>
    Private Sub PrevzVoZivoOdScanpal()

        Dim SmerNar() As StaNaracki
        If ObrDokOdScanpal.PrevzGeneralnoNar(SmerNar) Then
            MatStavki.SitePodatMatStavki(SmerNar)
            MojNar.Stavki = SmerNar
            MatStavki.SrediPredvCeni()
            MatStavki.StavkiOdPocetok()
            CistoMojNarDodeli()

            If MojNar.SostObj = SostDataObj.DefiniranNov Then
                MatStavki.ZemiStavkiOdObj(MojNar)
            End If
            Me.ActiveControl = txtIdentif_br
        End If
    End Sub

    ''' <summary>
    ''' Asks for OE, type and number with defaults from settings. It rejects non-positive parts,
    ''' loads that order and copies it into the current one with linked records, then refreshes
    ''' header and grid.
    ''' </summary>
    Private Sub PrevzOdProfra()

        If MojNar.SostObj = SostDataObj.DefiniranOdBaza Then
            MsgBox("Moze da se prevzema samo vo NOV dokument")
            Exit Sub
        End If
        If MojNar.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Prvo zapocni NOV dokument")
            Exit Sub
        End If
        Dim tOe, TDok, TBr As String
        Dim Greska As Greski
        tOe = TekParam.ZemiStr("prof_prevz_oe")
        TDok = TekParam.ZemiStr("prof_prevz_dok")
        TBr = ""
        If Not Izbor.Opcii("prevz-dok", "OrgEd", tOe, "OrgEd", 3, "tipdok", TDok, "TipNarac", 3, "prevz-dok-broj", TBr, 8) Then
            MsgBox("Ne izbra nisto")
            Exit Sub
        End If
        If TxtVoInt(TBr) <= 0 OrElse TxtVoInt(tOe) <= 0 OrElse TxtVoInt(TDok) <= 0 Then
            MsgBox("Neispraven broj na dokument")
            Exit Sub
        End If

        Dim WbazNar As New BazaNaracki
        tOe = tOe.Trim
        TDok = TDok.Trim
        TBr = TBr.Trim
        If Not WbazNar.Podigni(tOe, TDok, TBr, PodigniOpcii.Postoecki, Greska) Then
            MsgBox("Prof-ra/Naracka " & UnvFormat.OeDokBroj(tOe, TDok, TBr) & " ne postoi")
            Exit Sub
        End If

        Dim PovrzZapiskaKopir As Boolean = True 'Povrzani zapiski

        MojNar.KopirajOdDrugObj(WbazNar, True, True, True, False, False, False, PovrzZapiskaKopir)

        MatStavki.StavkiOdPocetok()
        MojNar_DodeliOdObj()
        MatStavki.ZemiStavkiOdObj(MojNar)
        Me.ActiveControl = txtDatum_dok



    End Sub

    ''' <summary>
    ''' Guarantee is the negated balance of one fixed account for the customer, e.g. a balance of
    ''' -500 shows 500; with GarKrijNar "D" it is 0.
    ''' </summary>
    Private Function PresmGaranc(ByVal wSifKup As String) As Decimal
        Dim Saldo As Decimal
        If GarKrijNar = "D" Then
            Return 0
        End If
        SaldoKup2Konta(wSifKup, False, "231003", "", Saldo)
        Return -Saldo
    End Function

    ''' <summary>
    ''' For a new order, counts existing orders with the same customer, object, date and type. If
    ''' any exist it asks, defaulting to no, and cancels on no; KontrPovNarKup "N" skips the check.
    ''' </summary>
    Private Sub txtIdentif_br_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIdentif_br.Enter
        Dim BrVeke As Integer
        If KontrPovNarKup = "N" Then Exit Sub

        If MojNar.SostObj = SostDataObj.DefiniranNov Then
            BrVeke = BazaNaracki.KolkuNarackiVekeIma(MojNar.Sifra_Kup, MojNar.Sifra_Obj, MojNar.Datum_dok, MojNar.Sifra_Nar)
            If BrVeke > 0 Then
                If Not Msg.Norrelor("VekeImaNar", "(vkupno " & Str(BrVeke) & ")." _
                         & "  Da se prodolzi?", DaNe.Ne, True) Then
                    Ponisti_Akc()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Builds items from sales over a chosen period, default four days ago to yesterday, rounded to
    ''' the pack size. Example: 17 sold with pack 6 gives Round(2.83) = 3, so 18; Math.Round rounds
    ''' 2.5 to 2, so 15 gives 12.
    ''' </summary>
    Private Sub cmdPredlOdOdjava_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPredlOdOdjava.Click

        If MojNar.SostObj = SostDataObj.DefiniranOdBaza Then
            MsgBox("Moze da se prevzema samo vo NOV dokument")
            Exit Sub
        End If
        If MojNar.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Prvo zapocni NOV dokument")
            Exit Sub
        End If
        If txtSifra_kup.Text = "" Then
            MsgBox("Vnesete dobavuvac")
            Exit Sub
        End If


        Dim CmdRed As SqlCommand
        Dim KomercMozno As Decimal
        Dim ImamKomerc As Decimal
        Dim Citac As SqlDataReader
        Dim BrojStavki As Integer
        Dim LokStavki() As StaNaracki
        Dim DatOd As Date = Today.AddDays(-4)
        Dim DatDo As Date = Today.AddDays(-1)
        If Not Izbor.Opcii("predl-odprod", "m-datod", DatOd, "m-datdo", DatDo, "D") Then
            MsgBox("Ne izbra nisto")
            Exit Sub
        End If

        BrojStavki = -1
        Dim MaxonAr As Integer = 100
        ' The array grows by 100 slots as rows arrive and is cut to the real count after reading;
        ' with no rows it becomes empty and nothing changes.
        ReDim LokStavki(MaxonAr)
        CmdRed = New SqlCommand
        With CmdRed
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_Stavr_Prom_Art_n"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", txtSifra_oe.Text))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DatOd))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DatDo))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", txtSifra_kup.Text))
            Citac = .ExecuteReader
        End With
        With Citac
            While .Read
                ImamKomerc = ObjVoDec(Citac.Item("Tek_Izlez"))
                KomercMozno = ObjVoDec(Citac.Item("ImaKomerc"))
                ' Rows with no positive sold quantity are skipped; a pack size of 0 keeps the
                ' quantity unrounded.
                If ImamKomerc > 0 Then
                    If KomercMozno > 0 Then
                        ImamKomerc = Math.Round(ImamKomerc / KomercMozno, 0) * KomercMozno
                    End If
                    BrojStavki = BrojStavki + 1
                    If BrojStavki > MaxonAr Then
                        MaxonAr = MaxonAr + 100
                        ReDim Preserve LokStavki(MaxonAr)
                    End If
                    LokStavki(BrojStavki).STRBr = BrojStavki + 1
                    LokStavki(BrojStavki).STSifra_Art = CType(Citac.Item("Sifra_Art"), String)
                    LokStavki(BrojStavki).STKolic = ImamKomerc
                End If
            End While
            Citac.Close()
        End With
        MaxonAr = BrojStavki
        ReDim Preserve LokStavki(MaxonAr)
        If MaxonAr > -1 Then
            MatStavki.SitePodatMatStavki(LokStavki)
            MojNar.Stavki = LokStavki
            MatStavki.SrediPredvCeni()
            MatStavki.StavkiOdPocetok()
            CistoMojNarDodeli()

            If MojNar.SostObj = SostDataObj.DefiniranNov Then
                MatStavki.ZemiStavkiOdObj(MojNar)
            End If
            Me.ActiveControl = txtIdentif_br
        End If
    End Sub

    ''' <summary>
    ''' After choosing an OE, lists every article returned by the stock procedure with quantity 0 as
    ''' the new order's items, using the same growth and refresh steps as the sales suggestion.
    ''' </summary>
    Private Sub cmdPredlOdZal0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPredlOdZal0.Click

        If MojNar.SostObj = SostDataObj.DefiniranOdBaza Then
            Por("prevznovdok")
            Exit Sub
        End If
        If MojNar.SostObj = SostDataObj.Nedefiniran Then
            Por("zapnovdok")
            Exit Sub
        End If
        If txtSifra_kup.Text = "" Then
            Por("vnkom")
            Exit Sub
        End If


        Dim CmdRed As SqlCommand
        Dim ImamKomerc As Decimal
        Dim Citac As SqlDataReader
        Dim BrojStavki As Integer
        Dim SegaOe As String = txtSifra_oe.Text
        Dim Pr As New NorrelorOrg("a-qwe", SegaOe)
        Pr.ShowDialog()
        SegaOe = Pr.txtSifOe.Text.Trim
        ' Cancelling the dialog or leaving the OE empty stops before any query.
        If Not Pr.Izbra OrElse SegaOe = "" Then
            MsgBox("Ne izbra nisto")
            Exit Sub
        End If

        Dim LokStavki() As StaNaracki
        BrojStavki = -1
        Dim MaxonAr As Integer = 100
        ReDim LokStavki(MaxonAr)
        CmdRed = New SqlCommand
        With CmdRed
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_lanvenex_zaliha_oe"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", SegaOe))
            .Parameters.Add(New SqlParameter("@Koi_Artikli", "X"))
            Citac = .ExecuteReader
        End With
        With Citac
            While .Read
                ImamKomerc = 0
                BrojStavki = BrojStavki + 1
                If BrojStavki > MaxonAr Then
                    MaxonAr = MaxonAr + 100
                    ReDim Preserve LokStavki(MaxonAr)
                End If
                LokStavki(BrojStavki).STRBr = BrojStavki + 1
                LokStavki(BrojStavki).STSifra_Art = CType(Citac.Item("Sifra_Art"), String)
                LokStavki(BrojStavki).STKolic = ImamKomerc
            End While
            Citac.Close()
        End With
        MaxonAr = BrojStavki
        ReDim Preserve LokStavki(MaxonAr)
        If MaxonAr > -1 Then
            MatStavki.SitePodatMatStavki(LokStavki)
            MojNar.Stavki = LokStavki
            MatStavki.SrediPredvCeni()
            MatStavki.StavkiOdPocetok()
            CistoMojNarDodeli()

            If MojNar.SostObj = SostDataObj.DefiniranNov Then
                MatStavki.ZemiStavkiOdObj(MojNar)
            End If
            Me.ActiveControl = txtIdentif_br
        End If
    End Sub

    ''' <summary>
    ''' F12 in the number field, with OE and type filled, opens a short list of orders and puts the
    ''' chosen order's number into the field.
    ''' </summary>
    Private Sub txtBroj_nar_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBroj_nar.KeyDown
        If e.KeyCode = Keys.F12 AndAlso txtSifra_oe.Text.Trim <> "" AndAlso txtSifra_nar.Text.Trim <> "" Then
            Dim LPred As New SqlCommand
            With LPred
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PreglNarKratokF12"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", txtSifra_oe.Text.Trim))
                .Parameters.Add(New SqlParameter("@Sifra_nar", txtSifra_nar.Text.Trim))
            End With
            Dim FMatic As New FrmMatic("DOKUMENTI", LPred)
            FMatic.ShowDialog()
            If FMatic.NarednaForma IsNot Nothing Then
                oForm.ActiveControl = FMatic.NarednaForma
            End If
            Dim ID As String = FMatic.Sifra
            FMatic.Close()
            FMatic.Dispose()
            ' An empty code means nothing was chosen, and the number field is left as it was.
            If ID <> "" Then
                Dim IDTxt As Integer = TxtVoInt(ID)
                Dim SqlCmd As New SqlCommand
                Dim kraen As String = "sp_PodigniNarackiSkrSoID"
                Dim Citac As SqlDataReader
                Dim Sifra_OE As String
                Dim Sifra_nar As String
                Dim Broj_Nar As String
                Try
                    With SqlCmd
                        .Connection = cn
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = kraen
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@NarID", IDTxt))

                        Citac = .ExecuteReader()

                        ' Only the number is used. If no row comes back, the number field keeps
                        ' its content.
                        If Citac.Read Then
                            Sifra_OE = ObjVoStr(Citac.Item("Sifra_OE"))
                            Sifra_nar = ObjVoStr(Citac.Item("Sifra_Nar"))
                            Broj_Nar = ObjVoStr(Citac.Item("Broj_Nar"))
                        End If
                        Citac.Close()
                    End With
                Catch ex As Exception
                    Try
                        Citac.Close()
                    Catch ex2 As Exception
                    End Try
                    MessageBox.Show(ex.Message)

                End Try
                If Broj_Nar IsNot Nothing Then txtBroj_nar.Text = Broj_Nar
            End If
        End If
    End Sub

End Class
