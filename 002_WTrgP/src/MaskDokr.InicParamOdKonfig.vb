' Reads the Konfig table through a data reader on cn and copies the columns of the first row into
' fields of the document-entry form, one field per setting. The reads are spread over
' ZemiStrOdReader, ZemiIntOdReader and ZemiDecOdReader, and a few text values are turned into
' decimals with Konv.TxtVoDec. Many text settings are also split on commas, or once on a space,
' into arrays. For some of these lists a Boolean "Ima" flag is derived that says whether the list
' has any content. A few fields are assigned only under a condition: the second-database stock
' group and TipDRaspr. Those fields otherwise keep the values they had before the call. The
' function returns True after the reader is closed normally, or shows the exception text and
' returns False, leaving the fields partly updated.
Imports System.Data
Imports System.Data.SqlClient

Imports System.Resources
Imports System
Imports System.Threading.Thread
Imports System.Data.OleDb
Imports ADODB
Imports ADOR
Imports System.Web

Imports WTrgP.DajTastatura
Imports CrystalDecisions.CrystalReports.Engine

Imports Microsoft.Office.Core

Partial Public Class MaskDokr

    Inherits MaskOpst

    ''' <summary>
    ''' Loads the form's document-entry settings from the first row of the Konfig table into fields
    ''' of this form. Each setting is fetched by its column name. If anything throws, the message is
    ''' shown in a message box and the function returns False.
    ''' </summary>
    Private Function InicParamOdKonfig() As Boolean

        ' A new command object is built on each call and bound to cn just below, so no command
        ' state carries over between loads.
        Dim cmdKonf As New System.Data.SqlClient.SqlCommand
        ' Assigned only inside the Try. The Catch uses lTran, not this variable, to decide whether
        ' there is an open reader to close.
        Dim rstKonf As System.Data.SqlClient.SqlDataReader

        ' Being a local, it starts False on every call. It becomes True at the one point where
        ' rstKonf is known to hold an open reader.
        Dim lTran As Boolean = False

        ' The query, every column read and the normal close share one Try. A failure at any step
        ' jumps straight to the single Catch, skipping every assignment after the failing line.
        Try

            With cmdKonf
                ' cn has to be open before this function runs, because ExecuteReader on a closed
                ' connection throws, and that would reach the Catch with lTran still False.
                .Connection = cn
                .CommandType = CommandType.Text

                ' The query has no WHERE clause, so the whole table is returned even though only
                ' one row is consumed below.
                .CommandText = "SELECT * FROM Konfig"
                ' The open reader occupies cn until it is closed at the end of the With block or
                ' in the Catch. Until then, no other command can run on cn unless the connection
                ' allows multiple active result sets.
                rstKonf = .ExecuteReader
                ' Placed after ExecuteReader rather than before it, so an exception thrown by
                ' ExecuteReader leaves lTran False and rstKonf unassigned.
                lTran = True
            End With

            ' Inside this block the leading-dot calls Read and Close act on rstKonf, while the
            ' TekParam helpers receive rstKonf as an explicit argument.
            With rstKonf

                ' Only the first row returned is used. The query has no ORDER BY, so if Konfig
                ' holds more than one row, which row comes first is not fixed.
                .Read()

                ' The Boolean returned by Read is not checked, so an empty Konfig table is not
                ' detected before this point, and the helper calls below run anyway.
                bPrikSaldoVednas = TekParam.ZemiStrOdReader("prik_saldo_vednas", rstKonf)
                bPocOeTend = TekParam.ZemiStrOdReader("poc_oe_tend", rstKonf)
                bSkokniIsprArtikli = TekParam.ZemiStrOdReader("skokni_ispr_artikli", rstKonf)

                ' From here on, each assignment copies one named column, and nothing is validated
                ' or range-checked. Whatever the helper returns is stored as it is.
                KasaPoDDVDali = TekParam.ZemiStrOdReader("KasaPoDDV", rstKonf)
                PrevzScanpal = TekParam.ZemiStrOdReader("prevz_scanpal", rstKonf)
                bIsklMarza = TekParam.ZemiStrOdReader("isklmarza", rstKonf)
                MnoziPakuvTez = TekParam.ZemiStrOdReader("mnozipakuvtez", rstKonf)

                KomercMnoziNeto = TekParam.ZemiStrOdReader("komerc_mnozi_neto", rstKonf)
                NorrelorPredlVlezMalo = TekParam.ZemiStrOdReader("norrelor_predl_vlez_malo", rstKonf)
                ' Read as an integer with ZemiIntOdReader, unlike the text settings around it.
                ' predupr_pod_marza_pren below is read the same way.
                PreduprPodMarza = TekParam.ZemiIntOdReader("predupr_pod_marza", rstKonf)

                PreduprDobPriPriem = TekParam.ZemiStrOdReader("PreduprDobPriPriem", rstKonf)

                PreduprPodMarzaPren = TekParam.ZemiIntOdReader("predupr_pod_marza_pren", rstKonf)

                RegionFors = TekParam.ZemiStrOdReader("region_fors", rstKonf)
                ZalPrimaDolu = TekParam.ZemiStrOdReader("zal_prima_dolu", rstKonf)

                FraMarza = TekParam.ZemiStrOdReader("fra_marza", rstKonf)

                PakuvMaska = TekParam.ZemiStrOdReader("pakuv_maska", rstKonf)
                ' PakuvOpc is not read from Konfig; it is reset to an empty string on every load.
                PakuvOpc = ""
                ' This and the following packaging settings are stored untrimmed, so any padding
                ' in the column stays in the field.
                TrosPakuv = TekParam.ZemiStrOdReader("tros_pakuv", rstKonf)
                PakuvDec = TekParam.ZemiStrOdReader("pakuv_dec", rstKonf)
                PakuvOpomDec = TekParam.ZemiStrOdReader("pakuv_opom_dec", rstKonf)
                FlexPakuvMaska = TekParam.ZemiStrOdReader("flex_pakuv_maska", rstKonf)
                TezMaska = TekParam.ZemiStrOdReader("tez_maska", rstKonf)
                CenaOdKom = TekParam.ZemiStrOdReader("cena_od_kom", rstKonf)

                ' RabatOdKom and KasaOdKom are later compared with "D" when deciding whether
                ' rabatkom_iskltip is kept. PredlOdNivo is tested for being non-empty there.
                RabatOdKom = TekParam.ZemiStrOdReader("rabat_od_kom", rstKonf)
                KasaOdKom = TekParam.ZemiStrOdReader("kasa_od_kom", rstKonf)
                RokOdKom = TekParam.ZemiStrOdReader("rok_od_kom", rstKonf)
                RokOdDobav = TekParam.ZemiStrOdReader("rok_od_dobav", rstKonf)

                PredlOdNivo = TekParam.ZemiStrOdReader("predl_od_nivo", rstKonf)
                RabatOdPodgr = TekParam.ZemiStrOdReader("rabat_od_podgr", rstKonf)
                CenPoPodgrTipKup = TekParam.ZemiStrOdReader("CenPoPodgrTipKup", rstKonf)
                CenPoPodgrTipArt = TekParam.ZemiStrOdReader("CenPoPodgrTipArt", rstKonf)

                PrevzPoDatDok = TekParam.ZemiStrOdReader("prevz_podat_dok", rstKonf)
                PrevzNarZalGrp = TekParam.ZemiStrOdReader("PrevzNarZalGrp", rstKonf)

                MozeC0Izlez = TekParam.ZemiStrOdReader("moze_c0_izl", rstKonf)
                MozeK0Izlez = TekParam.ZemiStrOdReader("moze_k0_izl", rstKonf)
                MozeC0Vlez = TekParam.ZemiStrOdReader("moze_c0_vlez", rstKonf)

                FaktSamoPoNar = TekParam.ZemiStrOdReader("faktsamoponar", rstKonf)
                PreduprMalRazl = TekParam.ZemiStrOdReader("predupr_mal_razl", rstKonf)
                NarZatvSekogas = TekParam.ZemiStrOdReader("nar_zatv_sekogas", rstKonf)

                NarPoLokac = TekParam.ZemiStrOdReader("narpolokac", rstKonf)
                NarPrevzRokUces = TekParam.ZemiStrOdReader("nar_prevz_rok_uces", rstKonf)

                NarZabrCenaPrevz = TekParam.ZemiStrOdReader("nar_zabr_cena_prevz", rstKonf)

                DokPrevzRokUces = TekParam.ZemiStrOdReader("dok_prevz_rok_uces", rstKonf)
                ' The raw text stays in RabatNePodgr, and the array and flag built below come from
                ' it.
                RabatNePodgr = TekParam.ZemiStrOdReader("rabat_ne_podgr", rstKonf)
                ' Items are split on commas without trimming, e.g. "10,20" gives {"10","20"} but
                ' "10, 20" gives {"10"," 20"}. An empty setting still gives one empty item.
                acRabatNePodgr = RabatNePodgr.Split(",")
                ' Worked cases: "" splits into {""}, which has UBound 0 and an empty first item,
                ' so the flag is False. "10" gives {"10"}, so it is True. "," gives {"",""} with
                ' UBound 1, so it is True even though both items are empty. IIf returns Object,
                ' and Convert.ToBoolean turns that back into a Boolean.
                RabatOgrPodgrIma = Convert.ToBoolean(IIf(acRabatNePodgr Is Nothing OrElse UBound(acRabatNePodgr) < 0 OrElse (UBound(acRabatNePodgr) = 0 AndAlso acRabatNePodgr(0) = ""), False, True))


                ' IIf evaluates both branches, so the rabatkom_iskltip column is read from the
                ' reader even when the result is thrown away. The value is kept only when
                ' RabatOdKom or KasaOdKom is "D", or PredlOdNivo is non-empty; otherwise it
                ' becomes "".
                RabatKomIsklTip = IIf(RabatOdKom = "D" OrElse KasaOdKom = "D" OrElse PredlOdNivo <> "", TekParam.ZemiStrOdReader("rabatkom_iskltip", rstKonf), "").ToString

                ' This list is split on a single space, unlike the comma lists elsewhere. Two
                ' spaces in a row give an empty entry, e.g. "A  B" becomes {"A", "", "B"}.
                acRabatKomIsklTip = RabatKomIsklTip.Split(" ")
                ' Same rule as for RabatOgrPodgrIma. Traced: with RabatOdKom "N", KasaOdKom "N"
                ' and PredlOdNivo "", RabatKomIsklTip is "" and splits into {""}, so the flag is
                ' False. " " splits into {"",""} and sets it True.
                RabatOgrTipIma = Convert.ToBoolean(IIf(acRabatKomIsklTip Is Nothing OrElse UBound(acRabatKomIsklTip) < 0 OrElse (UBound(acRabatKomIsklTip) = 0 AndAlso acRabatKomIsklTip(0) = ""), False, True))

                bDaliSodrziEd = TekParam.ZemiStrOdReader("Dali_SodrziEd", rstKonf)

                ' SpecRabatMod, KomercOdKom and PatnikOrgedFors are plain text copies, with no
                ' splitting or trimming.
                SpecRabatMod = TekParam.ZemiStrOdReader("specrabat", rstKonf)
                KomercOdKom = TekParam.ZemiStrOdReader("komerc_od_kom", rstKonf)
                PatnikOrgedFors = TekParam.ZemiStrOdReader("patnik_orged_fors", rstKonf)

                RabatAktSekogas = TekParam.ZemiStrOdReader("rabat_akt_sekogas", rstKonf)

                TxDodOrgPredlNabc = TekParam.ZemiStrOdReader("tx_dodorg_predl_nabc", rstKonf)
                ' No "Ima" flag is computed for this list, so code that uses acTxDodOrgPredlNabc
                ' gets {""} when the setting is blank.
                acTxDodOrgPredlNabc = TxDodOrgPredlNabc.Split(",")
                ' Unlike tx_dodorg_predl_nabc just above, this value is kept only as a string and
                ' is not split.
                TxGrOrgPredlNabc = TekParam.ZemiStrOdReader("tx_grorg_predl_nabc", rstKonf)

                ' This flag is always cleared on load; nothing in Konfig sets it here.
                TipdPrevzDozvIma = False
                ' Stored untrimmed, like most text settings in this stretch.
                SkrijBtnFix = TekParam.ZemiStrOdReader("skrij_btnfix", rstKonf)

                bGledajDanDokMaska = TekParam.ZemiStrOdReader("gledaj_dandokmaska", rstKonf)

                TendCeniMat = TekParam.ZemiStrOdReader("tend_ceni_mat", rstKonf)
                bTipdImaDanokAnaliziraj = TekParam.ZemiStrOdReader("tipd_imadanok", rstKonf)

                RabatForsKomb = TekParam.ZemiStrOdReader("rabat_fors_komb", rstKonf)
                ElegKonv = TekParam.ZemiStrOdReader("eleg_konv", rstKonf)

                bVednasLimit = TekParam.ZemiStrOdReader("komint_vednas_limit", rstKonf)

                NarPrevzDanDokC = TekParam.ZemiStrOdReader("nar_prevz_dandokc", rstKonf)
                ' The raw map text is kept untrimmed in UslCeniFixMap. Only the emptiness test
                ' below trims it.
                UslCeniFixMap = TekParam.ZemiStrOdReader("usl_ceni_fix_map", rstKonf)

                ' Whitespace-only values count as empty, so "  " leaves UslCeniFixIma False.
                If UslCeniFixMap.Trim <> "" Then UslCeniFixIma = True Else UslCeniFixIma = False

                RestoranPaziVidArt = TekParam.ZemiStrOdReader("restoranpazividart", rstKonf)

                ' Read through ZemiDecOdReader. FixMarzaFond and KolicRabat_Raspr_Max further down
                ' are read the same way.
                SpecFormaPecProc = TekParam.ZemiDecOdReader("Spec_Forma_Pec_Proc", rstKonf)
                ' Settings read with .Trim lose surrounding spaces, while those without it keep
                ' them as stored. Comparisons against untrimmed fields must allow for padding.
                SpecFormaPecKoic = TekParam.ZemiStrOdReader("Spec_Forma_Pec_Koic", rstKonf).Trim

                DokVleziCenaRabIzl = TekParam.ZemiStrOdReader("Dok_Vlezi_CenaRab_Izl", rstKonf)
                DokVleziCenaRabVl = TekParam.ZemiStrOdReader("Dok_Vlezi_CenaRab_Vl", rstKonf)

                PredvCeni0Moze = TekParam.ZemiStrOdReader("PredvCeni_0_Moze", rstKonf)
                ' Trimmed, so a column padded with spaces still compares equal to the bare value.
                PosFraGrupa = TekParam.ZemiStrOdReader("posfragrupa", rstKonf).Trim

                DaliDivizii = TekParam.ZemiStrOdReader("dalidivizii", rstKonf).Trim

                IgnVleciKatProsPrima = TekParam.ZemiStrOdReader("Ign_Vleci_Kat_Pros_Prima", rstKonf)
                RabatOgrTipd = TekParam.ZemiStrOdReader("rabat_ne_tipd", rstKonf)
                acRabatOgrTipd = RabatOgrTipd.Split(",")
                ' For any array that Split returns, this IIf yields True. The flag is turned off
                ' only by the blank-value check that follows. A value of "," therefore still
                ' leaves it True, because it splits into two empty items.
                RabatOgrTipdIma = Convert.ToBoolean(IIf(acRabatOgrTipd Is Nothing OrElse UBound(acRabatOgrTipd) < 0, False, True))
                ' String.Split always returns at least one element, so an empty setting gives {""}
                ' with UBound 0. This check is what turns the flag off for a blank setting.
                If Not acRabatOgrTipd Is Nothing AndAlso acRabatOgrTipd.Length = 1 AndAlso acRabatOgrTipd(0) = "" Then
                    RabatOgrTipdIma = False
                End If
                MagStTipd = TekParam.ZemiStrOdReader("MagSt_so_tipd", rstKonf)
                acMagStTipd = MagStTipd.Split(",")
                ' Built the same way as RabatOgrTipdIma, including the later correction for a
                ' blank setting.
                MagStTipdIma = Convert.ToBoolean(IIf(acMagStTipd Is Nothing OrElse UBound(acMagStTipd) < 0, False, True))
                ' Same rule as for rabat_ne_tipd: a blank MagSt_so_tipd splits into {""}, and this
                ' check clears MagStTipdIma for it.
                If Not acMagStTipd Is Nothing AndAlso acMagStTipd.Length = 1 AndAlso acMagStTipd(0) = "" Then
                    MagStTipdIma = False
                End If
                RabatPodgrTend = TekParam.ZemiStrOdReader("rabat_podgr_tend", rstKonf)
                ' The F3 and deposit settings that follow are plain untrimmed text copies.
                CenKomRabatTend = TekParam.ZemiStrOdReader("cen_kom_rabat", rstKonf)

                bGledajVoCenPrevzNar = TekParam.ZemiStrOdReader("GledajVoCenPrevzNar", rstKonf)
                bForsPoMarza = TekParam.ZemiStrOdReader("ForsPoMarza", rstKonf)

                F3PriMestoPrList = TekParam.ZemiStrOdReader("F3PriMestoPrlist", rstKonf)

                F3PrenKalkTipd = TekParam.ZemiStrOdReader("F3PrenKalkTipd", rstKonf)

                F3PrenPrListTipd = TekParam.ZemiStrOdReader("F3PrenPrListTipd", rstKonf)

                KonfForsDanMag = TekParam.ZemiStrOdReader("Konf_Fors_DanMag", rstKonf)
                DepozAmbDali = TekParam.ZemiStrOdReader("DepozAmb_Dali", rstKonf)
                OrgEdPrenBezDepoz = TekParam.ZemiStrOdReader("OrgEdPrenBezDepoz", rstKonf)

                UplOdmaDokrKasa = TekParam.ZemiStrOdReader("Upl_Odma_Dokr_Kasa", rstKonf)

                ' Spremil_Dokr and Prevoz_Dokr are read next to each other but are stored
                ' separately, with no link between them here.
                SpremilDokr = TekParam.ZemiStrOdReader("Spremil_Dokr", rstKonf)
                PrevozDokr = TekParam.ZemiStrOdReader("Prevoz_Dokr", rstKonf)

                MozePrethPlatFra = TekParam.ZemiStrOdReader("Moze_Preth_Plat_Fra", rstKonf)

                TipdKursPaz = TekParam.ZemiStrOdReader("Tipd_Kurs_Paz", rstKonf)
                KomintNeKasa = TekParam.ZemiStrOdReader("Komint_Ne_Kasa", rstKonf)

                PrikGarVednas = TekParam.ZemiStrOdReader("Prik_Gar_Vednas", rstKonf)
                CenaGrupaPredl = TekParam.ZemiStrOdReader("Cena_Grupa_Predl", rstKonf)
                LikvidMag = TekParam.ZemiStrOdReader("likvid_mag", rstKonf)
                CenUslRab0Def = TekParam.ZemiStrOdReader("cen_usl_rab_0_def", rstKonf)

                PredlDobavKako = TekParam.ZemiStrOdReader("Predl_Dobav_Kako", rstKonf)
                PrevzPecat = TekParam.ZemiStrOdReader("Prevz_Pecat", rstKonf)
                DomKalkPoslNab = TekParam.ZemiStrOdReader("Dom_Kalk_PoslNab", rstKonf)
                AltKolicEDevCena = TekParam.ZemiStrOdReader("Alt_Kolic_E_DevCena", rstKonf)

                ' Stored untrimmed. Code comparing it to a fixed value must allow for padding in
                ' the column.
                KursVoDokr = TekParam.ZemiStrOdReader("Kurs_Vo_Dokr", rstKonf)

                PrikTezStavka = TekParam.ZemiStrOdReader("dok_prik_tez", rstKonf)
                PrevzRealNar = TekParam.ZemiStrOdReader("prevz_real_nar", rstKonf)

                TendCeniTipd = TekParam.ZemiStrOdReader("tend_ceni_tipd", rstKonf).Trim
                ' Only the whole string is trimmed, not each item, so " 01, 02 " becomes {"01","
                ' 02"}. The same holds for the other comma lists built below.
                acTendCeniTipd = TendCeniTipd.Split(",")
                ' Read between the two tend_ceni_tipd lists but not split itself.
                CeniTendNeto = TekParam.ZemiStrOdReader("ceni_tend_neto", rstKonf)

                TendCeniTipdVlez = TekParam.ZemiStrOdReader("tend_ceni_tipdVlez", rstKonf).Trim

                ' Built from the trimmed TendCeniTipdVlez, so a blank column gives {""} here as
                ' well, and no flag is derived for it.
                acTendCeniTipdVlez = TendCeniTipdVlez.Split(",")

                PredlKursTek = TekParam.ZemiStrOdReader("predl_kurs_tek", rstKonf)

                KrijFraIzl = TekParam.ZemiStrOdReader("krij_fra_izl", rstKonf)
                SpecGrpCenKom = TekParam.ZemiStrOdReader("spec_grp_cen_kom", rstKonf)
                KomintIPrima = TekParam.ZemiStrOdReader("komint_i_prima", rstKonf)
                TendProbajPren = TekParam.ZemiStrOdReader("tend_probaj_pren", rstKonf)
                PrevzOdZal = TekParam.ZemiStrOdReader("PrevzOdZal", rstKonf)
                bForsKomerc = TekParam.ZemiStrOdReader("dok_fors_komerc", rstKonf)
                NabCenaSifrovnik = TekParam.ZemiStrOdReader("nab_cena_sifrovnik", rstKonf)
                AltSifriKomSeDozv = TekParam.ZemiStrOdReader("alt_sifri_kom_se_dozv", rstKonf)
                ZemiSamoPrvKontr = TekParam.ZemiStrOdReader("ZemiSamoPrvKontr", rstKonf)
                CenovZaKDrugo1 = TekParam.ZemiStrOdReader("CenovZaKDrugo1", rstKonf)
                TipDTrebBezDDV = TekParam.ZemiStrOdReader("TipDTrebuvBezDDV", rstKonf)
                ' A decimal read through ZemiDecOdReader, in the middle of text settings.
                FixMarzaFond = TekParam.ZemiDecOdReader("fix_marza_fond", rstKonf)
                PrevzFriOdDrugaBazaZaKup = TekParam.ZemiStrOdReader("PrevzFriOdDrugaBazaZaKup", rstKonf)
                PrevzOdImeDrugaBaza = TekParam.ZemiStrOdReader("PrevzOdImeDrugaBaza", rstKonf)
                IsklNivoDokr = TekParam.ZemiStrOdReader("iskl_nivo_dokr", rstKonf)
                FirDrugo5 = TekParam.ZemiStrOdReader("fir_drugo5", rstKonf)
                OrgEdWild = TekParam.ZemiStrOdReader("org_ed_wild", rstKonf)
                RabatZadrziIzm = TekParam.ZemiStrOdReader("rabat_zadrzi_izm", rstKonf)
                ' Trimmed, like the other Spec_Forma_Pec text settings except
                ' SpecFormaPecSpecRabatKomint further down.
                SpecFormaPecFlexRabat = TekParam.ZemiStrOdReader("Spec_Forma_Pec_FlexRabat", rstKonf).Trim

                IsprVredESka = TekParam.ZemiStrOdReader("Ispr_Vred_E_Ska", rstKonf)
                OsnCenKom = TekParam.ZemiStrOdReader("osn_cen_kom", rstKonf).Trim
                SpecFormaPecTipd = TekParam.ZemiStrOdReader("Spec_Forma_Pec_TipD", rstKonf).Trim

                TipdRok0 = TekParam.ZemiStrOdReader("TipD_Rok0", rstKonf).Trim
                VrziOrgSoKDrugo1 = TekParam.ZemiStrOdReader("VrziOrgSoKdrugo1", rstKonf)
                KanalKupBezKolicRabat = TekParam.ZemiStrOdReader("KanalKupBezKolicRabat", rstKonf)

                PovRabatiVoGrid = TekParam.ZemiStrOdReader("PovRabatiVoGrid", rstKonf)

                cmdPrikNarSamoNerealiz = TekParam.ZemiStrOdReader("cmdPrikNarSamoNerealiz", rstKonf)

                TipDokPredlNNabCenaVlez = TekParam.ZemiStrOdReader("TipDokPredlNNabCenaVlez", rstKonf).Trim
                ' Each TipDok list in this stretch trims the whole string before splitting on
                ' commas. None of them gets an "Ima" flag.
                acTipDokPredlNNabCenaVlez = TipDokPredlNNabCenaVlez.Split(",")

                TipDokPredlNNabCenaIzl = TekParam.ZemiStrOdReader("TipDokPredlNNabCenaIzl", rstKonf).Trim
                acTipDokPredlNNabCenaIzl = TipDokPredlNNabCenaIzl.Split(",")

                KomPredlOdOrg = TekParam.ZemiStrOdReader("kom_predl_odorg", rstKonf).Trim

                ProvAzDokr = TekParam.ZemiStrOdReader("prov_az_dokr", rstKonf).Trim
                TipNarSoPrevzRokZemiKonfCeni = TekParam.ZemiStrOdReader("TipNarSoPrevzRokZemiKonfCeni", rstKonf).Trim
                ' The array name uses a lowercase "ceni" while the string field uses "Ceni". VB is
                ' case-insensitive, so both spellings refer to the same names.
                acTipNarSoPrevzRokZemiKonfceni = TipNarSoPrevzRokZemiKonfCeni.Split(",")

                OrgEdMoraLotovi = TekParam.ZemiStrOdReader("OrgEdMoraLotovi", rstKonf).Trim
                acOrgEdMoraLotovi = OrgEdMoraLotovi.Split(",")
                TipDGenMagStavr = TekParam.ZemiStrOdReader("TipDGenMagStavr", rstKonf).Trim
                acTipDGenMagStavr = TipDGenMagStavr.Split(",")
                TipdGotovTend = TekParam.ZemiStrOdReader("Tipd_Gotov_Tend", rstKonf).Trim
                acTipdGotovTend = TipdGotovTend.Split(",")

                TipDokZaLikvid = TekParam.ZemiStrOdReader("TipDokZaLikvid", rstKonf).Trim
                ' The array acTipDokLikv is built from TipDokZaLikvid, whose name is not the array
                ' name without its prefix.
                acTipDokLikv = TipDokZaLikvid.Split(",")

                RokROnly = TekParam.ZemiStrOdReader("Rok_ROnly", rstKonf).Trim
                TipNarBO = TekParam.ZemiStrOdReader("TipNarBO", rstKonf).Trim
                ProvBrojDokVoPriem = TekParam.ZemiStrOdReader("ProvBrojDokVoPriem", rstKonf).Trim

                ' DajTezAmb is stored as plain text. Only Cena_PlastAmb, read next, goes through a
                ' decimal conversion.
                DajTezAmb = TekParam.ZemiStrOdReader("DajTezAmb", rstKonf)
                ' This value is read as text and converted with Konv.TxtVoDec, unlike the settings
                ' read through ZemiDecOdReader.
                CenaPlastAmb = Konv.TxtVoDec(TekParam.ZemiStrOdReader("Cena_PlastAmb", rstKonf))


                ' Converted the same way as Cena_PlastAmb, but no fallback is applied, unlike
                ' Proc_PD1 just below.
                wProcOslPDan = Konv.TxtVoDec(TekParam.ZemiStrOdReader("ProcOslPDan", rstKonf))

                ' Proc_PD1 is read as text and converted, then given the lower-bound fallback that
                ' follows.
                wProcPerDan = Konv.TxtVoDec(TekParam.ZemiStrOdReader("Proc_PD1", rstKonf))
                ' Any value below 1 is replaced with 10, so 0, negatives and fractions all fall
                ' back to 10. For example 0.5 becomes 10, while 1 and 18 are kept.
                If wProcPerDan < 1 Then wProcPerDan = 10

                TipDZaPerDan = TekParam.ZemiStrOdReader("TipDZaPerDan", rstKonf)
                ' Untrimmed before the split, so a padded value such as " 01" keeps its leading
                ' space inside the array item.
                acTipDZaPerDan = TipDZaPerDan.Split(",")

                wRabatPoPodelArt = TekParam.ZemiStrOdReader("RabatPoPodelArt", rstKonf)
                wKolicRabatPoVredn = TekParam.ZemiStrOdReader("KolicRabatPoVredn", rstKonf)

                OstvarProdVoMagCena = TekParam.ZemiStrOdReader("ostvar_prod_vo_magcena", rstKonf)

                AkciiPodelKup = TekParam.ZemiStrOdReader("AkciiPodelKup", rstKonf)

                SpecFormaPecSpecRabatKomint = TekParam.ZemiStrOdReader("SpecFormaPecSpecRabatKomint", rstKonf)
                SpecFormaOENeTreba = TekParam.ZemiStrOdReader("SpecFormaOENeTreba", rstKonf)
                ' Split without trimming the whole string first, unlike the lists built from
                ' TipDokPredlNNabCenaVlez and similar settings.
                acSpecFormaOENeTreba = SpecFormaOENeTreba.Split(",")

                NabCPrenZaCenGrOrg = TekParam.ZemiStrOdReader("NabCPrenZaCenGrOrg", rstKonf)
                OdbOpis = TekParam.ZemiStrOdReader("Odb_Opis", rstKonf)
                AltKolicAmb = TekParam.ZemiStrOdReader("AltKolicAmb", rstKonf)
                bTxTipdPredlNabcGrupa = TekParam.ZemiStrOdReader("tx_tipd_predl_nabc_grupa", rstKonf)
                ' bTxTipdPredlNabcGrupa holds text here, because it is split straight after it is
                ' read.
                acTxTipdPredlNabcGrupa = bTxTipdPredlNabcGrupa.Split(",")
                StaviDobavVoPriem = TekParam.ZemiStrOdReader("StaviDobavVoPriem", rstKonf)

                TipDokTokenOtkup = TekParam.ZemiStrOdReader("TipDokTokenOtkup", rstKonf)
                ' Split without trimming, in the same way as acSpecFormaOENeTreba.
                acTipDokTokenOtkup = TipDokTokenOtkup.Split(",")

                RokDatPrevzNar = TekParam.ZemiStrOdReader("RokDatPrevzNar", rstKonf)

                ' Read as an integer with ZemiIntOdReader.
                SirSekvSerBr = TekParam.ZemiIntOdReader("SirSekvSerBr", rstKonf)
                DenaMaxRabPlakOdOrg = TekParam.ZemiStrOdReader("DenaMaxRabPlakOdOrg", rstKonf)

                SpecGrpCenRabat = TekParam.ZemiStrOdReader("spec_grp_cen_rabat", rstKonf)
                GledajPopustMar = TekParam.ZemiStrOdReader("GledajPopustMar", rstKonf)
                OstaviCenRabOdNar = TekParam.ZemiStrOdReader("ostavi_cenrab_od_nar", rstKonf)

                SifPodgVozila = TekParam.ZemiStrOdReader("SifPodgVozila", rstKonf)
                Mark_0_Vo_Pec_Dok = TekParam.ZemiStrOdReader("Mark_0_Vo_Pec_Dok", rstKonf)

                ' The other-database stock settings are read only when ZalOdDrugaBaza_Dok is
                ' non-blank after trimming. When it is blank, ImeDrugaBazaZaZal and the
                ' ZalOdDrugaBaza_Oe_* and _2 fields are not assigned here and keep whatever values
                ' they already had.
                Dim sZalOdDrugaBaza_Dok As String = TekParam.ZemiStrOdReader("ZalOdDrugaBaza_Dok", rstKonf).Trim
                ' The on/off flag is assigned in both branches, so it always reflects the current
                ' Konfig row. The name and Oe fields do not, so callers should check
                ' ImaZalOdDrugaBaza first.
                If sZalOdDrugaBaza_Dok = "" Then
                    ImaZalOdDrugaBaza = False
                Else
                    ImaZalOdDrugaBaza = True
                    ' The same column both switches the feature on and supplies the value stored
                    ' in ImeDrugaBazaZaZal.
                    ImeDrugaBazaZaZal = sZalOdDrugaBaza_Dok
                    ZalOdDrugaBaza_Oe_Ovde = TekParam.ZemiStrOdReader("ZalOdDrugaBaza_Oe_Ovde", rstKonf).Trim
                    ZalOdDrugaBaza_Oe_Tamu = TekParam.ZemiStrOdReader("ZalOdDrugaBaza_Oe_Tamu", rstKonf).Trim

                    'Vtora Baza.
                    ImeDrugaBazaZaZal_2 = TekParam.ZemiStrOdReader("ZalOdDrugaBaza_Dok2", rstKonf).Trim
                    ' This second group has no flag of its own and no Oe_Ovde counterpart. It is
                    ' read whenever the first group is enabled, even if ZalOdDrugaBaza_Dok2 is
                    ' blank.
                    ZalOdDrugaBaza_Oe_Tamu_2 = TekParam.ZemiStrOdReader("ZalOdDrugaBaza_Oe_Tamu2", rstKonf).Trim
                End If

                ' Only the exact value "D" after trimming turns this on; any other value,
                ' including blank, turns it off.
                If TekParam.ZemiStrOdReader("BrutoTez_MatDok", rstKonf).Trim = "D" Then
                    ' BrutoTez_MatDok is assigned in both branches, so its value never carries
                    ' over from an earlier load.
                    BrutoTez_MatDok = True
                Else
                    BrutoTez_MatDok = False
                End If

                ' This is a separate column from prevz_podat_dok, which fills PrevzPoDatDok near
                ' the top.
                PrevzPoDatDokDrBaza = TekParam.ZemiStrOdReader("prevz_podat_dok_drbaza", rstKonf)
                OsnCenKomBazen = TekParam.ZemiStrOdReader("OsnCenKomBazen", rstKonf).Trim

                SpecGrpCenKomSamoPren = TekParam.ZemiStrOdReader("spec_grp_cen_kom_samopren", rstKonf).Trim

                OstvarProdVoMagCenaFors = TekParam.ZemiStrOdReader("ostvar_prod_vo_magcena_fors", rstKonf)

                ' The trimmed text is stored as it is, with no splitting into a list.
                CenKomPodgrKojaPodel = TekParam.ZemiStrOdReader("cenkompodgr_kojapodel", rstKonf).Trim

                ProektVoDokr = TekParam.ZemiStrOdReader("ProektVoDokr", rstKonf).Trim
                PredlOEDokVoDokr = TekParam.ZemiStrOdReader("PredlOEDokVoDokr", rstKonf)


                MoraDaImaPlanCena = TekParam.ZemiStrOdReader("MoraDaImaPlanCena", rstKonf)
                ' MoraDaImaPlanCena and PrevzNarDajTendCeni are untrimmed text copies.
                PrevzNarDajTendCeni = TekParam.ZemiStrOdReader("PrevzNarDajTendCeni", rstKonf)

                CenDogProvKolic = TekParam.ZemiStrOdReader("CenDog_Prov_Kolic", rstKonf)

                LimitPoDiv = TekParam.ZemiStrOdReader("LimitPoDiv", rstKonf)
                DivOdPatZaAzur = TekParam.ZemiStrOdReader("DivOdPatZaAzur", rstKonf)

                TipDStFSoKasa = TekParam.ZemiStrOdReader("TipDStFSoKasa", rstKonf)
                OrgSoFaktKolic = TekParam.ZemiStrOdReader("OrgSoFaktKolic", rstKonf)
                ' OrgSoFaktKolic is kept as a string and also split on commas untrimmed. No flag
                ' is derived for it.
                acOrgSoFaktKolic = OrgSoFaktKolic.Split(",")

                SlobTGMaskDokr = TekParam.ZemiStrOdReader("SlobTGMaskDokr", rstKonf)
                IsklKasaDokr = TekParam.ZemiStrOdReader("iskl_kasa_dokr", rstKonf)

                BrRabNalVoDokr = TekParam.ZemiStrOdReader("BrRabNalVoDokr", rstKonf)
                PredlRNImeMatZaTipD = TekParam.ZemiStrOdReader("PredlRNImeMatZaTipD", rstKonf).Trim

                ' The settings from here to the local-transfer ones are trimmed, unlike the
                ' untrimmed copies just above them.
                TipDZemiPoDatOdMag = TekParam.ZemiStrOdReader("TipDZemiPoDatOdMag", rstKonf).Trim

                wVpjBezAkcRabat = TekParam.ZemiStrOdReader("VpjBezAkcRabat", rstKonf).Trim

                wTipNPrevzKolTrans = TekParam.ZemiStrOdReader("TipNPrevzKolTrans", rstKonf).Trim

                wTipNPrevzPoLokac = TekParam.ZemiStrOdReader("TipNPrevzPoLokac", rstKonf).Trim

                KolicUslCeni = TekParam.ZemiStrOdReader("kolicuslceni", rstKonf)
                ' Read as an integer, while kolicuslceni, the setting just above, is read as text.
                KolicUslCeniRok = TekParam.ZemiIntOdReader("kolicuslcenirok", rstKonf)

                bPrevzOdplanPer = TekParam.ZemiStrOdReader("prevzodpalnper", rstKonf)

                RabatOdKomDob = TekParam.ZemiStrOdReader("rabat_od_kom_dob", rstKonf)

                wZabraniTarifa = TekParam.ZemiStrOdReader("dokr_zabrani_tar", rstKonf)
                PecEtik = TekParam.ZemiStrOdReader("pecetik_maskdokr", rstKonf)
                PecEtikFajl = TekParam.ZemiStrOdReader("pecetik_maskdokr_file", rstKonf)
                ' A decimal read through ZemiDecOdReader, among text settings.
                KolicRabat_Raspr_Max = TekParam.ZemiDecOdReader("KolicRabat_Raspr_Max", rstKonf)
                PrikDatIspor = TekParam.ZemiStrOdReader("PrikDatIspor", rstKonf)
                PredlKontrBrPrevzNar = TekParam.ZemiStrOdReader("PredlKontrBrPrevzNar", rstKonf)
                ' Trimmed, so surrounding spaces in the column do not affect comparisons made on
                ' VnesKlientVoDokOdOE.
                VnesKlientVoDokOdOE = TekParam.ZemiStrOdReader("VnesKlientVoDokOdOE", rstKonf).Trim

                SifNivoZabrFK = TekParam.ZemiStrOdReader("SifNivoZabrFK", rstKonf)
                SifNivoZabrTipDok = TekParam.ZemiStrOdReader("SifNivoZabrTipDok", rstKonf)
                PrikRabati3BezKU = TekParam.ZemiStrOdReader("PrikRabati3BezKU", rstKonf)
                OsveziKomercUsl = TekParam.ZemiStrOdReader("Osvezi_Komerc_Usl", rstKonf)

                RabatCenovEAkc = TekParam.ZemiStrOdReader("RabatCenovEAkc", rstKonf)
                ZabrObjNula = TekParam.ZemiStrOdReader("ZabrObjNula", rstKonf)

                ZabrVnesDokPoPopis = TekParam.ZemiStrOdReader("ZabrVnesDokPoPopis", rstKonf)

                ' Trimmed before it is stored in the w-prefixed field.
                wZalihaGrNarVoDokr = TekParam.ZemiStrOdReader("ZalihaGrNarVoDokr", rstKonf).Trim

                Plt2_Fors_TipD = TekParam.ZemiStrOdReader("plt2_fors_tipd", rstKonf).Trim
                OpomPodMinZalGrOE = TekParam.ZemiStrOdReader("OpomPodMinZalGrOE", rstKonf).Trim
                PrikKolonaMarza = TekParam.ZemiStrOdReader("PrikKolonaMarza", rstKonf).Trim

                ForsOdmaCenaVoProd = TekParam.ZemiStrOdReader("fors_odma_cena_vo_prod", rstKonf).Trim
                MagCSkrijKolona = TekParam.ZemiStrOdReader("magce_skrij_kolona", rstKonf).Trim

                TipDPrikMagCPrevzNar = TekParam.ZemiStrOdReader("TipDPrikMagCPrevzNar", rstKonf).Trim
                DokrPopolniBrojStavki = TekParam.ZemiStrOdReader("dokr_popolni_brojstavki", rstKonf).Trim
                DokrPopolniDogovor = TekParam.ZemiStrOdReader("dokr_popolni_dogovor", rstKonf).Trim

                MinC_KojaCena = TekParam.ZemiStrOdReader("minc_kojacena", rstKonf).Trim
                MinC_TipD = TekParam.ZemiStrOdReader("minc_tipd", rstKonf).Trim

                bNabCKatArtBezDDV = TekParam.ZemiStrOdReader("NabCKatArtBezDDV", rstKonf)
                CenPoPodgr_Rabat2 = TekParam.ZemiStrOdReader("CenPoPodgr_Rabat2", rstKonf)

                OstaviCenRabOdNar2 = TekParam.ZemiStrOdReader("OstaviCenRabOdNar2", rstKonf)
                ' The fixed-price and usage settings in this group are all trimmed.
                ZabrFixniCeni = TekParam.ZemiStrOdReader("zabr_fixni_ceni", rstKonf).Trim
                FixniCeniVlez = TekParam.ZemiStrOdReader("fixni_ceni_vlez", rstKonf).Trim
                UslSlobCena = TekParam.ZemiStrOdReader("uslslobcena", rstKonf).Trim
                TipNarPrevzUsl = TekParam.ZemiStrOdReader("TipNarPrevzUsl", rstKonf).Trim
                RokGotovTipd = TekParam.ZemiStrOdReader("rok_gotov_tipd", rstKonf).Trim
                PozListaLok = TekParam.ZemiStrOdReader("pozlistalok", rstKonf).Trim

                ' RabStrogoProdC is left untrimmed, unlike the group just above it.
                RabStrogoProdC = TekParam.ZemiStrOdReader("RabStrogoProdC", rstKonf)

                ZalOdDrugaBazaPrik = TekParam.ZemiStrOdReader("ZalOdDrugaBazaPrik", rstKonf).Trim
                MagCeIzlezPredv = TekParam.ZemiStrOdReader("magce_izlez_predv", rstKonf).Trim
                bFakt_Stil = TekParam.ZemiStrOdReader("Fakt_Stil", rstKonf)
                bDaliIspNabCeni = TekParam.ZemiStrOdReader("DaliIspNabCeni", rstKonf).Trim
                bDaliPrikIspratSaldo = TekParam.ZemiStrOdReader("DaliPrikIspratSaldo", rstKonf).Trim

                ' Trimmed before storing. The TipDRaspr read that follows depends on
                ' TekParam.Zemjod rather than on anything in this row.
                MatDokEditVr = TekParam.ZemiStrOdReader("MatDokEditVr", rstKonf).Trim

                ' TipDRaspr is read only when TekParam.Zemjod is "D"; otherwise bTipDRaspr keeps
                ' its previous value.
                If TekParam.Zemjod = "D" Then
                    ' Since this line is skipped when Zemjod is not "D", the Catch path and the
                    ' normal path can both leave bTipDRaspr as it was before the call.
                    bTipDRaspr = TekParam.ZemiStrOdReader("TipDRaspr", rstKonf)
                End If

                ' Read on every call, unlike TipDRaspr just above.
                bTipDMas = TekParam.ZemiStrOdReader("TipDMas", rstKonf)

                BarKodNovRed = TekParam.ZemiStrOdReader("BarKod_NovRed", rstKonf).Trim
                ImportDok = TekParam.ZemiStrOdReader("Import_Dok", rstKonf).Trim
                SysKolonaMarza = TekParam.ZemiStrOdReader("SysKolonaMarza", rstKonf).Trim
                MarzaIzlezNabC = TekParam.ZemiStrOdReader("Marza_Izlez_NabC", rstKonf).Trim
                ' This is the last column read. Any setting added later has to be read before the
                ' Close that follows.
                bTipDokFixRabat_OdDok = TekParam.ZemiStrOdReader("TipDokFixRabat_OdDok", rstKonf).Trim

                ' Closes the reader on the normal path so that cn is free for later commands.
                .Close()

            End With

        Catch ex As Exception

            ' lTran is set only after ExecuteReader succeeds, so the reader is closed here only if
            ' it was actually opened. If ExecuteReader itself throws, rstKonf was never assigned
            ' and is not touched.
            If lTran Then
                ' Closing the reader here releases cn even when the load fails partway.
                rstKonf.Close()
            End If

            ' Any failure, including a single column that cannot be read, ends the load here.
            ' Fields assigned before the failing line keep their new values, and the ones after it
            ' keep their old ones.
            MsgBox(ex.Message)
            ' The caller sees only False. The exception text is shown to the user but not
            ' returned.
            Return False

        End Try

        ' Reached only when no exception was thrown. By then the reader has already been closed
        ' inside the With block.
        Return True

    End Function

End Class
