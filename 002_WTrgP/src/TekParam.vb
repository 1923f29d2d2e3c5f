''' <summary>
''' Holds the program's configuration as shared fields and fills them from the single-row Konfig
''' table. DefaultOpciiSQL first writes built-in values into most fields. ZemiOdKonfigSQL then reads
''' every column of the first Konfig row, skips database nulls, and hands each lowercased column
''' name and value to EdenParam, whose Select Case converts, checks and stores it. Because null
''' columns are skipped, a field keeps what DefaultOpciiSQL or its declaration gave it unless the
''' row supplies a value. ZemiOdKonfigSQL then runs follow-up steps that depend on the loaded
''' values, and the Zemi* helpers read one named column with an empty or zero fallback on any error.
''' </summary>
Public Class TekParam
    ''' <summary>
    ''' One shared copy of the BarVaga settings. Because this is a structure stored in a shared
    ''' field, DefaultOpciiSQL and EdenParam assign its members in place (BarVagaKonfig.Prefix =
    ''' ...), so every reader of TekParam.BarVagaKonfig sees the same values.
    ''' </summary>
    Public Shared BarVagaKonfig As BarVaga

    ''' <summary>
    ''' Groups the settings kept in BarVagaKonfig. BarKonfigAktiven is only ever switched on by
    ''' EdenParam when a non-blank prefix is loaded, and BarMatDokAktiven follows the barvaga_matdok
    ''' column, with exactly 'D' meaning True. The four start and length integers come straight from
    ''' their own Konfig columns with no range check, and DefaultOpciiSQL resets them to 0.
    ''' </summary>
    Public Structure BarVaga
        Dim BarKonfigAktiven As Boolean
        Dim BarMatDokAktiven As Boolean
        Dim Prefix As String
        Dim Poc_Sifr As Integer
        Dim Dolz_Sifr As Integer
        Dim Poc_Tez As Integer
        Dim Dolz_Tez As Integer
        Dim VagaDavaIznos As String
    End Structure

    ''' <summary>
    ''' Fallback country code, used as Drzava's initial value, by DefaultOpciiSQL, and whenever the
    ''' drzava column is blank. It has no access modifier, so in a class it is Private and other
    ''' code sees only Drzava.
    ''' </summary>
    Shared DefDrzava As String = "MK"
    ''' <summary>
    ''' Fallback for SMDenoviIzm: EdenParam substitutes it when the sm_denoviizm column holds 0, and
    ''' DefaultOpciiSQL sets SMDenoviIzm to the same number directly.
    ''' </summary>
    Public Const SM_DEFDENOVIIZM As Integer = 8
    ''' <summary>
    ''' DefaultOpciiSQL seeds its Lot_RokDatProiz, FormaBarKod and DecZaKolic members with 'R', 'LK'
    ''' and 3, and the gs1_lot_rokdat, gs1_formabk and gs1_deczakolic columns overwrite them.
    ''' </summary>
    Public Shared FormaBarGS1 As BarAnalizaGS1.FormaBarKodGS1
    ''' <summary>
    ''' Evaluated once, when the class is first initialized, from the machine name and lowercased.
    ''' Neither DefaultOpciiSQL nor ZemiOdKonfigSQL touches it, so it does not change for the life
    ''' of the process.
    ''' </summary>
    Public Shared ImePC As String = Environment.MachineName.ToLower()
    Public Shared ImePret As String
    Public Shared ImePretOrig As String
    Public Shared AdresaPret As String
    Public Shared MestoPret As String
    Public Shared EDB As String
    Public Shared ArtSir As Integer
    Public Shared P_DanCenaPriPromena As String
    Public Shared P_SlSifArt As Integer
    Public Shared P_SlSifKup As Integer
    Public Shared SledenBrFinDokDo As Integer
    ''' <summary>
    ''' Starts at 9999 from this declaration. DefaultOpciiSQL does not reset it, so only the
    ''' slednasifoperdo column can change it, and a later load without that column keeps the earlier
    ''' value.
    ''' </summary>
    Public Shared SlednaSifOper As Integer = 9999
    Public Shared P_KirLatImeArt As String
    Public Shared P_KirLatImeKup As String
    Public Shared IzmMatPredupredi As Boolean
    Public Shared IzmFinPredupredi As Boolean
    Public Shared F3FriFri As Integer
    Public Shared F3KalkKalk As Integer
    Public Shared F3KalkPrlist As Integer
    Public Shared F3PrenKalk As Integer
    Public Shared F3PrenPrlist As Integer
    Public Shared F3PrenFri As Integer
    Public Shared F3FriIsp As Integer
    Public Shared F3PrenIsp As Integer
    Public Shared F3IspVredn As String
    Public Shared F3FriDaliIsp As String
    Public Shared F3PrenDaliIsp As String
    Public Shared F3DaliPecKomint As String
    Public Shared ZatvFinEdnaOE As String
    Public Shared PratiPromCenaNaKasa As String
    Public Shared RasknKasaPovF As String
    Public Shared MagCenaDozvDanOpc As String
    Public Shared MarzaOdMatVoArt As String
    Public Shared IzlezDozvNegZal As String
    Public Shared FiscComPort As Byte
    Public Shared DevkTipdMatFra As Integer
    Public Shared DevkTipdCarFra As Integer
    Public Shared DevkTipdDomFra As Integer
    Public Shared DevkTipdStrUsl As Integer
    Public Shared PocDatFIFO As Date
    Public Shared TipdBezImeKup As String
    Public Shared TxTipdPredlFixC As String
    Public Shared TxOrgPredlFixC As String
    Public Shared TxOrgNeaktFixC As String
    Public Shared TxProcRazlFixC As Decimal
    Public Shared PredlNabCVlez As String
    Public Shared PredlProdCVlez As String
    Public Shared TxTipdPredlNabC As String
    Public Shared TxOrgPredlNabc As String
    Public Shared TxOrgOsnProdC As String
    Public Shared TxDozvPromNabC As String
    Public Shared TxDozvPromProdC As String
    Public Shared TxMaxRazlNabc As Decimal
    Public Shared TxMaxRazlFixc As Decimal
    Public Shared PreduprRazlFixc As String
    Public Shared PreduprRazlFixcDef As String
    Public Shared PreduprPromCVlez As String
    Public Shared PreduprPromCProd As String
    Public Shared PreduprPromKatC As String
    Public Shared TxNePgr1 As String
    Public Shared TxNePgr2 As String
    Public Shared ZaokrPcena As Integer
    Public Shared OdzemiRabatPaDodajMarza As String
    Public Shared OdzemiRabatPaDodajMarzaFixc As String
    Public Shared DefObrazecPriem As String
    Public Shared DefZemjaKomint As String
    Public Shared CeniFixKolku As Integer
    Public Shared SpeCenaSifrovnik As String
    Public Shared CenaNaslov1 As String
    Public Shared CenaNaslov2 As String
    Public Shared CenaNaslov3 As String
    Public Shared CenaNaslov0 As String
    Public Shared CenaNaslovSpe As String
    Public Shared CenaNaslov4 As String
    Public Shared CenaNaslov5 As String
    Public Shared CenaNaslov6 As String
    Public Shared Cena1SoDanok As String
    Public Shared Cena2SoDanok As String
    Public Shared Cena3SoDanok As String
    Public Shared CenaSpeSoDanok As String
    Public Shared Cena4SoDanok As String
    Public Shared Cena5SoDanok As String
    Public Shared Cena6SoDanok As String
    Public Shared Cena1Zaokr As Integer
    Public Shared Cena2Zaokr As Integer
    Public Shared Cena3Zaokr As Integer
    Public Shared Cena4Zaokr As Integer
    Public Shared Cena5Zaokr As Integer
    Public Shared Cena6Zaokr As Integer
    Public Shared CenaNabSifrovnik As String
    Public Shared FakturnaSifrovnik As String
    Public Shared CenaPriPren As Integer
    Public Shared FixCeProzor As String
    Public Shared PrikNabCIzl As String
    Public Shared KalkPodr As String
    Public Shared FraPodr As String
    Public Shared ProdCenaVlez As String
    Public Shared PrevzOeMal As String
    Public Shared PrevzDokMal As String
    Public Shared PrevzDokFra As String
    Public Shared PrevzFixcMal As Integer
    Public Shared PrevzPovekeDok As String
    Public Shared MagCeSkrijIzlez As String
    Public Shared OeZaNabCeni As String
    Public Shared DokZaNabCeni As String
    Public Shared NabCeniOdmaPresm As String
    Public Shared TipdNabcKat1 As String
    Public Shared TipdNabcKat2 As String
    Public Shared TipdNabcKat3 As String
    Public Shared TipdNabcKat4 As String
    Public Shared OrgNabcKat1 As String
    Public Shared OrgNabcKat2 As String
    Public Shared OrgNabcKat3 As String
    Public Shared OrgNabcKat4 As String
    Public Shared DvaIstiArtJavi As String
    Public Shared FontMatTocki As Integer
    Public Shared OrgSpecZal1 As String
    Public Shared OrgSpecZal2 As String
    Public Shared MaxDniNanazad As Integer
    Public Shared MaxDniNanapred As Integer
    Public Shared PrefixFri As String
    Public Shared SufixFri As String
    Public Shared PovekeSmetki As String
    Public Shared EkranDef As String
    Public Shared DefOrg As String
    Public Shared DefGrOrg As String
    Public Shared IsklKupProd As String
    Public Shared TipDokProd As String
    Public Shared TipDokMesReal As String
    Public Shared TipDokPren As String
    Public Shared DefGrupaOrgZal As String
    Public Shared TipFkup As String
    Public Shared TipFdob As String
    Public Shared TipUkup As String
    Public Shared TipUdob As String
    Public Shared TipDevFkup As String
    Public Shared TipDevFdob As String
    Public Shared TipDevUkup As String
    Public Shared TipDevUdob As String
    Public Shared TipGotFkup As String
    Public Shared TipGotFdob As String
    Public Shared TipGotUkup As String
    Public Shared TipGotUdob As String
    Public Shared TipGotFkupDev As String
    Public Shared TipGotFdobDev As String
    Public Shared TipGotUkupDev As String
    Public Shared TipGotUdobDev As String
    Public Shared KonfICeni As String
    Public Shared GigOrgCenaTros As String
    Public Shared GigTipdCenaTros As String
    Public Shared GigFixcTros As Integer
    Public Shared FceNorrelorZapisi As String
    Public Shared AlfaKatart As String
    Public Shared AlfaKatartPoc As String
    Public Shared AlfaPodgrupa As String
    Public Shared KDec As Integer
    Public Shared DefTimeOut As Integer
    Public Shared DefTimeOutIzv As Integer
    Public Shared PreduprDniNanapred As Integer
    Public Shared PreduprDniNanazad As Integer
    Public Shared PreduprDni As String
    Public Shared SifAvtoDel As String
    Public Shared VleciKatPros As String
    Public Shared StoricMaxSifArt As String
    Public Shared DefSifBrand As String
    Public Shared MeniSistem As String
    Public Shared DelovGod As Integer
    Public Shared SladDali As String
    Public Shared NNabMestoKatC As String
    Public Shared RabatArtDali As String
    Public Shared KojaFirma As String
    Public Shared PoNetoCeni As String
    Public Shared KompKomintLevo As String
    Public Shared KrijNabc As String = ""
    Public Shared AnIDAutoInc As String = "D"  'vo konto vo katalog se definira vo analiticki konto(D) ili kontna grupa(N)
    Public Shared DefTipNarRaskn As Integer
    Public Shared PrikAnalScan As String
    Public Shared Ime2Boja As String
    Public Shared RokKontr As String
    Public Shared RokKontrVlez As String
    Public Shared SerBrDali As String
    Public Shared VrziDogcOrg As String
    Public Shared VrziNekojaCGrupa As String
    Public Shared VrziNekojaCGrupaKojaCena As Integer
    Public Shared VrziMagcPriem As String
    Public Shared DaliAmbVoArt As String
    Public Shared FixTrosSurov As String
    Public Shared PrikUserVoRep As String
    Public Shared PrikVremeVoRep As String
    Public Shared DevKalkEcdOpis As String
    Public Shared ImeOvojObj As String
    Public Shared TrajnArt As String
    Public Shared MaloprOrgIstiCeni As String
    Public Shared MaloprOrg2IstiCeni As String
    Public Shared MaloprGrpIstiCeni As String
    Public Shared SamoPotrPolinja As String
    Public Shared VisokaMatMaska As String
    Public Shared PakuvPolniGrid As String
    Public Shared DefOeMat As Integer
    Public Shared MatSpecMoze As String
    Public Shared Tip_DozvOrgArt As String
    Public Shared StatDokFors As String
    Public Shared DaliKaf As String
    Public Shared SistemNarNalozuv As String
    Public Shared ProvOptDozv As String
    Public Shared RestoranStd As String
    Public Shared CeniFixDod As Integer
    Public Shared ZaokrFra As Integer
    Public Shared TipCen As String
    Public Shared TipCenRab As String
    Public Shared AlfaKatHier As String
    ''' <summary>
    ''' DefaultOpciiSQL resets this to PosebniMaskiMozni.Nema, and no Konfig column is mapped to it
    ''' in EdenParam; the posebnimaskifirma column only fills the text field PosebniMaskiFirmaTemp.
    ''' </summary>
    Public Shared PosebniMaski As PosebniMaskiMozni
    Public Shared KatPriorVidObj As String
    Public Shared KomintPat As String
    Public Shared KontoVoKata As String
    Public Shared TrosFaktKolic As String
    Public Shared TrosVoNabCena As String
    Public Shared P_KirLatGrupi As String
    Public Shared PosebniMaskiFirmaTemp As String
    Public Shared TezFaktor As Decimal
    Public Shared AzStaNaracReal As String
    Public Shared PrevzDanDokCena As String
    Public Shared PrevzNarVoDokSkalDanC As String = ""
    Public Shared SladSkDali As String
    Public Shared Whm As String
    ''' <summary>
    ''' Changed by EdenParam only when the tipwhm column is exactly 'NST', which selects the
    ''' matching WHMVarijanti member; any other text leaves the Nema value written by
    ''' DefaultOpciiSQL.
    ''' </summary>
    Public Shared TipWhm As WHMVarijanti
    Public Shared NorrelorKomintZaKart As String
    Public Shared DozvTipKupKart As String
    Public Shared ZaokrStavka As Integer
    Public Shared DivizSpec As String
    Public Shared CigFirma As String
    Public Shared PratiPromFixCeni As String = ""
    Public Shared AnalMestoTros As String = ""
    Public Shared Fisc_MKProiz As String
    Public Shared LotIstSoSpecOzn As String
    Public Shared OdmaVoArkaKat As String

    Public Shared SamoPodgrVoCen As String
    ''' <summary>
    ''' ImaLiCustomPaper can only switch this to True, so the False state before each load comes
    ''' from this initializer or from DefaultOpciiSQL.
    ''' </summary>
    Public Shared PecCustomPaperSize As Boolean = False
    ''' <summary>
    ''' Country code text. Whenever it is assigned in this class, DrzavaE is recomputed from it with
    ''' RegSet.MapDrzava, and the fiscal branch in ZemiOdKonfigSQL and the font call there use the
    ''' enum rather than this text.
    ''' </summary>
    Public Shared Drzava As String = DefDrzava
    Public Shared DrzavaE As RegSet.Drzavi
    Public Shared OstaviProblemServicePack10 As String
    Public Shared Kgr_AltKolic As String
    Public Shared AlfaKatNad8 As String
    Public Shared KonvZelezo As String
    Public Shared OrgNezavis As String
    Public Shared FormStavZapPrerab As String
    Public Shared BackupPoNovo As String

    Public Shared AptFondIntegr As Boolean

    Public Shared FirmaXML As String
    Public Shared FirmaRPT As String
    Public Shared SpecMeniMagSql As String
    Public Shared UblProblSP As String
    Public Shared KontrEBoja As String
    Public Shared CenDog As String
    Public Shared ProdAvto As String
    Public Shared PocSifArtSoSerBr As String
    Public Shared PrefixForsSer As String
    Public Shared CeniForsSer As String
    Public Shared KorVoDokr As String
    Public Shared SlSifKor As Integer
    Public Shared KonfPregled As String
    Public Shared CeniFlexRab As String
    Public Shared FiscPecPlakVnesi As String
    Public Shared ListajDokrMaska As String
    Public Shared BojaMeni As String
    Public Shared OstaviCistoLatinF12 As String
    Public Shared UnicodeFors As String
    Public Shared PrivFiltOper As String
    Public Shared MatDokSoSerBr As String
    Public Shared CenKomPodgrSpec As String
    Public Shared PrefixForsSerNapustiv As String
    Public Shared MagStPrenPrima As String
    Public Shared VozilaSkratiDetali As String
    Public Shared ProektRabN As String
    ''' <summary>
    ''' PocDatWHM10 and WHMNov10 move together: EdenParam sets WHMNov10 True when the loaded date is
    ''' later than Konv.DefDatum, and DefaultOpciiSQL resets the date to Konv.DefDatum and the flag
    ''' to False.
    ''' </summary>
    Public Shared PocDatWHM10 As Date
    Public Shared WHMNov10 As Boolean
    Public Shared Izv2Mail As String
    Public Shared FiscTrs As String
    Public Shared BrisiInp As String
    Public Shared FiscIbTempFolder As String
    Public Shared KopirajUslStavki As String
    Public Shared RokKontrSitePrikPriNov As String
    Public Shared PrikVrMatDokMaska As String
    Public Shared OEMDali As Boolean
    Public Shared RelaxAuto As Boolean
    Public Shared PrikRazlMatDokMaska As Boolean
    Public Shared ProvMaskiPriZatv As String
    Public Shared AutoAuto As Boolean
    Public Shared Def_POsn_RabN As Decimal
    Public Shared AutoRelax As Boolean
    Public Shared RegBrKomKS As String
    Public Shared ServisPriemAparat As String
    Public Shared ServisFraOrgRabNal As String
    Public Shared SamF12 As String
    Public Shared FiscSwapTipd As Integer
    Public Shared FiscSifArt As String
    Public Shared MagStPrenPrima_MagSt As String
    Public Shared MaxOdazurDok As Integer
    Public Shared PrivDozvoliDokCenaIzlez As String
    Public Shared WHM_Def_Org As String
    Public Shared FiscPecPopust As String
    Public Shared WHM_X_Dolz As Integer
    Public Shared WHM_Y_Dolz As Integer
    Public Shared WHM_Z_Dolz As Integer
    Public Shared WHM_W_Dolz As Integer
    ''' <summary>
    ''' Only raised to True by the whm_4dimenzija column; no case clears it, so its False state
    ''' depends on DefaultOpciiSQL.
    ''' </summary>
    Public Shared Whm_4Dimenzija As Boolean
    Public Shared ServisIma As String
    Public Shared AkciiProdTab As Boolean
    Public Shared WHM_Star_Org As String
    Public Shared WHM_Star_Org2 As String
    Public Shared WHM_Star_Org3 As String
    Public Shared DaliDeklArt As String
    Public Shared RabnalSoPolupr As String
    Public Shared TipDnevSifra As String
    Public Shared SirAnalKto As Integer
    Public Shared DeklArtPoKup As String
    Public Shared RabPovMoz As String
    Public Shared RabNalGen As Boolean
    Public Shared RabNalGenZap As Boolean
    Public Shared ProektPoz As String
    Public Shared CenovnikDomasen As String
    Public Shared XmlExcelFont As String
    Public Shared ZabrMinusFors As String
    Public Shared KolicRabat_Raspr As String
    Public Shared DozvPrimaSiteOrg As String
    Public Shared SMDenoviIzm As Integer
    Public Shared PopUpArtTip As String
    Public Shared DozvDuplBarKod As String
    Public Shared PodgrupiKakoTugaSifra As String
    Public Shared ProvEANChecksum As String
    Public Shared ForsEANTocen As String
    Public Shared MozeGorePor As String
    Public Shared PodgrIstiCeni As String
    Public Shared Sifra_Kup_Fisc As String
    Public Shared SMFaktC_Moze0 As String
    Public Shared SMProdPrvoCena As String
    Public Shared SmProdMinMarza As Decimal
    Public Shared SmProdMaxMarza As Decimal
    Public Shared SmProdMaxDenoviIdnaAkcija As Integer
    Public Shared SmProdMaxTraenjeDenoviAkcija As Integer
    Public Shared SmNabMaxDenoviIdnaAkcija As Integer
    Public Shared SmNabMaxTraenjeDenoviAkcija As Integer
    Public Shared NomSoPak As String
    Public Shared OOCalc As String
    Public Shared KartVoBroeviAktPrivil As String
    Public Shared UpMal As Boolean
    Public Shared FLXGAkt As Boolean
    Public Shared FLXG_Mora_RefreshOdBaza As String
    Public Shared SmMarzaTipPresmAkt As Boolean
    Public Shared SmProdCZaokr As Integer
    Public Shared UpMalArt As Boolean
    Public Shared XmlRep_ZbirnoInteli As String
    Public Shared HierAsortKolku As Integer
    Public Shared KirLatPodelArt As String
    Public Shared Textil_Optim As String
    Public Shared TekGrSys As String
    Public Shared TekGrPgrSys As String
    Public Shared TekRegSys As String
    Public Shared TekGrPamti As String
    Public Shared TekPGrPamti As String
    Public Shared ForsEdm As String
    Public Shared KatalBrSys As String
    Public Shared FirmaSoMagR As Boolean
    Public Shared Avt_F8_Preview As String
    Public Shared DokCarOsn As String
    Public Shared IsklOrgEdSostArt As String
    Public Shared TextilImeEtikIzvedi As String
    Public Shared DaliAvic As String
    Public Shared DaliBeltebex As String
    Public Shared LanbeLor As String
    Public Shared PakNarSys As String
    Public Shared FiskDrivFlex As String
    Public Shared ItiDali As String
    Public Shared PatnikRelax As String
    Public Shared ImportNar As String
    Public Shared SpecTextPoKom As String
    Public Shared PrelevmVoAkciza As String
    Public Shared CarBroj_8_10 As String
    Public Shared ProPTY As Boolean
    Public Shared MaxDolzKontrBr As Integer
    Public Shared DaliIzborNematejalniDok As String
    Public Shared RN_SoPProces As String
    Public Shared DaliProverkaVerzija As String
    Public Shared verDatumSRV As Date
    Public Shared AvtAltKniz As String
    Public Shared DatNal_Prik As String
    Public Shared UserNal_Prik As String
    Public Shared DaliSSCCEdenArtPriem As String
    Public Shared DaliSSCCPovekeArtPriem As String
    Public Shared AvtoDelPL As Boolean
    Public Shared UKToken As String
    Public Shared CenDogVr As String
    Public Shared ArtOpisBar As String
    Public Shared GrupaDolz As Integer
    Public Shared AutoPrebar As String
    Public Shared KtoTrosKup As String
    Public Shared AvicLab As String
    Public Shared Zemjod As String
    Public Shared DaliStil As String
    Public Shared KtoOdGrpKnizGrDok As String
    Public Shared FinIzvSys As Boolean
    Public Shared Delov_God_Zemjod As Integer
    Public Shared ForsBTekC As String
    Public Shared Vnesi_Proiz_TipDok_Tros As String
    Public Shared PreGustaMaska_Dokr As String

    ''' <summary>
    ''' Fields from here on get their starting values in the declaration. DefaultOpciiSQL resets
    ''' only some of them (for example Grid2Dijagram, DolzOrg, TWCD, DM5 and KartKor_Dolz_Sifra);
    ''' the others keep a previously loaded value if a later Konfig read returns null for their
    ''' column.
    ''' </summary>
    Public Shared ImaDenZatvNaDevKonta As String = ""
    Public Shared MDSamoSerBr As String = ""
    Public Shared IzmSamoNaDenesniDok As String = ""
    Public Shared IzmSamoDDDatVnes As String = ""
    Public Shared DaliSSCC As String = ""
    Public Shared Grid2Dijagram As String = "N"
    Public Shared KtoSaldoKup As String = ""
    ''' <summary>
    ''' The dolzorg column only replaces this for values 3 to 5; anything else keeps the current
    ''' value, which starts at 3 here and in DefaultOpciiSQL.
    ''' </summary>
    Public Shared DolzOrg As Integer = 3
    Public Shared TWCD As String = ""
    Public Shared RabotaSoPonudi As String = ""
    Public Shared MapDivizProekt As String = ""
    Public Shared DaliPelveLin As String = ""
    Public Shared SpecIzvProdPelveLin As String = ""
    Public Shared NacPlakKusurIst As String = ""
    Public Shared TrebaZaKolicVoAbarKod As String = ""
    Public Shared SoRandBrStavr As String = ""
    Public Shared DanCenaVoCenovnik As String = ""
    Public Shared PodrComboPoIme As String = ""
    Public Shared DM5 As String = ""
    Public Shared ZalVoKartDrill As String = ""
    ''' <summary>
    ''' A zero in the kartkor_dolz_sifra column is turned back into 8, the same value used here and
    ''' in DefaultOpciiSQL; a negative value is stored unchanged.
    ''' </summary>
    Public Shared KartKor_Dolz_Sifra As Integer = 8
    Public Shared AvtKontPoRbr As String = ""
    Public Shared PodelArtZaRabat As String = ""
    Public Shared TipDRazlZnakKolic As String = ""
    Public Shared OpisPoslNabC As String = ""
    Public Shared TipNarPrevzMagC As String = ""
    Public Shared DaliSSCCZapPrerab As String = ""

    ''' <summary>
    ''' Writes built-in values into most shared fields without reading Konfig. Running it before
    ''' ZemiOdKonfigSQL gives those fields a defined value, because the loader only assigns non-null
    ''' columns and several EdenParam cases only ever raise a flag and never lower it
    ''' (BarKonfigAktiven, WHMNov10, Whm_4Dimenzija, and PecCustomPaperSize in ImaLiCustomPaper).
    ''' Fields it does not assign, such as SirAnalKto, DefOrg, DefGrOrg and the TipGot* codes only
    ''' partly, keep their declaration or earlier values.
    ''' </summary>
    Public Shared Sub DefaultOpciiSQL()
        ImePret = ""
        ImePretOrig = ""
        AdresaPret = ""
        MestoPret = ""
        EDB = ""
        ' 6 is also what remains after a load whose artsir column lies outside 1 to 20, since
        ' EdenParam only replaces ArtSir for in-range numbers.
        ArtSir = 6

        P_DanCenaPriPromena = ""
        P_SlSifArt = 0
        P_SlSifKup = 0
        SledenBrFinDokDo = 0
        P_KirLatImeArt = "K"
        P_KirLatImeKup = "K"
        ' Both warning flags start as True; EdenParam turns them off only for the exact text 'N'
        ' in their columns.
        IzmMatPredupredi = True
        IzmFinPredupredi = True

        F3FriFri = 1
        F3KalkKalk = 1
        F3KalkPrlist = 0
        F3PrenKalk = 1
        F3PrenPrlist = 0
        F3PrenFri = 1
        F3FriIsp = 0
        F3PrenIsp = 0
        F3IspVredn = "N"
        F3FriDaliIsp = "N"
        F3PrenDaliIsp = "N"
        F3DaliPecKomint = "D"
        ZatvFinEdnaOE = ""
        PratiPromCenaNaKasa = "D"
        RasknKasaPovF = "N"
        MagCenaDozvDanOpc = "N"
        MarzaOdMatVoArt = "D"
        IzlezDozvNegZal = "N"
        FiscComPort = 2 ' default COM2
        ' The FIFO start date comes from DatVre.PrvDatumGod applied to the literal text; a
        ' non-null pocdatfifo column replaces it through Konv.ObjVoDate.
        PocDatFIFO = DatVre.PrvDatumGod("01/01/2003")
        TipdBezImeKup = ""

        TxTipdPredlFixC = ""
        TxOrgPredlFixC = ""
        TxOrgNeaktFixC = ""
        ' Tolerance defaults for the Tx* settings: TxProcRazlFixC is 5 here, and TxMaxRazlNabc and
        ' TxMaxRazlFixc get small fractions below. EdenParam stores loaded Decimal values for all
        ' three without a range check.
        TxProcRazlFixC = 5
        TxTipdPredlNabC = ""
        TxOrgPredlNabc = ""
        TxOrgOsnProdC = ""
        TxDozvPromNabC = "D"
        TxDozvPromProdC = "D"
        ' TxMaxRazlNabc and TxMaxRazlFixc are Decimal fields, so these Double literals are
        ' converted to Decimal on assignment.
        TxMaxRazlNabc = 0.02
        TxMaxRazlFixc = 0.001
        ' These two are also filled together from one column: EdenParam splits a predupr_razl_fixc
        ' value of two or more characters into its first character for PreduprRazlFixc and its
        ' second for PreduprRazlFixcDef.
        PreduprRazlFixc = "D"
        PreduprRazlFixcDef = "N"
        PreduprPromCVlez = "N"
        PreduprPromCProd = "N"
        PreduprPromKatC = "N"
        PredlNabCVlez = "N"
        PredlProdCVlez = "N"
        TxNePgr1 = ""
        TxNePgr2 = ""
        ZaokrPcena = 2
        OdzemiRabatPaDodajMarza = "N"
        OdzemiRabatPaDodajMarzaFixc = "D"
        DefObrazecPriem = ""
        ' EdenParam overwrites this only with non-blank text, so this literal stays both when the
        ' def_zemja_komint column is null and when it holds only spaces.
        DefZemjaKomint = "Makedonija"
        CeniFixKolku = 0
        SpeCenaSifrovnik = ""

        CenaNaslov1 = ""
        CenaNaslov2 = ""
        CenaNaslov3 = ""
        ' Only this price heading has a non-empty default; the other CenaNaslov fields stay empty
        ' unless their own column supplies text.
        CenaNaslov0 = "Kat.cena"
        CenaNaslovSpe = ""
        CenaNaslov4 = ""
        CenaNaslov5 = ""
        CenaNaslov6 = ""

        Cena1SoDanok = "D"
        Cena2SoDanok = "D"
        Cena3SoDanok = "D"
        CenaSpeSoDanok = "D"
        Cena4SoDanok = "D"
        Cena5SoDanok = "D"
        Cena6SoDanok = "D"
        ' Each of the six Cena*Zaokr fields defaults to 2, as does ZaokrPcena above; EdenParam
        ' stores loaded values for them with no range check, so 0 or a negative number passes
        ' through.
        Cena1Zaokr = 2
        Cena2Zaokr = 2
        Cena3Zaokr = 2
        Cena4Zaokr = 2
        Cena5Zaokr = 2
        Cena6Zaokr = 2
        CenaNabSifrovnik = ""
        FakturnaSifrovnik = ""
        CenaPriPren = 0
        FixCeProzor = ""
        PrikNabCIzl = "N"

        ' KalkPodr has three characters by default, matching the width EdenParam pads a loaded
        ' value to with 'S'; FraPodr has one.
        KalkPodr = "SSS"
        FraPodr = "F"
        ProdCenaVlez = "D"
        PrevzOeMal = ""
        PrevzDokMal = ""
        PrevzDokFra = ""
        PrevzFixcMal = 0
        PrevzPovekeDok = ""
        MagCeSkrijIzlez = ""
        OeZaNabCeni = ""
        DokZaNabCeni = ""
        NabCeniOdmaPresm = ""

        TipdNabcKat1 = ""
        TipdNabcKat2 = ""
        TipdNabcKat3 = ""
        TipdNabcKat4 = ""
        OrgNabcKat1 = ""
        OrgNabcKat2 = ""
        OrgNabcKat3 = ""
        OrgNabcKat4 = ""
        DvaIstiArtJavi = ""
        FontMatTocki = 0
        OrgSpecZal1 = ""
        OrgSpecZal2 = ""

        ' Day limits used here are 4000 back and 5 ahead; EdenParam applies no range check to
        ' these or to PreduprDniNanapred and PreduprDniNanazad, which get the same two numbers
        ' below.
        MaxDniNanazad = 4000
        MaxDniNanapred = 5

        PrefixFri = ""
        SufixFri = ""
        PovekeSmetki = ""
        EkranDef = ""
        DefGrupaOrgZal = ""
        IsklKupProd = ""
        TipDokProd = ""
        TipDokMesReal = ""
        TipDokPren = ""

        ' Sixteen type codes are set here. Only the eight tipd_* columns for TipFkup through
        ' TipDevUdob are mapped in EdenParam, so the eight TipGot* codes always keep these
        ' literals after a load.
        TipFkup = "801"
        TipFdob = "802"
        TipUkup = "803"
        TipUdob = "804"
        TipDevFkup = "805"
        TipDevFdob = "806"
        TipDevUkup = "807"
        TipDevUdob = "808"
        TipGotFkup = "811"
        TipGotFdob = "812"
        TipGotUkup = "813"
        TipGotUdob = "814"
        TipGotFkupDev = "815"
        TipGotFdobDev = "816"
        TipGotUkupDev = "817"
        TipGotUdobDev = "818"

        KonfICeni = ""
        GigOrgCenaTros = ""
        GigTipdCenaTros = ""
        GigFixcTros = 0
        FceNorrelorZapisi = "N"
        AlfaKatart = "N"
        AlfaKatartPoc = "N"
        AlfaPodgrupa = "N"
        KDec = 3
        ' Starting timeouts; a value loaded from Konfig is raised to at least 10 by EdenParam,
        ' while these defaults are not checked.
        DefTimeOut = 30
        DefTimeOutIzv = 60
        PreduprDniNanapred = 5
        PreduprDniNanazad = 4000
        PreduprDni = ""
        SifAvtoDel = ""
        VleciKatPros = ""
        StoricMaxSifArt = ""
        DefSifBrand = ""
        MeniSistem = ""
        DelovGod = 0
        SladDali = ""
        NNabMestoKatC = ""
        RabatArtDali = ""
        KojaFirma = ""
        PoNetoCeni = ""
        KompKomintLevo = ""
        PrikAnalScan = ""
        KrijNabc = ""
        AnIDAutoInc = "D"
        DefTipNarRaskn = 0
        Ime2Boja = ""
        RokKontr = ""
        RokKontrVlez = ""
        SerBrDali = ""
        VrziDogcOrg = ""
        VrziNekojaCGrupa = ""
        VrziNekojaCGrupaKojaCena = 0
        VrziMagcPriem = ""
        DaliAmbVoArt = ""
        FixTrosSurov = "N"
        PrikUserVoRep = "N"
        PrikVremeVoRep = "N"
        DevKalkEcdOpis = ""
        ImeOvojObj = ""
        TrajnArt = ""
        MaloprOrgIstiCeni = ""
        MaloprOrg2IstiCeni = ""
        MaloprGrpIstiCeni = ""
        SamoPotrPolinja = ""
        VisokaMatMaska = ""
        PakuvPolniGrid = ""

        DefOeMat = 0
        MatSpecMoze = ""
        Tip_DozvOrgArt = ""
        StatDokFors = ""
        DaliKaf = ""
        SistemNarNalozuv = ""
        ProvOptDozv = ""
        RestoranStd = ""
        CeniFixDod = 0
        ZaokrFra = 0
        TipCen = ""
        TipCenRab = ""
        AlfaKatHier = "N"
        ' Resets the PosebniMaski selection to Nema; nothing in the Konfig load sets it again, so
        ' this value stands after ZemiOdKonfigSQL.
        PosebniMaski = PosebniMaskiMozni.Nema
        KatPriorVidObj = "N"
        KomintPat = "N"
        KontoVoKata = ""
        TrosFaktKolic = ""
        TrosVoNabCena = ""
        P_KirLatGrupi = "K"
        PosebniMaskiFirmaTemp = ""
        TezFaktor = 1
        AzStaNaracReal = "N"
        PrevzDanDokCena = "N"
        SladSkDali = "N"
        Whm = ""
        TipWhm = WHMVarijanti.Nema
        NorrelorKomintZaKart = "N"
        DozvTipKupKart = "D"
        ZaokrStavka = 2
        DivizSpec = ""
        CigFirma = ""
        Fisc_MKProiz = ""
        LotIstSoSpecOzn = ""
        OdmaVoArkaKat = ""
        SamoPodgrVoCen = "N"
        PecCustomPaperSize = False
        ' The country text goes back to the fallback code and DrzavaE is mapped right away, so the
        ' enum matches the text even when Konfig has no drzava value.
        Drzava = DefDrzava
        DrzavaE = RegSet.MapDrzava(Drzava)
        OstaviProblemServicePack10 = "D"
        Kgr_AltKolic = ""
        AlfaKatNad8 = ""
        KonvZelezo = ""
        OrgNezavis = ""
        FormStavZapPrerab = ""
        BackupPoNovo = "N"
        AptFondIntegr = False

        ' Only these seven members are reset; BarMatDokAktiven is not assigned here and keeps its
        ' previous value unless the barvaga_matdok column sets it.
        BarVagaKonfig.BarKonfigAktiven = False
        BarVagaKonfig.Dolz_Sifr = 0
        BarVagaKonfig.Dolz_Tez = 0
        BarVagaKonfig.Poc_Sifr = 0
        BarVagaKonfig.Poc_Tez = 0
        BarVagaKonfig.Prefix = ""
        BarVagaKonfig.VagaDavaIznos = "N"

        FirmaXML = ""
        FirmaRPT = ""
        SpecMeniMagSql = ""
        UblProblSP = ""
        KontrEBoja = ""
        CenDog = ""
        PocSifArtSoSerBr = ""
        ProdAvto = ""
        PrefixForsSer = ""
        CeniForsSer = ""
        KorVoDokr = ""
        SlSifKor = 0
        KonfPregled = ""
        CeniFlexRab = ""
        FiscPecPlakVnesi = ""
        ListajDokrMaska = ""
        BojaMeni = ""
        OstaviCistoLatinF12 = "D"
        UnicodeFors = ""
        PrivFiltOper = ""

        ' GS1 defaults; the gs1_* columns replace each member individually, so a row may override
        ' one and keep the other two.
        FormaBarGS1.Lot_RokDatProiz = "R"
        FormaBarGS1.FormaBarKod = "LK"
        FormaBarGS1.DecZaKolic = 3

        MatDokSoSerBr = ""
        CenKomPodgrSpec = ""

        PrefixForsSerNapustiv = ""
        MagStPrenPrima = ""
        VozilaSkratiDetali = ""
        ProektRabN = ""
        IzmSamoNaDenesniDok = ""

        ' PocDatWHM10 starts at Konv.DefDatum, the same value EdenParam compares against, so
        ' WHMNov10 stays False unless a later date is loaded.
        PocDatWHM10 = Konv.DefDatum
        WHMNov10 = False

        Izv2Mail = ""
        FiscTrs = ""
        BrisiInp = ""
        FiscIbTempFolder = ""

        Grid2Dijagram = "N"
        DolzOrg = 3
        TWCD = ""
        RabotaSoPonudi = ""
        MapDivizProekt = ""
        DaliPelveLin = ""
        KopirajUslStavki = ""
        RokKontrSitePrikPriNov = ""
        NacPlakKusurIst = ""
        PrikVrMatDokMaska = ""
        OEMDali = False
        RelaxAuto = False
        PrikRazlMatDokMaska = False
        ProvMaskiPriZatv = "D"
        AutoAuto = False
        Def_POsn_RabN = 0
        AutoRelax = False
        RegBrKomKS = ""
        ServisPriemAparat = ""
        ServisFraOrgRabNal = ""
        SamF12 = ""
        FiscSwapTipd = 0
        FiscSifArt = ""
        MagStPrenPrima_MagSt = ""
        MaxOdazurDok = 0
        PrivDozvoliDokCenaIzlez = ""
        WHM_Def_Org = ""
        FiscPecPopust = ""
        ' Default lengths 1, 2, 1 and 1 for the four WHM dimensions; EdenParam replaces each only
        ' with a positive value from its whm_*_dolz column.
        WHM_X_Dolz = 1
        WHM_Y_Dolz = 2
        WHM_Z_Dolz = 1
        WHM_W_Dolz = 1
        Whm_4Dimenzija = False
        ServisIma = ""
        AkciiProdTab = False
        WHM_Star_Org = ""
        WHM_Star_Org2 = ""
        WHM_Star_Org3 = ""
        DaliDeklArt = ""
        RabnalSoPolupr = ""
        DeklArtPoKup = ""
        RabPovMoz = ""
        RabNalGen = False
        RabNalGenZap = False
        ProektPoz = ""
        CenovnikDomasen = ""
        XmlExcelFont = ""
        ZabrMinusFors = ""
        KolicRabat_Raspr = ""
        DozvPrimaSiteOrg = ""
        DM5 = ""
        ZalVoKartDrill = ""
        ' Both get the same 8 that EdenParam substitutes when their column holds zero (SMDenoviIzm
        ' through SM_DEFDENOVIIZM).
        KartKor_Dolz_Sifra = 8
        SMDenoviIzm = 8
        PopUpArtTip = ""
        DozvDuplBarKod = ""
        PodgrupiKakoTugaSifra = ""
        ProvEANChecksum = ""
        ForsEANTocen = ""
        MozeGorePor = ""
        PodgrIstiCeni = ""
        Sifra_Kup_Fisc = ""
        SMFaktC_Moze0 = "N"
        SMProdPrvoCena = ""
        ' Sm* defaults: margins 5 and 60, and day counts 120 and 60 for both the Prod and Nab
        ' pairs. EdenParam stores loaded values for all six without range checks.
        SmProdMinMarza = 5
        SmProdMaxMarza = 60
        SmProdMaxDenoviIdnaAkcija = 120
        SmProdMaxTraenjeDenoviAkcija = 60
        SmNabMaxDenoviIdnaAkcija = 120
        SmNabMaxTraenjeDenoviAkcija = 60
        NomSoPak = ""
        OOCalc = ""
        KartVoBroeviAktPrivil = ""
        UpMal = False
        FLXGAkt = False
        SmMarzaTipPresmAkt = False
        SmProdCZaokr = 0
        UpMalArt = False
        XmlRep_ZbirnoInteli = ""
        HierAsortKolku = 0
        KirLatPodelArt = "K"
        Textil_Optim = ""
        TekGrSys = ""
        TekGrPgrSys = ""
        TekRegSys = ""
        TekGrPamti = ""
        TekPGrPamti = ""
        ForsEdm = ""
        KatalBrSys = ""
        FirmaSoMagR = False
        Avt_F8_Preview = ""
        DokCarOsn = ""
        IsklOrgEdSostArt = ""
        TextilImeEtikIzvedi = ""
        DaliAvic = ""
        DaliBeltebex = ""
        LanbeLor = ""
        PakNarSys = ""
        FiskDrivFlex = ""
        ItiDali = ""
        PatnikRelax = ""
        ImportNar = ""
        SpecTextPoKom = ""
        PrelevmVoAkciza = ""
        CarBroj_8_10 = ""
        ProPTY = False
        MaxDolzKontrBr = 0

        AvtAltKniz = ""
        DatNal_Prik = ""
        UserNal_Prik = ""
        DaliSSCCEdenArtPriem = ""
        DaliSSCCPovekeArtPriem = ""
        AvtoDelPL = False
        UKToken = ""
        CenDogVr = ""

        ' Defaults to 'N', and EdenParam also turns a blank flxg_mora_refreshodbaza column back
        ' into 'N'.
        FLXG_Mora_RefreshOdBaza = "N"
        ArtOpisBar = ""
        GrupaDolz = 0
        AutoPrebar = ""
        KtoTrosKup = ""
        AvicLab = ""
        Zemjod = ""
        KtoOdGrpKnizGrDok = ""
        DaliStil = "N"
        FinIzvSys = False
        Delov_God_Zemjod = 0

        OpisPoslNabC = ""
        TipNarPrevzMagC = ""
        ForsBTekC = ""
        ' Defaults to uppercase 'N'; EdenParam trims and uppercases the loaded value, so ' d '
        ' becomes 'D'.
        Vnesi_Proiz_TipDok_Tros = "N"
        PreGustaMaska_Dokr = "N"
        DaliSSCCZapPrerab = ""

    End Sub

    ''' <summary>
    ''' Returns one Konfig column as text using its own query and only the first row. If the table
    ''' is empty, the column does not exist or any step throws, the exception is swallowed and an
    ''' empty string is returned. CitajProcitano records whether ExecuteReader succeeded, so the
    ''' Catch block only closes a reader that was really opened.
    ''' </summary>
    Public Shared Function ZemiStr(ByVal ImePole As String) As String
        Dim sqlRead As SqlClient.SqlDataReader
        Dim sqlComm As New SqlClient.SqlCommand
        Dim RetVal As String = ""
        Dim CitajProcitano As Boolean = False
        Try
            With sqlComm
                .Connection = cn
                .CommandType = CommandType.Text
                ' The name is wrapped in brackets with every ']' doubled, so ab]c becomes [ab]]c]
                ' and is still read as one column identifier inside the SQL text.
                .CommandText = "SELECT [" + ImePole.Replace("]", "]]") + "] FROM Konfig"
                sqlRead = .ExecuteReader
                ' Set only after ExecuteReader returns; if the command itself fails, sqlRead was
                ' never assigned and the Catch block must not call Close on it.
                CitajProcitano = True
            End With
            With sqlRead
                If .Read Then
                    ' Looked up by name; the reader reports the unescaped name, so the original
                    ' ImePole, not the bracketed text, is the right key here.
                    RetVal = Konv.ObjVoStr(.Item(ImePole))
                End If
                ' Closing here ends the reader on the normal path; the reader's own Close does not
                ' close the connection.
                .Close()
            End With
        Catch ex As Exception
            If CitajProcitano Then sqlRead.Close()
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Reads a named column from the current row of a reader the caller already opened and moved
    ''' with Read; it neither advances nor closes the reader. A missing column, no current row or a
    ''' conversion failure all yield an empty string.
    ''' </summary>
    Public Shared Function ZemiStrOdReader(ByVal ImePole As String, ByVal sqlRead As SqlClient.SqlDataReader) As String
        Dim RetVal As String = ""
        Try
            With sqlRead
                RetVal = Konv.ObjVoStr(.Item(ImePole))
            End With
        Catch ex As Exception
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Same query and error handling as ZemiStr, but the first row's value goes through
    ''' Konv.ObjVoInt, and 0 is returned when no row is read or anything throws.
    ''' </summary>
    Public Shared Function ZemiInt(ByVal ImePole As String) As Integer
        Dim sqlRead As SqlClient.SqlDataReader
        Dim sqlComm As New SqlClient.SqlCommand
        Dim RetVal As Integer = 0
        Dim CitajProcitano As Boolean = False
        Try
            With sqlComm
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT [" + ImePole.Replace("]", "]]") + "] FROM Konfig"
                sqlRead = .ExecuteReader
                CitajProcitano = True
            End With
            With sqlRead
                If .Read Then
                    RetVal = Konv.ObjVoInt(.Item(ImePole))
                End If
                .Close()
            End With
        Catch ex As Exception
            If CitajProcitano Then sqlRead.Close()
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Same pattern as ZemiStr with Konv.ObjVoDouble; the result is 0 when the table is empty, the
    ''' column is missing or any step throws.
    ''' </summary>
    Public Shared Function ZemiDouble(ByVal ImePole As String) As Double
        Dim sqlRead As SqlClient.SqlDataReader
        Dim sqlComm As New SqlClient.SqlCommand
        Dim RetVal As Double = 0
        Dim CitajProcitano As Boolean = False
        Try
            With sqlComm
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT [" + ImePole.Replace("]", "]]") + "] FROM Konfig"
                sqlRead = .ExecuteReader
                CitajProcitano = True
            End With
            With sqlRead
                If .Read Then
                    RetVal = Konv.ObjVoDouble(.Item(ImePole))
                End If
                .Close()
            End With
        Catch ex As Exception
            If CitajProcitano Then sqlRead.Close()
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Same pattern as ZemiStr with Konv.ObjVoDec; a failure or an empty table gives 0D.
    ''' </summary>
    Public Shared Function ZemiDec(ByVal ImePole As String) As Decimal
        Dim sqlRead As SqlClient.SqlDataReader
        Dim sqlComm As New SqlClient.SqlCommand
        Dim RetVal As Decimal = 0D
        Dim CitajProcitano As Boolean = False
        Try
            With sqlComm
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT [" + ImePole.Replace("]", "]]") + "] FROM Konfig"
                sqlRead = .ExecuteReader
                CitajProcitano = True
            End With
            With sqlRead
                If .Read Then
                    RetVal = Konv.ObjVoDec(.Item(ImePole))
                End If
                .Close()
            End With
        Catch ex As Exception
            If CitajProcitano Then sqlRead.Close()
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Integer counterpart of ZemiStrOdReader: converts a named column of the caller's current row
    ''' with Konv.ObjVoInt, leaves the reader where it is, and returns 0 on any error.
    ''' </summary>
    Public Shared Function ZemiIntOdReader(ByVal ImePole As String, ByVal sqlRead As SqlClient.SqlDataReader) As Integer
        Dim RetVal As Integer = 0
        Try
            With sqlRead
                RetVal = Konv.ObjVoInt(.Item(ImePole))
            End With
        Catch ex As Exception
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Decimal counterpart of ZemiStrOdReader using Konv.ObjVoDec; the caller keeps ownership of
    ''' the reader, and any error yields 0D.
    ''' </summary>
    Public Shared Function ZemiDecOdReader(ByVal ImePole As String, ByVal sqlRead As SqlClient.SqlDataReader) As Decimal
        Dim RetVal As Decimal = 0D
        Try
            With sqlRead
                RetVal = Konv.ObjVoDec(.Item(ImePole))
            End With
        Catch ex As Exception
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Loads the live configuration: reads the first Konfig row, passes every non-null column to
    ''' EdenParam, then runs follow-up steps that need the loaded values. Unlike the Zemi* helpers
    ''' it has no Try block, so an error in the query, in any EdenParam case or in a follow-up call
    ''' propagates to the caller.
    ''' </summary>
    Public Shared Sub ZemiOdKonfigSQL()
        Dim sqlRead As SqlClient.SqlDataReader
        Dim sqlComm As New SqlClient.SqlCommand
        Dim ImePole As String
        Dim I As Integer
        Dim FieldCount As Integer

        With sqlComm
            .Connection = cn
            .CommandType = CommandType.Text
            ' Selecting every column lets a new Konfig column reach EdenParam without changing
            ' this query; a column with no matching Case is ignored.
            .CommandText = "SELECT * FROM Konfig"
            sqlRead = .ExecuteReader
        End With

        With sqlRead
            ' Only the first row is used; an empty table leaves every field at its previous value
            ' but the follow-up steps below still run.
            If .Read Then
                FieldCount = .FieldCount
                For I = 0 To FieldCount - 1
                    ' Null columns are skipped rather than converted, which is why values from
                    ' DefaultOpciiSQL or the declarations survive for them.
                    If Not .Item(I) Is DBNull.Value Then
                        ' Lowercased because the Case labels in EdenParam are all lowercase and
                        ' the string Select Case compares exactly; a column declared as Def_Org
                        ' arrives as def_org and matches.
                        ImePole = LCase(Convert.ToString(.GetName(I)))
                        EdenParam(ImePole, .Item(I))
                    End If
                Next
            End If
            .Close()
        End With

        ' A zero, whether loaded from siranalkto or left from the declaration because
        ' DefaultOpciiSQL does not assign this field, becomes 10; a negative value is kept.
        If SirAnalKto = 0 Then
            SirAnalKto = 10
        End If

        ' ImaLiCustomPaper can only set PecCustomPaperSize to True; its own errors are swallowed,
        ' so a failure here does not stop the remaining steps.
        Call ImaLiCustomPaper()
        ' Must follow the loop, because it reads OrgNezavis and may override the DefOrg value that
        ' the def_org column just set.
        Call AdjDefOrg()
        ' Uses DrzavaE and UnicodeFors, which are final only after every column has been applied.
        Call RegSet.PostaviDefaultFontAkoTreba(DrzavaE, UnicodeFors)

        Call VerzijaFramework.NajdiZapametiVerFramework()

        ' A non-blank FiskDrivFlex selects FiskDriv.CitajKonf; only when it is blank does a Kosovo
        ' country select FiskKS.CitajKonf, and otherwise neither runs. The underscore continues
        ' the single-line If, so the second If is the Else branch of the first.
        If FiskDrivFlex <> "" Then FiskDriv.CitajKonf() Else _
            If DrzavaE = RegSet.Drzavi.Kosovo Then FiskKS.CitajKonf()

    End Sub

    ''' <summary>
    ''' Gets the database's current time through the sp_SistemskoVreme output parameter and returns
    ''' only its date part. If the call throws, or the parameter comes back as DBNull
    ''' (Convert.ToDateTime throws on it), the error is swallowed and the date part of the Date
    ''' default is returned, so callers that need to detect failure must compare against that
    ''' default.
    ''' </summary>
    Public Shared Function ZemiDenesenDatumOdServer() As Date
        Dim sqlComm As SqlClient.SqlCommand
        Dim RetVal As Date

        Try
            sqlComm = New SqlClient.SqlCommand
            With sqlComm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SistemskoVreme"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@SysVreme", SqlDbType.DateTime))
                ' Output direction makes the procedure's value readable from Parameters after
                ' ExecuteNonQuery, without any result set.
                .Parameters("@SysVreme").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                RetVal = Convert.ToDateTime(.Parameters("@SysVreme").Value)
            End With
        Catch ex As Exception

        End Try
        Return RetVal.Date
    End Function

    ''' <summary>
    ''' When OrgNezavis is 'D' and Zemi.MojaOrgEd is non-blank, its trimmed text replaces DefOrg;
    ''' otherwise the def_org value stays. It is called from ZemiOdKonfigSQL after the row is
    ''' applied, so both OrgNezavis and DefOrg are already set.
    ''' </summary>
    Private Shared Sub AdjDefOrg()
        If OrgNezavis = "D" AndAlso Zemi.MojaOrgEd.Trim <> "" Then
            DefOrg = Zemi.MojaOrgEd.Trim
        End If
    End Sub

    ''' <summary>
    ''' Calls sp_DaliPecatimeCustom and sets PecCustomPaperSize to True when the first result row
    ''' has BrStavki above 0. It never sets False, so a False result depends on the flag's earlier
    ''' value, and any error, including a missing BrStavki column, is swallowed with the flag
    ''' unchanged.
    ''' </summary>
    Public Shared Sub ImaLiCustomPaper()
        Dim sqlRead As SqlClient.SqlDataReader
        Dim sqlComm As New SqlClient.SqlCommand
        Dim CitajProcitano As Boolean = False
        Try
            With sqlComm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DaliPecatimeCustom"
                .Parameters.Clear()
                sqlRead = .ExecuteReader
                CitajProcitano = True
            End With
            With sqlRead
                If .Read Then
                    If Konv.ObjVoInt(.Item("BrStavki")) > 0 Then
                        TekParam.PecCustomPaperSize = True
                    End If
                End If
                .Close()
            End With
        Catch ex As Exception
            If CitajProcitano Then sqlRead.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Maps one Konfig column to its shared field. sImePole must already be lowercase and Itemot
    ''' non-null, as ZemiOdKonfigSQL guarantees. Most cases convert with a Konv helper and assign;
    ''' some also trim, pad, clamp, split or normalize the value, and a few call TekProm, BojaMng or
    ''' SmCen immediately. The Case labels are column names that often differ from the field names
    ''' (smesto fills MestoPret, praskomintzakart fills NorrelorKomintZaKart, chsamodd fills
    ''' IzmSamoNaDenesniDok), and unknown names fall through with no effect.
    ''' </summary>
    Private Shared Sub EdenParam(ByVal sImePole As String, ByVal Itemot As Object)
        Dim PomKonst As String
        Select Case sImePole
            ' The slednasif*do and sledenbrfindokdo columns fill integer counters with no range
            ' check; slednasifoperdo is the only way SlednaSifOper leaves its declared 9999.
            Case "slednasifartdo"
                P_SlSifArt = Konv.ObjVoInt(Itemot)
            Case "slednasifkupdo"
                P_SlSifKup = Konv.ObjVoInt(Itemot)
            Case "sledenbrfindokdo"
                SledenBrFinDokDo = Konv.ObjVoInt(Itemot)
            Case "slednasifoperdo"
                SlednaSifOper = Konv.ObjVoInt(Itemot)
            Case "kirlatimeart"
                P_KirLatImeArt = Konv.ObjVoStr(Itemot)
            Case "kirlatimekup"
                P_KirLatImeKup = Konv.ObjVoStr(Itemot)
            Case "dancenapripromena"
                P_DanCenaPriPromena = Konv.ObjVoStr(Itemot)
            Case "izmmatpredupredi"
                ' Only the exact text 'N' disables the warning; 'n', a blank or any other text
                ' leaves it on. Convert.ToString is used with no trimming, so 'N ' also keeps the
                ' warning on.
                If Convert.ToString(Itemot) = "N" Then IzmMatPredupredi = False Else IzmMatPredupredi = True
            Case "izmfinpredupredi"
                If Convert.ToString(Itemot) = "N" Then IzmFinPredupredi = False Else IzmFinPredupredi = True
            Case "f3frifri"
                F3FriFri = Konv.ObjVoInt(Itemot)
            Case "f3kalkkalk"
                F3KalkKalk = Konv.ObjVoInt(Itemot)
            Case "f3kalkprlist"
                F3KalkPrlist = Konv.ObjVoInt(Itemot)
            Case "f3prenkalk"
                F3PrenKalk = Konv.ObjVoInt(Itemot)
            Case "f3prenprlist"
                F3PrenPrlist = Konv.ObjVoInt(Itemot)
            Case "f3prenfri"
                F3PrenFri = Konv.ObjVoInt(Itemot)
            Case "f3friisp"
                F3FriIsp = Konv.ObjVoInt(Itemot)
            Case "f3prenisp"
                F3PrenIsp = Konv.ObjVoInt(Itemot)
            Case "f3ispvredn"
                F3IspVredn = Konv.ObjVoStr(Itemot)
            Case "f3fridaliisp"
                F3FriDaliIsp = Konv.ObjVoStr(Itemot)
            Case "f3prendaliisp"
                F3PrenDaliIsp = Konv.ObjVoStr(Itemot)
            Case "f3dalipeckomint"
                F3DaliPecKomint = Konv.ObjVoStr(Itemot).Trim 'F112->Vnesi/izmeni/F3
            Case "zatvfinednaoe"
                ZatvFinEdnaOE = Konv.ObjVoStr(Itemot)
            Case "pratipromcenanakasa"
                PratiPromCenaNaKasa = Konv.ObjVoStr(Itemot)
            Case "rasknkasapovf"
                RasknKasaPovF = Konv.ObjVoStr(Itemot)
            Case "imepret"
                ImePret = Konv.ObjVoStr(Itemot)
            Case "adresa"
                AdresaPret = Konv.ObjVoStr(Itemot)
            Case "smesto"
                MestoPret = Konv.ObjVoStr(Itemot)
            Case "edb"
                EDB = Konv.ObjVoStr(Itemot)
            Case "marzaodmatvoart"
                MarzaOdMatVoArt = Konv.ObjVoStr(Itemot)
            Case "izlezdozvnegzal"
                IzlezDozvNegZal = Konv.ObjVoStr(Itemot)
            Case "fisc_comport"
                FiscComPort = Konv.ObjVoByte(Itemot)
            Case "devk_tipd_matfra"
                DevkTipdMatFra = Konv.ObjVoInt(Itemot)
            Case "devk_tipd_carfra"
                DevkTipdCarFra = Konv.ObjVoInt(Itemot)
            Case "devk_tipd_domfra"
                DevkTipdDomFra = Konv.ObjVoInt(Itemot)
            Case "devk_tipd_strusl"
                DevkTipdStrUsl = Konv.ObjVoInt(Itemot)
            Case "pocdatfifo"
                PocDatFIFO = Konv.ObjVoDate(Itemot)
            Case "tipd_bezimekup"
                TipdBezImeKup = Konv.ObjVoStr(Itemot)
            Case "tx_tipd_predl_fixc"
                TxTipdPredlFixC = Konv.ObjVoStr(Itemot)
            Case "tx_org_predl_fixc"
                TxOrgPredlFixC = Konv.ObjVoStr(Itemot)
            Case "tx_org_neakt_fixc"
                ' Padded with one space on each side, so '12' is stored as ' 12 ' and a blank
                ' column as two spaces; any code that compares or searches this value works with
                ' the padded form.
                TxOrgNeaktFixC = " " + Konv.ObjVoStr(Itemot) + " "
            Case "tx_proc_razl_fixc"
                TxProcRazlFixC = Konv.ObjVoDec(Itemot)
            Case "tx_tipd_predl_nabc"
                TxTipdPredlNabC = Konv.ObjVoStr(Itemot)
            Case "tx_org_predl_nabc"
                TxOrgPredlNabc = Konv.ObjVoStr(Itemot)
            Case "tx_org_osn_prodc"
                TxOrgOsnProdC = Konv.ObjVoStr(Itemot)
            Case "tx_dozv_prom_nabc"
                TxDozvPromNabC = Konv.ObjVoStr(Itemot)
            Case "tx_dozv_prom_prodc"
                TxDozvPromProdC = Konv.ObjVoStr(Itemot)
            Case "zaokr_pcena"
                ZaokrPcena = Konv.ObjVoInt(Itemot)
            Case "def_obrazec_priem"
                DefObrazecPriem = Konv.ObjVoStr(Itemot)
            Case "odzemi_rabat_pa_dodaj_marza"
                OdzemiRabatPaDodajMarza = Konv.ObjVoStr(Itemot)
            Case "odzemi_rabat_pa_dodaj_marza_fixc"
                OdzemiRabatPaDodajMarzaFixc = Konv.ObjVoStr(Itemot)
            Case "def_zemja_komint"
                ' Trim is used only for the emptiness test; a non-blank value is stored untrimmed,
                ' and a blank one keeps the 'Makedonija' default.
                PomKonst = Konv.ObjVoStr(Itemot)
                If PomKonst.Trim <> "" Then DefZemjaKomint = PomKonst
            Case "cena_naslov1"
                CenaNaslov1 = Konv.ObjVoStr(Itemot)
            Case "cena_naslov2"
                CenaNaslov2 = Konv.ObjVoStr(Itemot)
            Case "cena_naslov3"
                CenaNaslov3 = Konv.ObjVoStr(Itemot)
            Case "cena_naslov0"
                CenaNaslov0 = Konv.ObjVoStr(Itemot)
            Case "cena_naslov_spe"
                CenaNaslovSpe = Konv.ObjVoStr(Itemot)
            Case "priknabcizl"
                PrikNabCIzl = Konv.ObjVoStr(Itemot)
            Case "ceni_fix_kolku"
                CeniFixKolku = Konv.ObjVoInt(Itemot)
            Case "cena_1_sodanok"
                Cena1SoDanok = Konv.ObjVoStr(Itemot)
            Case "cena_2_sodanok"
                Cena2SoDanok = Konv.ObjVoStr(Itemot)
            Case "cena_3_sodanok"
                Cena3SoDanok = Konv.ObjVoStr(Itemot)
            Case "cena_spe_sodanok"
                CenaSpeSoDanok = Konv.ObjVoStr(Itemot)
            Case "fixce_prozor"
                FixCeProzor = Konv.ObjVoStr(Itemot)
            Case "cena_1_zaokr"
                Cena1Zaokr = Konv.ObjVoInt(Itemot)
            Case "cena_2_zaokr"
                Cena2Zaokr = Konv.ObjVoInt(Itemot)
            Case "cena_3_zaokr"
                Cena3Zaokr = Konv.ObjVoInt(Itemot)
            Case "kalk_podr"
                ' Trimmed, then right-padded with 'S' to three characters: 'F' becomes 'FSS', a
                ' blank becomes 'SSS', and a value of three or more characters is kept whole.
                KalkPodr = Konv.ObjVoStr(Itemot).Trim.PadRight(3, "S"c)
            Case "fra_podr"
                ' Padding to width 1 only affects a blank value, which becomes 'S'; that differs
                ' from the 'F' default, which applies only when the column is null.
                FraPodr = Konv.ObjVoStr(Itemot).Trim.PadRight(1, "S"c)
            Case "cena_pri_pren"
                CenaPriPren = Konv.ObjVoInt(Itemot)
            Case "prod_cena_vlez"
                ProdCenaVlez = Konv.ObjVoStr(Itemot)
            Case "prevz_oe_mal"
                PrevzOeMal = Konv.ObjVoStr(Itemot)
            Case "prevz_dok_mal"
                PrevzDokMal = Konv.ObjVoStr(Itemot)
            Case "prevz_dok_fra"
                PrevzDokFra = Konv.ObjVoStr(Itemot)
            Case "prevz_fixc_mal"
                PrevzFixcMal = Konv.ObjVoInt(Itemot)
            Case "prevz_poveke_dok"
                PrevzPovekeDok = Konv.ObjVoStr(Itemot)
            Case "magce_skrij_izlez"
                MagCeSkrijIzlez = Konv.ObjVoStr(Itemot)
            Case "cena_nab_sifrovnik"
                CenaNabSifrovnik = Konv.ObjVoStr(Itemot)
            Case "fakturna_sifrovnik"
                FakturnaSifrovnik = Konv.ObjVoStr(Itemot)
            Case "oe_za_nabceni"
                OeZaNabCeni = Konv.ObjVoStr(Itemot)
            Case "dok_za_nabceni"
                DokZaNabCeni = Konv.ObjVoStr(Itemot)
            Case "nabceni_odma_presm"
                NabCeniOdmaPresm = Konv.ObjVoStr(Itemot)
            Case "tipd_nabckat1"
                TipdNabcKat1 = Konv.ObjVoStr(Itemot)
            Case "tipd_nabckat2"
                TipdNabcKat2 = Konv.ObjVoStr(Itemot)
            Case "tipd_nabckat3"
                TipdNabcKat3 = Konv.ObjVoStr(Itemot)
            Case "tipd_nabckat4"
                TipdNabcKat4 = Konv.ObjVoStr(Itemot)
            Case "org_nabckat1"
                OrgNabcKat1 = Konv.ObjVoStr(Itemot)
            Case "org_nabckat2"
                OrgNabcKat2 = Konv.ObjVoStr(Itemot)
            Case "org_nabckat3"
                OrgNabcKat3 = Konv.ObjVoStr(Itemot)
            Case "org_nabckat4"
                OrgNabcKat4 = Konv.ObjVoStr(Itemot)
            Case "dvaistiart_javi"
                DvaIstiArtJavi = Konv.ObjVoStr(Itemot)
            Case "font_mat_tocki"
                FontMatTocki = Konv.ObjVoInt(Itemot)
            Case "org_spec_zal1"
                OrgSpecZal1 = Konv.ObjVoStr(Itemot)
            Case "org_spec_zal2"
                OrgSpecZal2 = Konv.ObjVoStr(Itemot)
            Case "tx_max_razl_nabc"
                TxMaxRazlNabc = Konv.ObjVoDec(Itemot)
            Case "tx_max_razl_fixc"
                TxMaxRazlFixc = Konv.ObjVoDec(Itemot)
            Case "predupr_razl_fixc"
                PreduprRazlFixc = Konv.ObjVoStr(Itemot)
                ' A value of two or more characters carries two settings: 'DN' stores 'D' here and
                ' 'N' in PreduprRazlFixcDef, and anything after the second character is dropped. A
                ' one-character value leaves PreduprRazlFixcDef unchanged.
                If PreduprRazlFixc.Length > 1 Then
                    PreduprRazlFixcDef = PreduprRazlFixc.Substring(1, 1)
                    PreduprRazlFixc = PreduprRazlFixc.Substring(0, 1)
                End If
            Case "max_dni_nanazad"
                MaxDniNanazad = Konv.ObjVoInt(Itemot)
            Case "max_dni_nanapred"
                MaxDniNanapred = Konv.ObjVoInt(Itemot)
            Case "prefix_fri"
                PrefixFri = Konv.ObjVoStr(Itemot)
            Case "sufix_fri"
                SufixFri = Konv.ObjVoStr(Itemot)
            Case "tx_ne_pgr1"
                TxNePgr1 = Konv.ObjVoStr(Itemot)
            Case "tx_ne_pgr2"
                TxNePgr2 = Konv.ObjVoStr(Itemot)
            Case "povekesmetki"
                PovekeSmetki = Konv.ObjVoStr(Itemot)
            Case "ekrandef"
                EkranDef = Konv.ObjVoStr(Itemot)
            Case "def_org"
                ' Trimmed, and a lone '0' means no default organization, giving an empty string;
                ' AdjDefOrg may still replace the result after the loop.
                DefOrg = Konv.ObjVoStr(Itemot).Trim
                If DefOrg = "0" Then
                    DefOrg = ""
                End If
            Case "def_grorg"
                DefGrOrg = Konv.ObjVoStr(Itemot)
            Case "def_grupa_org"
                DefGrupaOrgZal = Konv.ObjVoStr(Itemot)
            Case "tipd_fkup"
                TipFkup = Konv.ObjVoStr(Itemot)
            Case "tipd_fdob"
                TipFdob = Konv.ObjVoStr(Itemot)
            Case "tipd_ukup"
                TipUkup = Konv.ObjVoStr(Itemot)
            Case "tipd_udob"
                TipUdob = Konv.ObjVoStr(Itemot)
            Case "tipd_dev_fkup"
                TipDevFkup = Konv.ObjVoStr(Itemot)
            Case "tipd_dev_fdob"
                TipDevFdob = Konv.ObjVoStr(Itemot)
            Case "tipd_dev_ukup"
                TipDevUkup = Konv.ObjVoStr(Itemot)
            Case "tipd_dev_udob"
                TipDevUdob = Konv.ObjVoStr(Itemot)
            Case "iskucikupprodazba"
                IsklKupProd = Konv.ObjVoStr(Itemot)
            Case "tipdokprodazba"
                TipDokProd = Konv.ObjVoStr(Itemot)
            Case "specenasifrovnik"
                SpeCenaSifrovnik = Konv.ObjVoStr(Itemot)
            Case "konf_i_ceni"
                KonfICeni = Konv.ObjVoStr(Itemot)
            Case "gig_org_cena_tros"
                ' A trailing space is appended, so '5' is stored as '5 ' and a blank column as a
                ' single space; the same applies to GigTipdCenaTros below.
                GigOrgCenaTros = Konv.ObjVoStr(Itemot) + " "
            Case "gig_tipd_cena_tros"
                GigTipdCenaTros = Konv.ObjVoStr(Itemot) + " "
            Case "gig_fixc_tros"
                GigFixcTros = Konv.ObjVoInt(Itemot)
            Case "fce_norrelor_zapisi"
                FceNorrelorZapisi = Konv.ObjVoStr(Itemot)
            Case "alfakatart"
                AlfaKatart = Konv.ObjVoStr(Itemot)
                ' Letter and digit codes are split into the D/N flag and AlfaKatartPoc: 'A' gives
                ' D and D, 'C' gives D and C, '6' gives N and 6, '8' gives N and '68'. Any other
                ' value, such as 'D' or 'N', is stored as-is and AlfaKatartPoc keeps its previous
                ' value.
                If AlfaKatart = "A" Then
                    AlfaKatart = "D"
                    AlfaKatartPoc = "D"
                ElseIf AlfaKatart = "C" Then
                    AlfaKatart = "D"
                    AlfaKatartPoc = "C"
                ElseIf AlfaKatart = "6" Then
                    AlfaKatart = "N"
                    AlfaKatartPoc = "6"
                ElseIf AlfaKatart = "8" Then
                    AlfaKatart = "N"
                    AlfaKatartPoc = "68"
                End If
            Case "alfapodgrupa"
                AlfaPodgrupa = Konv.ObjVoStr(Itemot)
            Case "kdec"
                KDec = Konv.ObjVoInt(Itemot)
            Case "deftimeout"
                DefTimeOut = Konv.ObjVoInt(Itemot)
                ' Values below 10, including 0 or negative, are raised to 10; for example 5
                ' becomes 10 while 45 is kept. The report timeout below follows the same floor.
                If DefTimeOut < 10 Then DefTimeOut = 10
            Case "deftimeoutizv"
                DefTimeOutIzv = Konv.ObjVoInt(Itemot)
                If DefTimeOutIzv < 10 Then DefTimeOutIzv = 10
            Case "predupr_dni_nanapred"
                PreduprDniNanapred = Konv.ObjVoInt(Itemot)
            Case "predupr_dni_nanazad"
                PreduprDniNanazad = Konv.ObjVoInt(Itemot)
            Case "predupr_dni"
                PreduprDni = Konv.ObjVoStr(Itemot)
            Case "sifavtodel"
                SifAvtoDel = Konv.ObjVoStr(Itemot)
            Case "vleci_kat_pros"
                VleciKatPros = Konv.ObjVoStr(Itemot)
            Case "storicmaxsifart"
                StoricMaxSifArt = Konv.ObjVoStr(Itemot)
            Case "defsifbrand"
                DefSifBrand = Konv.ObjVoStr(Itemot)
            Case "meni_sistem"
                MeniSistem = Konv.ObjVoStr(Itemot)
            Case "delov_god"
                DelovGod = Konv.ObjVoInt(Itemot)
            Case "artsir"
                ' Only 1 to 20 is accepted; 0 or 25 leaves ArtSir at its previous value, which is
                ' 6 after DefaultOpciiSQL.
                Dim Br As Integer = Konv.ObjVoInt(Itemot)
                If Br >= 1 AndAlso Br <= 20 Then ArtSir = Br
            Case "slad_dali"
                SladDali = Konv.ObjVoStr(Itemot)
            Case "nnab_mesto_katc"
                NNabMestoKatC = Konv.ObjVoStr(Itemot)
            Case "rabat_art"
                RabatArtDali = Konv.ObjVoStr(Itemot)
            Case "kojafirma"
                ' From here on many text settings are trimmed before storing, while many earlier
                ' ones are not, so a padded value keeps its spaces in fields such as ImePret or
                ' EDB.
                KojaFirma = Konv.ObjVoStr(Itemot).Trim
            Case "kompkomintlevo"
                KompKomintLevo = Konv.ObjVoStr(Itemot).Trim
            Case "ponetoceni"
                PoNetoCeni = Konv.ObjVoStr(Itemot).Trim
            Case "anidautoinc"
                AnIDAutoInc = Konv.ObjVoStr(Itemot)
            Case "krij_nabc"
                KrijNabc = Konv.ObjVoStr(Itemot).Trim
            Case "deftipnarraskn"
                DefTipNarRaskn = Konv.ObjVoInt(Itemot)
            Case "prikanalscan"
                PrikAnalScan = Konv.ObjVoStr(Itemot).Trim
            Case "ime2boja"
                Ime2Boja = Konv.ObjVoStr(Itemot).Trim
            Case "predupr_prom_c_vlez"
                PreduprPromCVlez = Konv.ObjVoStr(Itemot)
            Case "predupr_prom_c_prod"
                PreduprPromCProd = Konv.ObjVoStr(Itemot)
            Case "predl_nabc_vlez"
                PredlNabCVlez = Konv.ObjVoStr(Itemot)
            Case "predl_prodc_vlez"
                PredlProdCVlez = Konv.ObjVoStr(Itemot)
            Case "rokkontr"
                RokKontr = Konv.ObjVoStr(Itemot).Trim
            Case "predupr_prom_katc"
                PreduprPromKatC = Konv.ObjVoStr(Itemot)
            Case "vrzi_dogc_org"
                VrziDogcOrg = Konv.ObjVoStr(Itemot)
                ' Kept as text but must parse to at least 1 through Konv.TxtVoInt; a value such as
                ' '0' or '-3' clears it to an empty string.
                If Konv.TxtVoInt(VrziDogcOrg) < 1 Then VrziDogcOrg = ""
            Case "rokkontrvlez"
                RokKontrVlez = Konv.ObjVoStr(Itemot).Trim
            Case "amb_vo_art"
                DaliAmbVoArt = Konv.ObjVoStr(Itemot).Trim
            Case "vrzi_nekojac_grupa"
                VrziNekojaCGrupa = Konv.ObjVoStr(Itemot)
            Case "vrzi_nekojac_grupa_kojacena"
                VrziNekojaCGrupaKojaCena = Konv.ObjVoInt(Itemot)
                ' Anything outside 1 to 3 becomes 0; for example 4 gives 0 and 2 is kept.
                If VrziNekojaCGrupaKojaCena < 1 OrElse VrziNekojaCGrupaKojaCena > 3 Then VrziNekojaCGrupaKojaCena = 0
            Case "fix_tros_surov"
                FixTrosSurov = Konv.ObjVoStr(Itemot).Trim
            Case "prikuservorep"
                PrikUserVoRep = Konv.ObjVoStr(Itemot).Trim
            Case "prikvremevorep"
                PrikVremeVoRep = Konv.ObjVoStr(Itemot).Trim
            Case "dev_kalk_ecd_opis"
                DevKalkEcdOpis = Konv.ObjVoStr(Itemot).Trim
            Case "imeovojobj"
                ImeOvojObj = Konv.ObjVoStr(Itemot).Trim
            Case "trajn_art"
                TrajnArt = Konv.ObjVoStr(Itemot).Trim

            Case "malopr_org_isticeni"
                MaloprOrgIstiCeni = Konv.ObjVoStr(Itemot).Trim
            Case "malopr_org2_isticeni"
                MaloprOrg2IstiCeni = Konv.ObjVoStr(Itemot).Trim
            Case "malopr_grp_isticeni"
                MaloprGrpIstiCeni = Konv.ObjVoStr(Itemot).Trim

            Case "serbrdali"
                SerBrDali = Konv.ObjVoStr(Itemot).Trim
            Case "samo_potr_polinja"
                SamoPotrPolinja = Konv.ObjVoStr(Itemot).Trim
            Case "visoka_mat_maska"
                VisokaMatMaska = Konv.ObjVoStr(Itemot).Trim
            Case "pakuv_polni_grid"
                PakuvPolniGrid = Konv.ObjVoStr(Itemot).Trim
            Case "def_oe_mat"
                DefOeMat = Konv.ObjVoInt(Itemot)
            Case "mat_spec_moze"
                MatSpecMoze = Konv.ObjVoStr(Itemot).Trim
            Case "tip_dozvorgart"
                Tip_DozvOrgArt = Konv.ObjVoStr(Itemot).Trim
            Case "stat_dok_fors"
                StatDokFors = Konv.ObjVoStr(Itemot).Trim
            Case "dalikaf"
                DaliKaf = Konv.ObjVoStr(Itemot).Trim
            Case "sistem_nar_nalozuv"
                SistemNarNalozuv = Konv.ObjVoStr(Itemot).Trim
            Case "prov_optdozv"
                ProvOptDozv = Konv.ObjVoStr(Itemot).Trim
            Case "restoranstd"
                RestoranStd = Konv.ObjVoStr(Itemot).Trim
            Case "ceni_fix_dod"
                CeniFixDod = Konv.ObjVoInt(Itemot)
            Case "cena_4_sodanok"
                Cena4SoDanok = Konv.ObjVoStr(Itemot)
            Case "cena_5_sodanok"
                Cena5SoDanok = Konv.ObjVoStr(Itemot)
            Case "cena_6_sodanok"
                Cena6SoDanok = Konv.ObjVoStr(Itemot)
            Case "cena_naslov4"
                CenaNaslov4 = Konv.ObjVoStr(Itemot)
            Case "cena_naslov5"
                CenaNaslov5 = Konv.ObjVoStr(Itemot)
            Case "cena_naslov6"
                CenaNaslov6 = Konv.ObjVoStr(Itemot)
            Case "cena_4_zaokr"
                Cena4Zaokr = Konv.ObjVoInt(Itemot)
            Case "cena_5_zaokr"
                Cena5Zaokr = Konv.ObjVoInt(Itemot)
            Case "cena_6_zaokr"
                Cena6Zaokr = Konv.ObjVoInt(Itemot)
            Case "zaokr_fra"
                ZaokrFra = Konv.ObjVoInt(Itemot)
            Case "tipcen"
                TipCen = Konv.ObjVoStr(Itemot).Trim
            Case "alfakathier"
                AlfaKatHier = Konv.ObjVoStr(Itemot)
            Case "katprior_vidobj"
                KatPriorVidObj = Konv.ObjVoStr(Itemot)
            Case "komintpat"
                KomintPat = Konv.ObjVoStr(Itemot)
            Case "konto_vo_kata"
                KontoVoKata = Konv.ObjVoStr(Itemot)
            Case "tros_faktkolic"
                TrosFaktKolic = Konv.ObjVoStr(Itemot)
            Case "tros_vo_nabcena"
                TrosVoNabCena = Konv.ObjVoStr(Itemot)
            Case "kirlatgrupi"
                P_KirLatGrupi = Konv.ObjVoStr(Itemot)
            Case "posebnimaskifirma"
                PosebniMaskiFirmaTemp = Konv.ObjVoStr(Itemot)
            Case "imepretorig"
                ImePretOrig = Konv.ObjVoStr(Itemot)
            Case "tezfaktor"
                TezFaktor = Konv.ObjVoDec(Itemot)
                ' Zero or negative factors become 1, so a loaded TezFaktor is never 0 or below.
                If TezFaktor <= 0 Then TezFaktor = 1
            Case "fors_latin"
                ' Not stored in a field: 'D' switches immediately through TekProm, using
                ' StaviLatYUFontKakoTekoven when Zemi.JazikEkr is 'HR' and StaviLatFontKakoTekoven
                ' otherwise; 'Y' uses StaviLatYUFontKakoTekoven, and any other value does nothing.
                Select Case Konv.ObjVoStr(Itemot)
                    Case "D"
                        If Zemi.JazikEkr = "HR" Then
                            Call TekProm.StaviLatYUFontKakoTekoven()
                        Else
                            Call TekProm.StaviLatFontKakoTekoven()
                        End If
                    Case "Y"
                        Call TekProm.StaviLatYUFontKakoTekoven()
                End Select
            Case "az_stanaracreal"
                AzStaNaracReal = Konv.ObjVoStr(Itemot)
            Case "prevz_dandokcena"
                PrevzDanDokCena = Konv.ObjVoStr(Itemot)
            Case "prevznarvodokskaldanc"
                PrevzNarVoDokSkalDanC = Konv.ObjVoStr(Itemot)
            Case "slad_sk_dali"
                SladSkDali = Konv.ObjVoStr(Itemot)
            Case "whm"
                Whm = Konv.ObjVoStr(Itemot)

            Case "tipwhm"
                Dim TmpWhm As String = Konv.ObjVoStr(Itemot)
                ' Only the exact text 'NST' changes TipWhm; other values, including a blank, leave
                ' the Nema value from DefaultOpciiSQL.
                If (TmpWhm = "NST") Then
                    TipWhm = WHMVarijanti.Nestle
                End If
            Case "praskomintzakart"
                NorrelorKomintZaKart = Konv.ObjVoStr(Itemot)
            Case "dozvtipkupkart"
                DozvTipKupKart = Konv.ObjVoStr(Itemot)
            Case "tipcenrab"
                TipCenRab = Konv.ObjVoStr(Itemot).Trim
            Case "vrzi_magc_priem"
                VrziMagcPriem = Konv.ObjVoStr(Itemot).Trim
            Case "zaokr_stavka"
                ZaokrStavka = Konv.ObjVoInt(Itemot)
                ' A zero or negative count is replaced by 2, the same value DefaultOpciiSQL uses.
                If ZaokrStavka <= 0 Then ZaokrStavka = 2
            Case "divizspec"
                DivizSpec = Konv.ObjVoStr(Itemot).Trim '1/2/3/4
            Case "anal_mestotros"
                AnalMestoTros = Konv.ObjVoStr(Itemot)
            Case "cigfirma"
                CigFirma = Konv.ObjVoStr(Itemot).Trim
            Case "pratipromfixceni"
                PratiPromFixCeni = Konv.ObjVoStr(Itemot).Trim
            Case "fisc_mkproiz"
                Fisc_MKProiz = Konv.ObjVoStr(Itemot).Trim
            Case "lot_ist_so_specozn"
                LotIstSoSpecOzn = Konv.ObjVoStr(Itemot).Trim
            Case "odmavoarkakat"
                OdmaVoArkaKat = Konv.ObjVoStr(Itemot).Trim
            Case "samopodgrvocen"
                SamoPodgrVoCen = Konv.ObjVoStr(Itemot).Trim
            Case "drzava"
                Drzava = Konv.ObjVoStr(Itemot).Trim
                ' A blank value falls back to DefDrzava, and DrzavaE is remapped on every load so
                ' the text and the enum stay in step.
                If Drzava = "" Then Drzava = DefDrzava
                DrzavaE = RegSet.MapDrzava(Drzava)
            Case "ostaviproblemservicepack10"
                OstaviProblemServicePack10 = Konv.ObjVoStr(Itemot).Trim
                ' A value other than 'D' is kept only when
                ' VerzijaFramework.DaliELosiot_SP_FW1_0_Instaliran is True; otherwise the setting
                ' is forced back to 'D'.
                If OstaviProblemServicePack10 <> "D" Then
                    If Not VerzijaFramework.DaliELosiot_SP_FW1_0_Instaliran Then OstaviProblemServicePack10 = "D"
                End If
            Case "kgr_altkolic"
                Kgr_AltKolic = Konv.ObjVoStr(Itemot).Trim
            Case "alfakatnad8"
                AlfaKatNad8 = Konv.ObjVoStr(Itemot).Trim
            Case "konv_zelezo"
                KonvZelezo = Konv.ObjVoStr(Itemot).Trim
            Case "orgnezavis"
                OrgNezavis = Konv.ObjVoStr(Itemot).Trim
            Case "form_stav_zapprerab"
                FormStavZapPrerab = Konv.ObjVoStr(Itemot).Trim
            Case "tipdokprenos"
                TipDokPren = Konv.ObjVoStr(Itemot)
            Case "aptfondintegr"
                Dim Ime As String = Konv.ObjVoStr(Itemot)
                If Ime = "D" Then AptFondIntegr = True Else AptFondIntegr = False

            Case "barvaga_prefix" ' BarVagaKon,..Prefix 
                BarVagaKonfig.Prefix = Konv.ObjVoStr(Itemot).Trim
                ' A non-blank prefix switches BarKonfigAktiven on; a blank one does not switch it
                ' off, so the off state relies on DefaultOpciiSQL having reset it.
                If BarVagaKonfig.Prefix <> "" Then BarVagaKonfig.BarKonfigAktiven = True
            Case "barvaga_poc_sifr" ' BarVagaKon.Poc_Sifr
                BarVagaKonfig.Poc_Sifr = Konv.ObjVoInt(Itemot)
            Case "barvaga_dolz_sifr"
                BarVagaKonfig.Dolz_Sifr = Konv.ObjVoInt(Itemot)
            Case "barvaga_poc_tez"
                BarVagaKonfig.Poc_Tez = Konv.ObjVoInt(Itemot)
            Case "barvaga_dolz_tez"
                BarVagaKonfig.Dolz_Tez = Konv.ObjVoInt(Itemot)
            Case "vagadavaiznos"
                BarVagaKonfig.VagaDavaIznos = Konv.ObjVoStr(Itemot).Trim
            Case "firmaxml"
                FirmaXML = Konv.ObjVoStr(Itemot).Trim
            Case "imadenzatvnadevkonta"
                ImaDenZatvNaDevKonta = Konv.ObjVoStr(Itemot)
            Case "firmarpt"
                FirmaRPT = Konv.ObjVoStr(Itemot).Trim
            Case "specmenimagsql"
                Dim PomSql As String = Konv.ObjVoStr(Itemot).Trim
                ' Only non-blank text is applied, and it goes to SpecMeniMag; a blank column keeps
                ' whatever SpecMeniMag already holds.
                If PomSql <> "" Then SpecMeniMag = PomSql
            Case "ubl_probl_sp"
                UblProblSP = Konv.ObjVoStr(Itemot).Trim
            Case "kontr_e_boja"
                KontrEBoja = Konv.ObjVoStr(Itemot).Trim
            Case "cendog"
                CenDog = Konv.ObjVoStr(Itemot).Trim
            Case "prodavto"
                ProdAvto = Konv.ObjVoStr(Itemot).Trim
            Case "prefix_fors_ser"
                PrefixForsSer = Konv.ObjVoStr(Itemot).Trim
            Case "pocsifartsoserbr"
                PocSifArtSoSerBr = Konv.ObjVoStr(Itemot)
            Case "ceni_fors_ser"
                CeniForsSer = Konv.ObjVoStr(Itemot)
            Case "kor_vo_dokr"
                KorVoDokr = Konv.ObjVoStr(Itemot)
            Case "slednasifkordo"
                SlSifKor = Konv.ObjVoInt(Itemot)
            Case "konfpregled"
                KonfPregled = Konv.ObjVoStr(Itemot)
            Case "ceniflexrab"
                CeniFlexRab = Konv.ObjVoStr(Itemot)
            Case "fisc_pec_plak_vnesi"
                FiscPecPlakVnesi = Konv.ObjVoStr(Itemot)
            Case "listaj_dokr_maska"
                ListajDokrMaska = Konv.ObjVoStr(Itemot)
            Case "bojameni"
                BojaMeni = Konv.ObjVoStr(Itemot).Trim
                ' A non-blank value is passed at once to BojaMng.PostaviSemaBoi, so loading this
                ' column has an immediate effect besides storing the text.
                If BojaMeni <> "" Then BojaMng.PostaviSemaBoi(BojaMeni)
            Case "ostavicistolatinf12"
                OstaviCistoLatinF12 = Konv.ObjVoStr(Itemot)
            Case "unicode_fors"
                UnicodeFors = Konv.ObjVoStr(Itemot)
            Case "privfiltoper"
                PrivFiltOper = Konv.ObjVoStr(Itemot)

            Case "gs1_lot_rokdat"
                FormaBarGS1.Lot_RokDatProiz = Konv.ObjVoStr(Itemot)
            Case "gs1_formabk"
                FormaBarGS1.FormaBarKod = Konv.ObjVoStr(Itemot)
            Case "gs1_deczakolic"
                ' The text form is converted with Konv.TxtVoInt16 to fit the DecZaKolic member,
                ' unlike the integer columns above that use ObjVoInt.
                FormaBarGS1.DecZaKolic = Konv.TxtVoInt16(Konv.ObjVoStr(Itemot))

            Case "matdoksoserbr"
                MatDokSoSerBr = Konv.ObjVoStr(Itemot)
            Case "mdsamoserbr"
                MDSamoSerBr = Konv.ObjVoStr(Itemot)
            Case "cenkompodgr_spec"
                CenKomPodgrSpec = Konv.ObjVoStr(Itemot)
            Case "prefixforssernapustiv"
                PrefixForsSerNapustiv = Konv.ObjVoStr(Itemot).Trim
            Case "magst_pren_prima"
                MagStPrenPrima = Konv.ObjVoStr(Itemot)
            Case "vozila_skratidetali"
                VozilaSkratiDetali = Konv.ObjVoStr(Itemot)
            Case "proektrabn"
                ProektRabN = Konv.ObjVoStr(Itemot)
            Case "chsamodd"
                IzmSamoNaDenesniDok = Konv.ObjVoStr(Itemot).Trim
            Case "izmsamodddatvnes"
                IzmSamoDDDatVnes = Konv.ObjVoStr(Itemot)
            Case "poc_dat_whm10"
                PocDatWHM10 = Konv.ObjVoDate(Itemot)
                ' Any date after Konv.DefDatum marks WHMNov10 True; an equal or earlier date
                ' leaves the flag as it was rather than clearing it.
                If (PocDatWHM10 > Konv.DefDatum) Then WHMNov10 = True
            Case "izv2mail"
                Izv2Mail = Konv.ObjVoStr(Itemot)
            Case "fisctrs"
                FiscTrs = Konv.ObjVoStr(Itemot)
            Case "brisi_inp"
                Dim ImeInp As String = Konv.ObjVoStr(Itemot)
                ' Only 'D' and 'N' are kept; every other value, a blank included, is normalized to
                ' 'Z'.
                If ImeInp = "D" OrElse ImeInp = "N" Then BrisiInp = ImeInp Else BrisiInp = "Z"
            Case "fisc_ibtemp_folder"
                FiscIbTempFolder = Konv.ObjVoStr(Itemot).Trim
            Case "grid2dijagram"
                Grid2Dijagram = Konv.ObjVoStr(Itemot)
            Case "ktosaldokup"
                KtoSaldoKup = Konv.ObjVoStr(Itemot)
            Case "dolzorg"
                Dim DolzOrgTmp As Integer = Konv.ObjVoInt(Itemot)
                ' Accepted range is 3 to 5; for example 6 or 2 keeps the current DolzOrg.
                If (DolzOrgTmp >= 3) AndAlso (DolzOrgTmp <= 5) Then DolzOrg = DolzOrgTmp
            Case "twcd"
                TWCD = Konv.ObjVoStr(Itemot)
            Case "rabotasoponudi"
                RabotaSoPonudi = Konv.ObjVoStr(Itemot)
            Case "mapdivizproekt"
                MapDivizProekt = Konv.ObjVoStr(Itemot)
            Case "daliboivel"
                DaliPelveLin = Konv.ObjVoStr(Itemot)
            Case "specizvprodboivel"
                SpecIzvProdPelveLin = Konv.ObjVoStr(Itemot)
            Case "kopirajuslstavki"
                KopirajUslStavki = Konv.ObjVoStr(Itemot)
            Case "rokkontr_site_prik_pri_nov"
                RokKontrSitePrikPriNov = Konv.ObjVoStr(Itemot)
            Case "nacplak_kusur_ist"
                NacPlakKusurIst = Konv.ObjVoStr(Itemot).Trim
            Case "prikvr_matdokmaska"
                PrikVrMatDokMaska = Konv.ObjVoStr(Itemot)
            Case "oemdali"
                Dim Som As String = Konv.ObjVoStr(Itemot)
                ' Same rule as the other Boolean columns in this method: exactly 'D' gives True
                ' and every other text, lowercase 'd' included, gives False. Some of these cases
                ' trim first (barvaga_matdok, firmasomagr, propty), others do not.
                If Som = "D" Then OEMDali = True Else OEMDali = False
            Case "relaxauto"
                Dim Som As String = Konv.ObjVoStr(Itemot)
                If Som = "D" Then RelaxAuto = True Else RelaxAuto = False
            Case "prikrazl_matdokmaska"
                Dim Som As String = Konv.ObjVoStr(Itemot)
                If Som = "D" Then
                    PrikRazlMatDokMaska = True
                Else
                    PrikRazlMatDokMaska = False
                End If
            Case "prov_maski_pri_zatv"
                ProvMaskiPriZatv = Konv.ObjVoStr(Itemot)
            Case "autoauto"
                Dim Som As String = Konv.ObjVoStr(Itemot)
                If Som = "D" Then AutoAuto = True Else AutoAuto = False
            Case "def_posn_rabn"
                Def_POsn_RabN = Konv.ObjVoDec(Itemot)
            Case "trebazakolicvoabarkod"
                TrebaZaKolicVoAbarKod = Konv.ObjVoStr(Itemot)
            Case "autorelax"
                Dim Som As String = Konv.ObjVoStr(Itemot)
                If Som = "D" Then AutoRelax = True Else AutoRelax = False
            Case "reg_br_kom_ks"
                RegBrKomKS = Konv.ObjVoStr(Itemot)
            Case "servis_priem_aparat"
                ServisPriemAparat = Konv.ObjVoStr(Itemot)
            Case "servis_fra_org_rabnal"
                ServisFraOrgRabNal = Konv.ObjVoStr(Itemot)

            Case "samf12"
                SamF12 = Konv.ObjVoStr(Itemot)
            Case "fisc_swap_tipd"
                FiscSwapTipd = Konv.ObjVoInt(Itemot)
            Case "fisc_sifart"
                FiscSifArt = Konv.ObjVoStr(Itemot)
            Case "magst_pren_prima_magst"
                MagStPrenPrima_MagSt = Konv.ObjVoStr(Itemot)
            Case "max_odazur_dok"
                MaxOdazurDok = Konv.ObjVoInt(Itemot)
            Case "privdozvolidokcenaizlez"
                PrivDozvoliDokCenaIzlez = Konv.ObjVoStr(Itemot)
            Case "whm_def_org"
                WHM_Def_Org = Konv.ObjVoStr(Itemot).Trim
            Case "sorandbrstavr"
                SoRandBrStavr = Konv.ObjVoStr(Itemot)
            Case "fisc_pec_popust"
                FiscPecPopust = Konv.ObjVoStr(Itemot)
            Case "whm_x_dolz"
                ' Each of X, Y and Z is replaced only by a positive length; 0 or a negative value
                ' keeps the current one (1, 2 and 1 after DefaultOpciiSQL).
                Dim PomX As Integer = Konv.ObjVoInt(Itemot)
                If PomX > 0 Then WHM_X_Dolz = PomX
            Case "whm_y_dolz"
                Dim PomY As Integer = Konv.ObjVoInt(Itemot)
                If PomY > 0 Then WHM_Y_Dolz = PomY
            Case "whm_z_dolz"
                Dim PomZ As Integer = Konv.ObjVoInt(Itemot)
                If PomZ > 0 Then WHM_Z_Dolz = PomZ
            Case "servisima"
                ServisIma = Konv.ObjVoStr(Itemot)
            Case "akciiprodtab"
                Dim Som As String = Konv.ObjVoStr(Itemot)
                If Som = "D" Then AkciiProdTab = True Else AkciiProdTab = False
            Case "whm_star_org"
                WHM_Star_Org = Konv.ObjVoStr(Itemot).Trim
            Case "whm_star_org2"
                WHM_Star_Org2 = Konv.ObjVoStr(Itemot).Trim
            Case "whm_star_org3"
                WHM_Star_Org3 = Konv.ObjVoStr(Itemot).Trim
            Case "dalideklart"
                DaliDeklArt = Konv.ObjVoStr(Itemot).Trim
            Case "rabnal_so_polupr"
                RabnalSoPolupr = Konv.ObjVoStr(Itemot).Trim
            Case "tipdnevsifra"
                TipDnevSifra = Konv.ObjVoStr(Itemot).Trim
            Case "siranalkto"
                ' A zero stored here is replaced by 10 in ZemiOdKonfigSQL after the loop; negative
                ' values are kept.
                SirAnalKto = Konv.ObjVoInt(Itemot)
            Case "deklartpokup"
                DeklArtPoKup = Konv.ObjVoStr(Itemot).Trim
            Case "rabpovmoz"
                RabPovMoz = Konv.ObjVoStr(Itemot).Trim
            Case "rabnal_gen"
                Dim Som As String = Konv.ObjVoStr(Itemot)
                If Som = "D" Then RabNalGen = True Else RabNalGen = False
            Case "rabnal_gen_zap"
                Dim Som As String = Konv.ObjVoStr(Itemot)
                If Som = "D" Then RabNalGenZap = True Else RabNalGenZap = False
            Case "proektpoz"
                ProektPoz = Konv.ObjVoStr(Itemot).Trim
            Case "dancenavocenovnik"
                DanCenaVoCenovnik = Konv.ObjVoStr(Itemot)
            Case "cenovnikdomasen"
                CenovnikDomasen = Konv.ObjVoStr(Itemot).Trim
            Case "xml_excel_font"
                XmlExcelFont = Konv.ObjVoStr(Itemot).Trim
            Case "zabrminusfors"
                ZabrMinusFors = Konv.ObjVoStr(Itemot).Trim
            Case "kolicrabat_raspr"
                KolicRabat_Raspr = Konv.ObjVoStr(Itemot).Trim
            Case "podrcombopoime"
                PodrComboPoIme = Konv.ObjVoStr(Itemot).Trim
            Case "dozv_prima_siteorg"
                DozvPrimaSiteOrg = Konv.ObjVoStr(Itemot).Trim
            Case "dm5"
                DM5 = Konv.ObjVoStr(Itemot).Trim
            Case "kartkor_dolz_sifra"
                KartKor_Dolz_Sifra = Konv.ObjVoInt(Itemot)
                ' Zero is mapped back to 8; a negative value is stored unchanged.
                If KartKor_Dolz_Sifra = 0 Then KartKor_Dolz_Sifra = 8
            Case "zal_vo_kart_drill"
                ZalVoKartDrill = Konv.ObjVoStr(Itemot).Trim
            Case "sm_denoviizm"
                SMDenoviIzm = Konv.ObjVoInt(Itemot)
                ' Zero is mapped to SM_DEFDENOVIIZM; a negative value is stored unchanged.
                If SMDenoviIzm = 0 Then SMDenoviIzm = SM_DEFDENOVIIZM
            Case "popuparttip"
                PopUpArtTip = Konv.ObjVoStr(Itemot).Trim
            Case "dozvduplbarkod"
                DozvDuplBarKod = Konv.ObjVoStr(Itemot).Trim
            Case "podgrupi_kako_tugasifra"
                PodgrupiKakoTugaSifra = Konv.ObjVoStr(Itemot).Trim
            Case "prov_ean_checksum"
                ProvEANChecksum = Konv.ObjVoStr(Itemot).Trim
            Case "fors_ean_tocen"
                ForsEANTocen = Konv.ObjVoStr(Itemot).Trim
            Case "moze_gorepor"
                MozeGorePor = Konv.ObjVoStr(Itemot).Trim
            Case "podgr_isti_ceni"
                PodgrIstiCeni = Konv.ObjVoStr(Itemot).Trim
            Case "sifra_kup_fisc"
                Sifra_Kup_Fisc = Konv.ObjVoStr(Itemot).Trim
            Case "sm_faktc_moze0"
                SMFaktC_Moze0 = Konv.ObjVoStr(Itemot).Trim
            Case "sm_prod_prvocena"
                SMProdPrvoCena = Konv.ObjVoStr(Itemot).Trim
            Case "sm_prod_minmarza"
                SmProdMinMarza = Konv.ObjVoDec(Itemot)
            Case "sm_prod_maxmarza"
                SmProdMaxMarza = Konv.ObjVoDec(Itemot)
            Case "sm_prod_max_denovi_idna_akcija"
                SmProdMaxDenoviIdnaAkcija = Konv.ObjVoInt(Itemot)
            Case "sm_prod_max_traenje_denovi_akcija"
                SmProdMaxTraenjeDenoviAkcija = Konv.ObjVoInt(Itemot)
            Case "sm_nab_max_denovi_idna_akcija"
                SmNabMaxDenoviIdnaAkcija = Konv.ObjVoInt(Itemot)
            Case "sm_nab_max_traenje_denovi_akcija"
                SmNabMaxTraenjeDenoviAkcija = Konv.ObjVoInt(Itemot)
            Case "nom_so_pak"
                NomSoPak = Konv.ObjVoStr(Itemot).Trim
            Case "oocalc"
                OOCalc = Konv.ObjVoStr(Itemot).Trim
            Case "kart_vo_broevi_akt_privil"
                KartVoBroeviAktPrivil = Konv.ObjVoStr(Itemot).Trim
            Case "avtkontporbr"
                AvtKontPoRbr = Konv.ObjVoStr(Itemot)
            Case "upmal"
                Dim Som As String = Konv.ObjVoStr(Itemot)
                If Som = "D" Then UpMal = True Else UpMal = False
            Case "flxgakt"
                Dim Som As String = Konv.ObjVoStr(Itemot)
                If Som = "D" Then FLXGAkt = True Else FLXGAkt = False

            Case "sm_marza_tip_presm_spec"
                Dim Marza_TipPresm As Integer = Konv.ObjVoInt(Itemot) ' marza=tip_presm(1/2/3)+isto5335(=4) 
                ' Only a positive code activates the special margin mode and is handed to
                ' SmCen.MapMarzaTipPresm; 0 or negative leaves SmMarzaTipPresmAkt as it was.
                If Marza_TipPresm > 0 Then
                    SmMarzaTipPresmAkt = True
                    Call SmCen.MapMarzaTipPresm(Marza_TipPresm)
                End If

            Case "sm_prodc_zaokr"
                SmProdCZaokr = Konv.ObjVoInt(Itemot)
            Case "upmal_art"
                Dim Som As String = Konv.ObjVoStr(Itemot)
                If Som = "D" Then UpMalArt = True Else UpMalArt = False
            Case "xmlrep_zbirnointeli"
                XmlRep_ZbirnoInteli = Konv.ObjVoStr(Itemot).Trim
            Case "whm_w_dolz"
                ' Same positive-only rule as the X, Y and Z lengths; the fallback is 1.
                Dim PomW As Integer = Konv.ObjVoInt(Itemot)
                If PomW > 0 Then WHM_W_Dolz = PomW
            Case "whm_4dimenzija"
                Dim Som4 As String = Konv.ObjVoStr(Itemot).Trim
                ' Only 'D' sets the flag; other values do not clear it, so a False state depends
                ' on DefaultOpciiSQL.
                If Som4 = "D" Then Whm_4Dimenzija = True
            Case "hierasortkolku"
                HierAsortKolku = Konv.ObjVoInt(Itemot)
            Case "kirlatpodelart"
                KirLatPodelArt = Konv.ObjVoStr(Itemot)
            Case "textil_optim"
                Textil_Optim = Konv.ObjVoStr(Itemot)
            Case "barvaga_matdok" ' BarVagaKonfig.BarMatDokAktiven
                Dim Som As String = Konv.ObjVoStr(Itemot).Trim
                If Som = "D" Then BarVagaKonfig.BarMatDokAktiven = True Else BarVagaKonfig.BarMatDokAktiven = False
            Case "tekgrsys"
                TekGrSys = Konv.ObjVoStr(Itemot)
            Case "tekgrpgrsys"
                TekGrPgrSys = Konv.ObjVoStr(Itemot)
            Case "tekregsys"
                TekRegSys = Konv.ObjVoStr(Itemot)
            Case "fors_edm"
                ForsEdm = Konv.ObjVoStr(Itemot)
            Case "katalbrsys"
                KatalBrSys = Konv.ObjVoStr(Itemot)

            Case "firmasomagr"
                Dim Som As String = Konv.ObjVoStr(Itemot).Trim
                If Som = "D" Then FirmaSoMagR = True Else FirmaSoMagR = False
            Case "avt_f8_preview"
                Avt_F8_Preview = Konv.ObjVoStr(Itemot)
            Case "dok_car_osn"
                DokCarOsn = Konv.ObjVoStr(Itemot)
            Case "iskl_orged_sostart"
                IsklOrgEdSostArt = Konv.ObjVoStr(Itemot)
            Case "textil_ime_etik_izvedi"
                TextilImeEtikIzvedi = Konv.ObjVoStr(Itemot)
            Case "daliavic"
                DaliAvic = Konv.ObjVoStr(Itemot)
            Case "dalibeltebex"
                DaliBeltebex = Konv.ObjVoStr(Itemot)
            Case "lanbelor"
                LanbeLor = Konv.ObjVoStr(Itemot)
            Case "paknarsys"
                PakNarSys = Konv.ObjVoStr(Itemot)
            Case "fiskdrivflex"
                ' Trimmed so a whitespace-only value counts as blank when ZemiOdKonfigSQL picks
                ' between FiskDriv and FiskKS.
                FiskDrivFlex = Konv.ObjVoStr(Itemot).Trim
            Case "itidali"
                ItiDali = Konv.ObjVoStr(Itemot)
            Case "patnik_relax"
                PatnikRelax = Konv.ObjVoStr(Itemot)
            Case "import_nar"
                ImportNar = Konv.ObjVoStr(Itemot)
            Case "spectextpokom"
                SpecTextPoKom = Konv.ObjVoStr(Itemot)
            Case "prelevm_vo_akciza"
                PrelevmVoAkciza = Konv.ObjVoStr(Itemot)
            Case "carbroj_8_10"
                CarBroj_8_10 = Konv.ObjVoStr(Itemot)
            Case "propty"
                Dim Som As String = Konv.ObjVoStr(Itemot).Trim
                If Som = "D" Then ProPTY = True Else ProPTY = False
            Case "max_dolz_kontrbr"
                MaxDolzKontrBr = Konv.ObjVoInt(Itemot)
            Case "dalisscc"
                DaliSSCC = Konv.ObjVoStr(Itemot)
            Case "izbornematdok"
                DaliIzborNematejalniDok = Konv.ObjVoStr(Itemot)
            Case "verdatum"
                ' Only place verDatumSRV is assigned; DefaultOpciiSQL does not reset it, so a
                ' reload with a null verdatum keeps the earlier date.
                verDatumSRV = Konv.ObjVoDate(Itemot)
            Case "rn_sopproces"
                RN_SoPProces = Konv.ObjVoStr(Itemot)
            Case "avtaltkniz"
                AvtAltKniz = Konv.ObjVoStr(Itemot)
            Case "datnal_prik"
                DatNal_Prik = Konv.ObjVoStr(Itemot).Trim
            Case "usernal_prik"
                UserNal_Prik = Konv.ObjVoStr(Itemot).Trim
            Case "dalissccedenartpriem"
                DaliSSCCEdenArtPriem = Konv.ObjVoStr(Itemot).Trim
            Case "dalissccpovekeartpriem"
                DaliSSCCPovekeArtPriem = Konv.ObjVoStr(Itemot).Trim
            Case "avtodelpl"
                Dim Som As String = Konv.ObjVoStr(Itemot).Trim
                If Som = "D" Then AvtoDelPL = True Else AvtoDelPL = False
            Case "uktoken"
                UKToken = Konv.ObjVoStr(Itemot).Trim
            Case "cendogvr"
                CenDogVr = Konv.ObjVoStr(Itemot).Trim

            Case "proveriverzija"
                DaliProverkaVerzija = Konv.ObjVoStr(Itemot)
                ' Blank or whitespace becomes 'N'; a non-blank value is stored untrimmed.
                If DaliProverkaVerzija.Trim = "" Then DaliProverkaVerzija = "N"

            Case "tipdokmesreal"
                TipDokMesReal = Konv.ObjVoStr(Itemot)

            Case "flxg_mora_refreshodbaza"
                FLXG_Mora_RefreshOdBaza = Konv.ObjVoStr(Itemot)
                ' Same blank-to-'N' rule as proveriverzija; a non-blank value keeps its spaces.
                If FLXG_Mora_RefreshOdBaza.Trim = "" Then FLXG_Mora_RefreshOdBaza = "N"
            Case "art_opis_bar"
                ArtOpisBar = Konv.ObjVoStr(Itemot).Trim
            Case "grupa_dolz"
                GrupaDolz = Konv.ObjVoInt(Itemot)
            Case "podelartzarabat"
                PodelArtZaRabat = Konv.ObjVoStr(Itemot)
            Case "autoprebar"
                AutoPrebar = Konv.ObjVoStr(Itemot)
            Case "ktotroskup"
                KtoTrosKup = Konv.ObjVoStr(Itemot)
            Case "aviclab"
                AvicLab = Konv.ObjVoStr(Itemot)
            Case "zemjod"
                Zemjod = Konv.ObjVoStr(Itemot)
            Case "ktoodgrpknizgrdok"
                KtoOdGrpKnizGrDok = Konv.ObjVoStr(Itemot).Trim
            Case "dalistil"
                DaliStil = Konv.ObjVoStr(Itemot).Trim
            Case "finizvsys"
                Dim Som As String = Konv.ObjVoStr(Itemot).Trim
                If Som = "D" Then FinIzvSys = True Else FinIzvSys = False
            Case "delov_god_zemjod"
                Delov_God_Zemjod = Konv.ObjVoInt(Itemot)

            Case "tipdrazlznakkolic"
                ' TipDRazlZnakKolic and TipNarPrevzMagC are not reset by DefaultOpciiSQL, so a
                ' later load with a null column keeps the earlier text.
                TipDRazlZnakKolic = Konv.ObjVoStr(Itemot)
            Case "opis_posl_nabc"
                OpisPoslNabC = Konv.ObjVoStr(Itemot).Trim
            Case "tipnarprevzmagc"
                TipNarPrevzMagC = Konv.ObjVoStr(Itemot)
            Case "forsbtekc"
                ForsBTekC = Konv.ObjVoStr(Itemot)
            Case "vnesi_proiz_tipdok_tros"
                ' Trimmed and uppercased, so ' d ' is stored as 'D'.
                Vnesi_Proiz_TipDok_Tros = Konv.ObjVoStr(Itemot).Trim.ToUpper
            Case "backupponovo"
                ' Stored untrimmed with no normalization, so a blank column replaces the 'N'
                ' default with an empty string.
                BackupPoNovo = Konv.ObjVoStr(Itemot)
            Case "pregustamaska_dokr"
                PreGustaMaska_Dokr = Konv.ObjVoStr(Itemot)
            Case "dalisscczapprerab"
                DaliSSCCZapPrerab = Konv.ObjVoStr(Itemot)

        End Select
    End Sub

End Class
