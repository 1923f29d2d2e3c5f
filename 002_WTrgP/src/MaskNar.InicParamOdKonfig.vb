' Loads settings from the Konfig table into members of this form and also holds the form's
' designer plumbing. InicParamOdKonfig runs a text query over the class's shared connection cn,
' reads one row, and copies each column into a member through the helpers ZemiStrOdReader,
' ZemiIntOdReader and ZemiDecOdReader. Some values are adjusted as they are loaded: a few are
' trimmed, some comma lists are split into arrays, one code is checked against its allowed values,
' and one list gets a default. The function returns True on success; on any exception it shows the
' message and returns False. Dispose releases the designer components before calling the base
' class.
Imports System.Data.SqlClient

Partial Public Class MaskNar

    Inherits MaskOpst

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Reads every column of the first row only. The result of Read is not checked, so any further
    ''' rows in Konfig are ignored. Members are filled in the order listed, so when a later column
    ''' throws, the members before it already hold the new values and the rest keep their old ones.
    ''' </summary>
    Private Function InicParamOdKonfig() As Boolean
        Dim Cmd As New SqlCommand()
        Dim conn As SqlDataReader
        ' Despite its name, conn holds the data reader and not a connection. ImaConn becomes True
        ' only once ExecuteReader has succeeded, so the Catch block closes the reader only when
        ' one exists.
        Dim ImaConn As Boolean = False
        Try
            With Cmd
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT * FROM Konfig"
                ' The reader stays open on the shared connection cn until Close is called below or
                ' in the Catch block. By default a SqlConnection allows only one open reader at a
                ' time, so other commands on cn must wait until it is closed.
                conn = .ExecuteReader()
                ImaConn = True
            End With
            With conn
                .Read()
                PakuvMaska = ZemiStrOdReader("pakuv_maska", conn)
                ' PakuvOpc is not read from Konfig; it is reset to an empty string on every load.
                PakuvOpc = ""
                TrosPakuv = ZemiStrOdReader("tros_pakuv", conn)
                PrevzScanpal = ZemiStrOdReader("prevz_scanpal", conn)
                SifGrOrgZaRezZal = ZemiStrOdReader("SifGrOrgZaRezZal", conn)
                KutijaNar = ZemiStrOdReader("kutija_nar", conn)
                ZabrNeaktArt = ZemiStrOdReader("zabr_neakt_art", conn)
                RabatOdPodgr = ZemiStrOdReader("rabat_od_podgr", conn)
                CenPoPodgrTipKup = ZemiStrOdReader("CenPoPodgrTipKup", conn)
                NarRabatVleziFlex = ZemiStrOdReader("nar_rabat_vlezi_flex", conn)
                RabatOdKom = ZemiStrOdReader("rabat_od_kom", conn)
                KasaOdKom = ZemiStrOdReader("kasa_od_kom", conn)
                RokOdKom = ZemiStrOdReader("rok_od_kom", conn)
                KomercOdKom = ZemiStrOdReader("komerc_od_kom", conn)
                CenaOdKom = ZemiStrOdReader("cena_od_kom", conn)
                PecNaracPoLok = ZemiStrOdReader("pecnaracpolok", conn)
                NarZabrNamCena = ZemiStrOdReader("nar_zabr_nam_cena", conn)
                CeniKomintTend = ZemiStrOdReader("ceni_komint_dog", conn)
                ' SegaCeniKomintTend is not a column; it is reset to False on every load.
                SegaCeniKomintTend = False
                ForsLokPraznaPecNar = ZemiStrOdReader("fors_lok_prazna_pecnar", conn)
                FixCenaNar = ZemiIntOdReader("fix_cena_nar", conn)
                '---- 27.01.2010
                bForsKomerc = ZemiStrOdReader("nar_fors_komerc", conn)
                bForsDat = ZemiStrOdReader("nar_fors_dat", conn)
                bNarSamoDat = ZemiStrOdReader("nar_samo_dat", conn)
                ' These columns are read as integers and stored as strings, so a stored 5 becomes
                ' "5".
                bDefOe = CStr(ZemiIntOdReader("nar_brz_oe", conn))
                bDefNar = CStr(ZemiIntOdReader("nar_brz_dok", conn))
                bDefNar2 = CStr(ZemiIntOdReader("nar_brz_dok2", conn))
                KontrPovNarKup = ZemiStrOdReader("kontr_pov_nar_kup", conn)
                RabatNeLokac = ZemiStrOdReader("rabat_ne_lokac", conn)
                ' String.Split always returns at least one element. "a,b" gives UBound 1, and an
                ' empty value gives one empty element with UBound 0. Because of this, the flag on
                ' the next line is True whenever the column was read.
                acRabatNeLokac = RabatNeLokac.Split(","c)
                RabatOgrLokacIma = CBool(IIf(acRabatNeLokac IsNot Nothing AndAlso UBound(acRabatNeLokac) >= 0, True, False))
                PodgSlobFix = ZemiStrOdReader("podg_slob_fix", conn)
                ' Split works the same way here, so PodgSlobFixIma follows the same rule as
                ' RabatOgrLokacIma above.
                acPodgSlobFix = PodgSlobFix.Split(","c)
                PodgSlobFixIma = CBool(IIf(acPodgSlobFix IsNot Nothing AndAlso UBound(acPodgSlobFix) >= 0, True, False))
                bVednasLimit = ZemiStrOdReader("komint_vednas_limit", conn)
                bPrikSaldoVednas = ZemiStrOdReader("prik_saldo_vednas", conn)
                bFixCGotovina = ZemiStrOdReader("fix_c_gotov", conn)
                ' Only "", "1", "2" and "3" are kept; any other stored code, such as "4", is
                ' cleared to an empty string.
                If bFixCGotovina <> "" AndAlso bFixCGotovina <> "1" AndAlso bFixCGotovina <> "2" AndAlso bFixCGotovina <> "3" Then
                    bFixCGotovina = ""
                End If
                PosFraGrupa = ZemiStrOdReader("posfragrupa", conn).Trim()
                PosFraTipNar = ZemiStrOdReader("posfratipnar", conn).Trim()
                RabatPodgrTend = ZemiStrOdReader("rabat_podgr_tend", conn)
                SpecRabatMod = ZemiStrOdReader("specrabat", conn)
                SpecGrpCenKom = ZemiStrOdReader("spec_grp_cen_kom", conn)
                NarBezVredn = ZemiStrOdReader("nar_bez_vredn", conn)
                CenKomRabatTend = ZemiStrOdReader("cen_kom_rabat", conn)
                CenKomRabat0Spec = ZemiStrOdReader("cen_kom_rabat0_spec", conn)
                NarMarza = ZemiStrOdReader("nar_marza", conn)
                PrikTezStavka = ZemiStrOdReader("dok_prik_tez", conn)
                GarKrijNar = ZemiStrOdReader("gar_krij_nar", conn)
                bPredlDefNar = ZemiStrOdReader("predl_def_nar", conn)
                TendCeniTipd = ZemiStrOdReader("tend_ceni_tipd", conn).Trim
                ' The elements are not trimmed individually: "20, 21" splits into "20" and " 21",
                ' so entries must be stored without spaces after the commas.
                acTendCeniTipd = TendCeniTipd.Split(","c)
                CeniTendNeto = ZemiStrOdReader("ceni_tend_neto", conn)
                MozeC0Izlez = ZemiStrOdReader("moze_c0_izl", conn)
                MozeC0Vlez = ZemiStrOdReader("moze_c0_vl", conn)
                KomercBrzNar = ZemiStrOdReader("komerc_brznar", conn)
                PredlNarPoOdjava = ZemiStrOdReader("PredlNarPoOdjava", conn)
                bDefDatNarPlusDena = ZemiIntOdReader("DefDatNar", conn)
                PredlNarOdZal0 = ZemiStrOdReader("nar_od_zal0", conn)
                bDatNarDatIspor = ZemiStrOdReader("DatNarDatIspor", conn)
                OsnCenKom = ZemiStrOdReader("osn_cen_kom", conn)
                bZatvNar = ZemiStrOdReader("ZatvNar", conn)
                CijaFakt = ZemiStrOdReader("CijaFakt", conn).Trim()
                DozvTipNarProd = ZemiStrOdReader("DozvTipNarProd", conn).Trim()
                PovRabatiVoGrid = ZemiStrOdReader("PovRabatiVoGrid", conn)
                KanalKupBezKolicRabat = ZemiStrOdReader("KanalKupBezKolicRabat", conn)
                wRabatPoPodelArt = ZemiStrOdReader("RabatPoPodelArt", conn)
                AkciiPodelKup = ZemiStrOdReader("AkciiPodelKup", conn)
                KursVoDokr = ZemiStrOdReader("Kurs_Vo_Dokr", conn)
                PredlKursTek = ZemiStrOdReader("predl_kurs_tek", conn)
                AltKolicEDevCena = ZemiStrOdReader("Alt_Kolic_E_DevCena", conn)
                wPrevzNarOdDokr = ZemiStrOdReader("PrevzNarOdDokr", conn)
                SirSekvSerBr = ZemiIntOdReader("SirSekvSerBr", conn)
                SpecGrpCenRabat = ZemiStrOdReader("spec_grp_cen_rabat", conn)
                SlobRabatKDrugo2 = ZemiStrOdReader("SlobRabatKDrugo2", conn)
                PakuvDec = ZemiStrOdReader("pakuv_dec", conn)
                IzmenaTugaNar = ZemiStrOdReader("izmena_tuga_nar", conn)
                PodigPodrStaNar = ZemiStrOdReader("PodigPodrStaNar", conn)
                CenKomPodgrKojaPodel = ZemiStrOdReader("cenkompodgr_kojapodel", conn).Trim
                RezZalSporedTipNar = ZemiStrOdReader("RezZalSporedTipNar", conn)
                LimitPoDiv = ZemiStrOdReader("LimitPoDiv", conn)
                TolerDenaSaldoDosp = ZemiIntOdReader("TolerDenaSaldoDosp", conn)
                ProektVoDokr = ZemiStrOdReader("ProektVoDokr", conn).Trim
                TekstGVoNar = ZemiStrOdReader("TekstG_Nar_Dali", conn).Trim
                DokCenaDozvDanOpc = ZemiStrOdReader("DokCenaDozvDanOpc", conn)
                PreglNerealizirani = ZemiStrOdReader("PreglNerealizirani", conn).Trim
                NarDaliDatOcek = ZemiStrOdReader("NarDaliDatOcek", conn)
                wCijaNar = ZemiStrOdReader("CijaNarac", conn)
                UslCeniFixMap = ZemiStrOdReader("usl_ceni_fix_map", conn)
                ' The flag is set only when the map text is not blank after trimming and the
                ' companion column equals exactly "D". The string comparison is case-sensitive, so
                ' "d" leaves the flag False.
                If UslCeniFixMap.Trim <> "" AndAlso ZemiStrOdReader("usl_ceni_fix_map_dalinar", conn) = "D" Then
                    UslCeniFixIma = True
                Else
                    UslCeniFixIma = False
                End If
                TovList_Odma = ZemiStrOdReader("narac_tovlist_odma", conn)
                SifNivoZabrFK = ZemiStrOdReader("SifNivoZabrFK", conn)
                SifNivoZabrTipNar = ZemiStrOdReader("SifNivoZabrTipNar", conn)
                OsnCenKomBazen = ZemiStrOdReader("OsnCenKomBazen", conn).Trim
                RabatCenovEAkc = ZemiStrOdReader("RabatCenovEAkc", conn)
                wZabraniTarifa = ZemiStrOdReader("dokr_zabrani_tar", conn)
                ZabrObjNula = ZemiStrOdReader("ZabrObjNula", conn)
                KObjZemiOdDrCen = ZemiStrOdReader("KObjZemiOdDrCen", conn)
                TipNarNedeliPrik = ZemiStrOdReader("tipnar_nedeli_prik", conn).Trim
                ' A blank column falls back to the list "20,21,41", so acTipNarNedeliPrik always
                ' has three or more elements when no list is configured.
                If TipNarNedeliPrik = "" Then TipNarNedeliPrik = "20,21,41"
                acTipNarNedeliPrik = TipNarNedeliPrik.Split(","c)
                ' This value is read as a decimal through its own helper rather than as a string.
                KolicRabat_Raspr_Max = ZemiDecOdReader("KolicRabat_Raspr_Max", conn)
                '22.06.2017
                AvtNar = ZemiStrOdReader("nar_form_avt_minmaxopt", conn)
                PrevozDokr = ZemiStrOdReader("Prevoz_Dokr", conn)
                TipNarStatus = ZemiStrOdReader("tipnar_status", conn).Trim
                ' acTipNarStatus is assigned only when the column is not blank. When it is blank,
                ' the array keeps whatever value it held before this call.
                If TipNarStatus <> "" Then
                    acTipNarStatus = TipNarStatus.Split(","c)
                End If
                NarPoAsortSpec = ZemiStrOdReader("nar_po_asort_spec", conn).Trim
                CenPoPodgrTipArt = ZemiStrOdReader("CenPoPodgrTipArt", conn)
                PustiSlobKupNar = ZemiStrOdReader("pusti_slob_kup_nar", conn).Trim
                ZalNegPakSys = ZemiStrOdReader("ZalNegPakSys", conn).Trim
                SpecParfim = ZemiStrOdReader("SpecParfim", conn).Trim
                NarSiteDodInfo = ZemiStrOdReader("nar_site_dodinfo", conn).Trim
                GrpZalNar1 = ZemiStrOdReader("grpzalnar1", conn).Trim
                GrpZalNar2 = ZemiStrOdReader("grpzalnar2", conn).Trim
                CenPoPodgr_Rabat2 = ZemiStrOdReader("CenPoPodgr_Rabat2", conn)
                FixniCeniNar = ZemiStrOdReader("fixni_ceni_nar", conn)
                KomercMnoziNeto = ZemiStrOdReader("komerc_mnozi_neto", conn)
                bNabCKatArtBezDDV = ZemiStrOdReader("NabCKatArtBezDDV", conn)
                NabCenaSifrovnik = ZemiStrOdReader("nab_cena_sifrovnik", conn)
                PredlCenaVlezNar = ZemiStrOdReader("PredlCenaVlezNar", conn)
                ZabrIzmenaImaPrev = ZemiStrOdReader("ZabrIzmenaImaPrev", conn)
                ' Closing the reader here releases cn for the next command before the function
                ' returns True.
                .Close()
            End With
        Catch Ex As Exception
            ' The Catch block covers failures from the query and from any column read. The message
            ' box shows only the exception text, and returning False leaves it to the caller to
            ' react.
            If ImaConn = True Then conn.Close()
            MsgBox(Ex.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' When disposing is True, the designer's components container is disposed first, and then the
    ''' base form does its own cleanup. The base Dispose is called in either case.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'MaskNar
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Name = "MasNar"

    End Sub

End Class
