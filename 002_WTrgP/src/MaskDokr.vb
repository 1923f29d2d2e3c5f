' Declares the controls and per-instance state of a Windows Forms screen that derives from
' WTrgP.MaskOpst. No method bodies appear here, so every value below either comes from a field
' initializer or stays at its type's default until other members of the class assign it. Fields
' declared with As New get their object when an instance is constructed, after the MaskOpst
' constructor has run. The remaining reference fields stay Nothing until they are set. Most of the
' non-control fields are String, and several sit beside a String array, a Boolean, or both. The
' form width is a variable and the height a constant.
Partial Public Class MaskDokr

    Inherits WTrgP.MaskOpst

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' txtSifra_oe has no New, so it is Nothing until assigned. Because it is WithEvents, each
    ''' assignment unhooks Handles-clause handlers from the previous object and hooks them to the
    ''' new one.
    ''' </summary>
    Friend WithEvents txtSifra_oe As TugaSifra
    ''' <summary>
    ''' Being Private, txtNivo can be assigned only inside MaskDokr, and any member access before
    ''' that assignment throws NullReferenceException.
    ''' </summary>
    Private WithEvents txtNivo As TugaSifra

    ''' <summary>
    ''' Created by its initializer at the start of construction, so it already exists when the rest
    ''' of the constructor body runs.
    ''' </summary>
    Friend WithEvents txtIdentif_br As New OpstTextBox

    ''' <summary>
    ''' MojDokr has no initializer; WithEvents lets members of this class handle its events through
    ''' Handles clauses once an instance is assigned.
    ''' </summary>
    Friend WithEvents MojDokr As BazaDokr

    Friend WithEvents txtSifra_dok As TugaSifra

    Friend WithEvents txtSifra_prim As TugaSifra
    Friend WithEvents txtBroj_dok As New NumTextBox

    ''' <summary>
    ''' Public WithEvents means outside code can replace txtProcMarza, which moves this class's
    ''' Handles-clause handlers to the replacement. Assigning the field does not by itself remove
    ''' the old box from any Controls collection or add the new one.
    ''' </summary>
    Public WithEvents txtProcMarza As New NumTextBox


    ''' <summary>
    ''' lstObj receives its two constructor arguments, True and the SifraPaIme member of
    ''' OpstSifrovnik.KakovSifrovnikString, once, when the form instance is created.
    ''' </summary>
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    ''' <summary>
    ''' A plain Button created at construction; its Click can be handled with a Handles clause
    ''' because the field is WithEvents.
    ''' </summary>
    Private WithEvents cmdPrevz As New System.Windows.Forms.Button
    Public WithEvents txtKasa As New NumTextBox

    ''' <summary>
    ''' Private and uninitialised, so it must be assigned before any member of the class touches it.
    ''' </summary>
    Private WithEvents txtSifKlient As TugaSifra

#End Region

    Private bPosledenOeDokBroj As OeDokBroj
    ''' <summary>
    ''' Friend makes bTipMaska readable and writable from any code in the same assembly. Its type is
    ''' nested inside MaskDokr, so outside code must name it MaskDokr.TipoviMaskaDokr.
    ''' </summary>
    Friend bTipMaska As MaskDokr.TipoviMaskaDokr
    ''' <summary>
    ''' Like the other unassigned String fields, this starts as Nothing, and calling an instance
    ''' method such as Trim on it throws NullReferenceException until it is assigned.
    ''' </summary>
    Private bPmalOe As String
    Private bPmalKomint As String
    ''' <summary>
    ''' bPmalFixc is an Integer and starts at 0.
    ''' </summary>
    Private bPmalFixc As Integer
    Private bFixOe As String
    Private bFixDok As String
    ''' <summary>
    ''' Both fields start at today's date (the date picker of the first take-over can not show
    ''' DateTime.MinValue).
    ''' </summary>
    Private bPoslDatOd As DateTime = Date.Today, bPoslDatDo As DateTime = Date.Today
    Private bBeseSostObj As SostDataObj
    ''' <summary>
    ''' Declared without a size, acArtKolic is Nothing rather than an empty array, so reading its
    ''' Length or an element before assignment throws.
    ''' </summary>
    Private acArtKolic() As ArtKolic
    ''' <summary>
    ''' One statement declares two separate String fields, each with its own As clause.
    ''' </summary>
    Private bPrikSaldoVednas As String, bVednasLimit As String
    Public bPocOeTend As String, bSkokniIsprArtikli As String
    Public bIsklMarza As String
    Public MnoziPakuvTez As String, KomercMnoziNeto As String, NorrelorPredlVlezMalo As String
    ''' <summary>
    ''' One Public statement mixes types: PreduprPodMarza and PreduprPodMarzaPren are Decimal and
    ''' start at 0, while the other three are String.
    ''' </summary>
    Public PreduprPodMarza As Decimal, PreduprPodMarzaPren As Decimal, PreduprDobPriPriem As String, RegionFors As String, ZalPrimaDolu As String
    Public FraMarza As String
    Public PakuvMaska As String, PakuvOpc As String, TrosPakuv As String, PakuvDec As String, PakuvOpomDec As String, FlexPakuvMaska As String, TezMaska As String
    Public CenaOdKom As String, RabatOdKom As String, KasaOdKom As String, RokOdKom As String, RokOdDobav As String
    Public PredlOdNivo As String
    Public RabatOdPodgr As String
    Private CenPoPodgrTipKup As String
    Public CenPoPodgrTipArt As String
    Private PrevzPoDatDok As String, PrevzNarZalGrp As String
    Public MozeC0Izlez As String, MozeK0Izlez As String, MozeC0Vlez As String
    Public FaktSamoPoNar As String
    Public PreduprMalRazl As String
    Public NarZatvSekogas As String
    Public PrevzOdZal As String
    Public NarPoLokac As String
    Public NarPrevzRokUces As String, NarZabrCenaPrevz As String, DokPrevzRokUces As String
    Private RabatNePodgr As String
    ''' <summary>
    ''' The array starts as Nothing and the Boolean as False; their declarations do not tie one to
    ''' the other, so each must be assigned on its own.
    ''' </summary>
    Public acRabatNePodgr() As String, RabatOgrPodgrIma As Boolean
    Private RabatOgrTipd As String
    Public acRabatOgrTipd() As String, RabatOgrTipdIma As Boolean
    ''' <summary>
    ''' Unlike the neighbouring array declarations, this array is Private and has no Boolean on the
    ''' same line.
    ''' </summary>
    Private RabatKomIsklTip As String, acRabatKomIsklTip() As String
    Public RabatOgrTipIma As Boolean
    Private MagStTipd As String
    Public acMagStTipd() As String, MagStTipdIma As Boolean
    Private bDaliSodrziEd As String
    Public SpecRabatMod As String, KomercOdKom As String, PatnikOrgedFors As String
    Public RabatAktSekogas As String
    Private TxDodOrgPredlNabc As String
    Public acTxDodOrgPredlNabc() As String
    Private TxGrOrgPredlNabc As String
    Public acTxGrOrgPredlNabc() As String
    Private bTxTipdPredlNabcGrupa As String
    Public acTxTipdPredlNabcGrupa() As String
    ''' <summary>
    ''' Both the array and its Boolean are Private here, so only members of MaskDokr can set them.
    ''' </summary>
    Private acTipdPrevzDozv() As String, TipdPrevzDozvIma As Boolean
    Public SkrijBtnFix As String
    Private bGledajDanDokMaska As String
    Public TendCeniMat As String, CenKomRabatTend As String, RabatPodgrTend As String
    Private bGledajVoCenPrevzNar As String
    Public bForsPoMarza As String
    Private bTipdImaDanokAnaliziraj As String
    Public RabatForsKomb As String, ElegKonv As String, NarPrevzDanDokC As String
    Public UslCeniFixMap As String, UslCeniFixIma As Boolean
    ''' <summary>
    ''' SpecFormaPecProc is the only Decimal on this line; the other four are String.
    ''' </summary>
    Public RestoranPaziVidArt As String, SpecFormaPecKoic As String, SpecFormaPecProc As Decimal, DokVleziCenaRabIzl As String, DokVleziCenaRabVl As String
    Public PredvCeni0Moze As String
    Public PosFraGrupa As String
    Public DaliDivizii As String, IgnVleciKatProsPrima As String, F3PriMestoPrList As String, F3PrenKalkTipd As String, F3PrenPrListTipd As String
    Private KonfForsDanMag As String
    Public DepozAmbDali As String, OrgEdPrenBezDepoz As String, UplOdmaDokrKasa As String
    Private SpremilDokr As String, PrevozDokr As String
    Private MozePrethPlatFra As String, TipdKursPaz As String
    Private KomintNeKasa As String, PrikGarVednas As String
    Public CenaGrupaPredl As String
    Private LikvidMag As String
    Public CenUslRab0Def As String, PredlDobavKako As String, PrevzPecat As String
    Public DomKalkPoslNab As String, AltKolicEDevCena As String
    Public KursVoDokr As String
    Public PrikTezStavka As String
    Public PrevzRealNar As String
    ''' <summary>
    ''' Two Strings and two String arrays; both arrays start as Nothing.
    ''' </summary>
    Public TendCeniTipd As String, TendCeniTipdVlez As String, acTendCeniTipd() As String, acTendCeniTipdVlez() As String
    Public CeniTendNeto As String
    Private PredlKursTek As String, KrijFraIzl As String
    Public SpecGrpCenKom As String, SpecGrpCenRabat As String
    Public KomintIPrima As String, TendProbajPren As String
    Private bForsKomerc As String
    Public NabCenaSifrovnik As String, AltSifriKomSeDozv As String, ZemiSamoPrvKontr As String
    Public CenovZaKDrugo1 As String, TipDTrebBezDDV As String, PrevzFriOdDrugaBazaZaKup As String, PrevzOdImeDrugaBaza As String
    Private VrziOrgSoKDrugo1 As String
    Public KanalKupBezKolicRabat As String
    Public PovRabatiVoGrid As String
    Private TipNarSoPrevzRokZemiKonfCeni As String, acTipNarSoPrevzRokZemiKonfceni() As String
    Private OrgEdMoraLotovi As String, acOrgEdMoraLotovi() As String
    Private TipDGenMagStavr As String, acTipDGenMagStavr() As String
    Private TipNarBO As String
    Private ProvBrojDokVoPriem As String
    ''' <summary>
    ''' FixMarzaFond is Decimal and starts at 0, while the other three are String.
    ''' </summary>
    Public FixMarzaFond As Decimal, IsklNivoDokr As String, FirDrugo5 As String, OrgEdWild As String
    Public RabatZadrziIzm As String
    Private KasaPoDDVDali As String, PrevzScanpal As String
    Private SpecFormaPecFlexRabat As String, IsprVredESka As String, SpecFormaPecTipd As String
    Public OsnCenKom As String
    ''' <summary>
    ''' cmdPrikNarSamoNerealiz is a String field, not a Button, even though it shares the cmd prefix
    ''' with cmdPrevz.
    ''' </summary>
    Private TipdRok0 As String, cmdPrikNarSamoNerealiz As String
    Public TipDokPredlNNabCenaVlez As String, acTipDokPredlNNabCenaVlez() As String
    Public TipDokPredlNNabCenaIzl As String, acTipDokPredlNNabCenaIzl() As String
    Public KomPredlOdOrg As String
    Private ProvAzDokr As String
    Public TipdGotovTend As String, acTipdGotovTend() As String
    Private TipDokZaLikvid As String, acTipDokLikv() As String
    Private DajTezAmb As String
    Private CenaPlastAmb As Decimal
    Private RokROnly As String
    ''' <summary>
    ''' wProcOslPDan and wProcPerDan are Decimal, so arithmetic on them keeps exact decimal
    ''' fractions instead of binary floating-point rounding.
    ''' </summary>
    Private wProcOslPDan As Decimal
    Private wProcPerDan As Decimal
    Private TipDZaPerDan As String, acTipDZaPerDan() As String
    Public wRabatPoPodelArt As String, wKolicRabatPoVredn As String
    Public OstvarProdVoMagCena As String, AkciiPodelKup As String
    Private SpecFormaPecSpecRabatKomint As String
    Private SpecFormaOENeTreba As String, acSpecFormaOENeTreba() As String
    Private DenaMaxRabPlakOdOrg As String
    Public NabCPrenZaCenGrOrg As String
    Private AltKolicAmb As String
    Public StaviDobavVoPriem As String
    Public TipDokTokenOtkup As String, acTipDokTokenOtkup() As String
    Private RokDatPrevzNar As String
    Public SirSekvSerBr As Integer
    Public GledajPopustMar As String, OdbOpis As String
    Private OstaviCenRabOdNar As String, SifPodgVozila As String, Mark_0_Vo_Pec_Dok As String
    ''' <summary>
    ''' A Boolean that starts False followed by three Strings that start as Nothing.
    ''' </summary>
    Public ImaZalOdDrugaBaza As Boolean, ImeDrugaBazaZaZal As String, ZalOdDrugaBaza_Oe_Ovde As String, ZalOdDrugaBaza_Oe_Tamu As String
    Public ImeDrugaBazaZaZal_2 As String, ZalOdDrugaBaza_Oe_Tamu_2 As String
    Public BrutoTez_MatDok As Boolean
    Private PrevzPoDatDokDrBaza As String
    Public OsnCenKomBazen As String, SpecGrpCenKomSamoPren As String
    Private OstvarProdVoMagCenaFors As String
    Public CenKomPodgrKojaPodel As String

    Private ProektVoDokr As String, PredlOEDokVoDokr As String
    Private StOE As String, StTipDok As String
    Private MoraDaImaPlanCena As String, PrevzNarDajTendCeni As String
    Private LimitPoDiv As String
    Public CenDogProvKolic As String
    Private DivOdPatZaAzur As String
    Private TipDStFSoKasa As String
    Public OrgSoFaktKolic As String, acOrgSoFaktKolic() As String
    Private SlobTGMaskDokr As String
    Public IsklKasaDokr As String
    Private BrRabNalVoDokr As String
    Public PredlRNImeMatZaTipD As String
    Private TipDZemiPoDatOdMag As String
    Public wVpjBezAkcRabat As String
    Private wTipNPrevzKolTrans As String
    Private wTipNPrevzPoLokac As String
    ''' <summary>
    ''' KolicUslCeniRok is an Integer starting at 0, declared between two String fields.
    ''' </summary>
    Public KolicUslCeni As String, KolicUslCeniRok As Integer, RabatOdKomDob As String
    Public wZabraniTarifa As String
    Private PrikDatIspor As String
    Public KolicRabat_Raspr_Max As Decimal
    Private PredlKontrBrPrevzNar As String
    Private VnesKlientVoDokOdOE As String
    Private SifNivoZabrFK As String, SifNivoZabrTipDok As String
    Public PrikRabati3BezKU As String
    Public RabatCenovEAkc As String
    Public OsveziKomercUsl As String
    Private wZabrMenuvDatDok As String
    Public wZalihaGrNarVoDokr As String
    Public Plt2_Fors_TipD As String
    Public OpomPodMinZalGrOE As String
    Public PrikKolonaMarza As String
    Public ForsOdmaCenaVoProd As String
    Public MagCSkrijKolona As String
    Private TipDPrikMagCPrevzNar As String
    Private DokrPopolniBrojStavki As String, DokrPopolniDogovor As String
    Public MinC_KojaCena As String, MinC_TipD As String
    Public bNabCKatArtBezDDV As String
    Public CenPoPodgr_Rabat2 As String
    Private OstaviCenRabOdNar2 As String
    Public ZabrFixniCeni As String, FixniCeniVlez As String
    Public UslSlobCena As String
    Private TipNarPrevzUsl As String
    Private RokGotovTipd As String
    Private PozListaLok As String
    Private RabStrogoProdC As String
    Public ZalOdDrugaBazaPrik As String
    ''' <summary>
    ''' lblMarg is Private while lblMargVred is Public, so outside code can change lblMargVred's
    ''' properties but not lblMarg's.
    ''' </summary>
    Private lblMarg As New System.Windows.Forms.Label
    Public lblMargVred As New System.Windows.Forms.Label
    Public MagCeIzlezPredv As String
    Private bDaliPrikIspratSaldo As String
    Public MatDokEditVr As String
    Private bTipDRaspr As String, bTipDMas As String
    Public BarKodNovRed As String, ImportDok As String
    Public SysKolonaMarza As String
    Public MarzaIzlezNabC As String
    Public SegaEMarzaSite As Boolean
    Public acVrziNekoiOrgEdLista() As String
    Public SegaCeniKomintTend As Boolean, SegaCeniGenerTend As Boolean
    ''' <summary>
    ''' Starts at 0 until assigned.
    ''' </summary>
    Public SegaKomintLimit As Decimal
    Private SegaKomintGaranc As String
    Public SegaKomintSifraTip As String
    ''' <summary>
    ''' Mixed types: SegaKomintUcesKol is Decimal (0), SegaKomintDozvArt is Boolean (False) and
    ''' SegaKomintKDrugo1 is String (Nothing).
    ''' </summary>
    Public SegaKomintUcesKol As Decimal, SegaKomintDozvArt As Boolean, SegaKomintKDrugo1 As String
    Public SegaKomintAneks1 As String, SegaKomintRabat As Decimal, SegaKojaCenKom As String, SegaKomintSifraVpj As String
    Public SegaImaLimitPoDiv As Boolean
    Private wStarOE As String, wStarTipDok As String, wStarBrDok As String
    Public bForsZabrNegPrevz As String
    Private ZabrObjNula As String
    Public ZabrVnesDokPoPopis As String

    ''' <summary>
    ''' One ErrorProvider per form instance, created at construction; its SetError method attaches
    ''' an error icon and message to a chosen control.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' A MaskDokrStavki reference that stays Nothing until assigned.
    ''' </summary>
    Private MatStavki As MaskDokrStavki

    ''' <summary>
    ''' Dim at class level declares a Private field. Unlike the height below, this width is a
    ''' variable: it starts at 880 (the 850 items list of MaskDokrStavki and its margins), widened in NacrtajEkran.
    ''' </summary>
    Dim SirinaForma As Integer = 880
    ''' <summary>
    ''' As a Const, VisinaForma is fixed at compile time and cannot be reassigned.
    ''' </summary>
    Private Const VisinaForma As Integer = 610
    ''' <summary>
    ''' Each label from here on is a distinct Label created per form instance. The declarations set
    ''' no text, position or size, so each starts with Label's default property values.
    ''' </summary>
    Private lblSifra_oe As New System.Windows.Forms.Label
    Private lblSifra_dok As New System.Windows.Forms.Label
    Private lblBroj_dok As New System.Windows.Forms.Label
    Private lblSifra_prim As New System.Windows.Forms.Label
    Private lblSifra_kup As New System.Windows.Forms.Label
    Private lblSifra_Obj As New System.Windows.Forms.Label
    Private lblSifra_Mest As New System.Windows.Forms.Label
    Private lblSifra_Reg As New System.Windows.Forms.Label
    Private lblIdentif_br As New System.Windows.Forms.Label
    Private lblIspratnica As New System.Windows.Forms.Label
    Private lblDatum_dok As New System.Windows.Forms.Label
    Private lblNivo As New System.Windows.Forms.Label
    Private lblOsnUslProd As New System.Windows.Forms.Label
    Private lblRok As New System.Windows.Forms.Label
    Private lblDatum_dosp As New System.Windows.Forms.Label
    Private lblUces As New System.Windows.Forms.Label
    Private lblKasa As New System.Windows.Forms.Label
    Private lblKasaPoDDV As New System.Windows.Forms.Label
    Private lblSifra_Pat As New System.Windows.Forms.Label
    Private lblSaldo As New System.Windows.Forms.Label
    Private lblGaranc As New System.Windows.Forms.Label
    Private lblProcMarza As New System.Windows.Forms.Label
    Private lblSpremil As New System.Windows.Forms.Label
    Private lblKto As New System.Windows.Forms.Label
    Private lblKojaSmetka As New System.Windows.Forms.Label
    Private lblPrev As New System.Windows.Forms.Label
    Private lblPTrosok As New System.Windows.Forms.Label
    Private lblKurs As New System.Windows.Forms.Label
    Private lblSoDanok As New System.Windows.Forms.Label
    Private lblMagSoDanok As New System.Windows.Forms.Label
    Private lblPlatenDDV As New System.Windows.Forms.Label
    Private lblNorrelorPredlVlezMalo As New System.Windows.Forms.Label
    Private lblNorrelorPredlVlezMarza As New System.Windows.Forms.Label
    Private lblImeDok As New System.Windows.Forms.Label
    Private lblImeOrg As New System.Windows.Forms.Label
    Private lblImeMest As New System.Windows.Forms.Label
    Private lblImePrima As New System.Windows.Forms.Label
    Private lblImeKup As New System.Windows.Forms.Label
    Private lblImePat As New System.Windows.Forms.Label
    Private lblImePrev As New System.Windows.Forms.Label
    Private lblImeKto As New System.Windows.Forms.Label
    Private lblImeNivo As New System.Windows.Forms.Label
    Private lblImeReg As New System.Windows.Forms.Label
    Private lblDogBr As New System.Windows.Forms.Label
    Private lbltxtSaldo As New System.Windows.Forms.Label
    Private lbltxtGaranc As New System.Windows.Forms.Label
    Private lblOpisSpremac As New System.Windows.Forms.Label
    Private lblSpremac As New System.Windows.Forms.Label
    Private lblKojaSmetkaOpis As New System.Windows.Forms.Label
    Private lblSifKlient As New System.Windows.Forms.Label
    Private lblImeKlient As New System.Windows.Forms.Label
    Private lblVnesPoeni As New System.Windows.Forms.Label
    Private lblSerBr As New System.Windows.Forms.Label
    Private lblSifMas As New System.Windows.Forms.Label
    Private lblImeMas As New System.Windows.Forms.Label
    ''' <summary>
    ''' Created at construction like the labels; a control placed inside a GroupBox is positioned
    ''' relative to the box, not to the form.
    ''' </summary>
    Private grboxOsn As New System.Windows.Forms.GroupBox
    Private grboxEkst As New System.Windows.Forms.GroupBox
    Private lblBrProekt As New System.Windows.Forms.Label
    Private lblImeBrProekt As New System.Windows.Forms.Label
    Private bSifKor As String
    Public SlobTekstRasiren As Boolean
    Public SlobTekstRasirenG As Boolean
    Public SlobTekstRasirenUsl As Boolean
    ''' <summary>
    ''' Previous-value fields of several types: the Decimals start at 0 and the Boolean at False.
    ''' </summary>
    Private bBeseKurs As Decimal, bBeseMagSoDanok As Boolean, bBeseUces As Decimal
    ''' <summary>
    ''' bBeseDatum starts at Date.MinValue, the default for Date, unlike bPoslDatOd and bPoslDatDo,
    ''' which are initialised to today.
    ''' </summary>
    Private bBeseSifraKup As String, bBeseSifraObj As String, bBeseSifraPrim As String, bBeseDatum As Date, bBeseNovDokr As Boolean
    Public KomintTipKup As String, KomintTipKupZaCenPoPodgr As String
    Private KomintPrivLice As String
    Private bDefSamoPoNar As String
    Private bDozvoliFunk As Boolean
    Public ImeCenaFakturna As String
    Public bForsUcesKom As String
    ''' <summary>
    ''' bacUplOdmaDokrKasa is a Decimal array that is Nothing until assigned; the two other Decimals
    ''' start at 0 and the Boolean at False.
    ''' </summary>
    Private bSegaImaUplOdmaDokrKasa As Boolean, bacUplOdmaDokrKasa() As Decimal, bSegaKursKasa As Decimal, bSegaKursKasaFra As Decimal
    Private MonitKomint As MonKomint
    Private bOdnadvorSifOe As String, bOdnadvorSifDok As String, bOdnadvorBrDok As String
    ''' <summary>
    ''' While this field holds a Form, that form object cannot be garbage-collected, even after it
    ''' has been closed.
    ''' </summary>
    Private bPovikanOdForm As System.Windows.Forms.Form
    Private bPrevzOdplanPer As String
    Public PecEtik As String, PecEtikFajl As String
    Private KomintPrenSmetka As String, bFakt_Stil As String
    Private bDaliIspNabCeni As String
    ''' <summary>
    ''' Protected lets subclasses of MaskDokr read and write these two fields, which start at 0 and
    ''' False.
    ''' </summary>
    Protected TekOpcijaFixCena As Integer, ProcitavFiksniSega As Boolean
    Private bTipDokFixRabat_OdDok As String
    ''' <summary>
    ''' An IContainer that stays Nothing until assigned, so any code disposing it has to test for
    ''' Nothing first.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

End Class
