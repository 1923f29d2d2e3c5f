-- Stand-in for SQL Server: schema and seed of the "wtrg" database, run in SQLite at every
-- start of SqlServer.exe. Only the tables WTrgP's start path reads (modPrv.ZapocniSe through
-- Korisnik, PrivKor, MeniParam and TekParam to the main window), with values that keep the
-- program's default behaviour. Text columns compare case-insensitively, as in SQL Server.

-- Logins the server accepts, and the program's user codes (sp_NajdiKorisnikID).
CREATE TABLE Korisnici (
    Sifra_Kor INT PRIMARY KEY,
    Ime_Kor NVARCHAR(50) NOT NULL UNIQUE COLLATE NOCASE,
    Lozinka NVARCHAR(128) NOT NULL
);
INSERT INTO Korisnici (Sifra_Kor, Ime_Kor, Lozinka) VALUES (1, 'operator', 'lozinka');

-- Database roles of each user (SP_Kor_Grupa). Only db_owner and public: no group has its own
-- menu configuration, so the full menu is drawn.
CREATE TABLE Kor_Grupa (
    Sifra_Kor INT NOT NULL,
    Name NVARCHAR(128) NOT NULL COLLATE NOCASE
);
INSERT INTO Kor_Grupa (Sifra_Kor, Name) VALUES (1, 'public');
INSERT INTO Kor_Grupa (Sifra_Kor, Name) VALUES (1, 'db_owner');

-- Rights per operation code (SP_KOR_OPERACIJA). Operacija is a LIKE pattern; the exact code
-- wins over a pattern. 'D' = allowed. The operator may open every screen.
CREATE TABLE Kor_Operacija (
    Sifra_Kor INT NOT NULL,
    Operacija NVARCHAR(50) NOT NULL COLLATE NOCASE,
    Gener_Moze CHAR(1),
    Vnes CHAR(1),
    Izmena CHAR(1),
    Brisenje CHAR(1),
    Pregled CHAR(1)
);
INSERT INTO Kor_Operacija VALUES (1, '%', 'D', 'D', 'D', 'D', 'D');

-- Program settings: one row. The columns the start reads (ZapocniSe after ZemiOdKonfigSQL, the
-- menus, toolbar and tiles of the main window, and the single-column reads TekParam.ZemiStr
-- makes on the way) hold the value the program uses when the setting is not made
-- (TekParam.DefaultOpciiSQL). def_org '0' means no default unit; siranalkto 10 is the fallback
-- ZemiOdKonfigSQL puts for 0. Every other column the program reads (by name, or all of them in
-- ZemiOdKonfigSQL) is NULL: ZemiOdKonfigSQL skips a NULL column, so the setting keeps the
-- program's default, and the single-column reads (ZemiStr, ZemiStrOdReader ...) give "" or 0,
-- as for a setting not made. An area's seed sets the ones its jobs need (UPDATE Konfig SET ...).
CREATE TABLE Konfig (
    kojafirma NVARCHAR(50),
    posebnimaskifirma NVARCHAR(50),
    imepret NVARCHAR(100),
    drzava NVARCHAR(10),
    unicode_fors NVARCHAR(1),
    fors_latin NVARCHAR(1),
    bojameni NVARCHAR(50),
    meni_sistem NVARCHAR(1),
    specmenimagsql NVARCHAR(50),
    sm_marza_tip_presm_spec INT,
    orgnezavis NVARCHAR(1),
    def_org NVARCHAR(10),
    siranalkto INT,
    fiskdrivflex NVARCHAR(50),
    itidali NVARCHAR(1),
    autoauto NVARCHAR(1),
    sifavtodel NVARCHAR(1),
    dodaj_mag_meni NVARCHAR(1),
    NajavaMetodIntegriran NVARCHAR(1),
    Paralelna_Baza NVARCHAR(50),
    kdfi_listadok, listtipnalinvest, listtipnaltros, nar_bez_nacpl, nar_brz_dat, spec_narac_kup, SpecHndBrojNar,
    AAnalNar_XML_sufiks, adresa, AkciiKolicOgr, AkciiPodelKup, akciiprodtab, akciz_art_mask,
    akt_ctab_a, alfakatart, alfakathier, alfakatnad8, alfapodgrupa, AlkAkciza, Alt_F4_Proc,
    Alt_Kolic_E_DevCena, alt_sif_uniq, alt_sifra_od_druga_baza, alt_sifri_kom_se_dozv,
    AltEdmMaskArt, altime12_prvekr, altime2_opis, AltIme2Sir, AltImeSir, AltKolicAmb,
    AltKolicZaedMag, altsifime_prvekr, AltSmrPromet, amb_vo_art, ambal_skrij, AmbalPoDok,
    AMD_PrikDatDosp, AMD_PrikPCenaX, AN_LimitPoDiv, Anal_DrugiTros, Anal_MestoTros, Anal_VidTros,
    AnalMatStavki, AnalWHM_TipDok, AnalZatvFinEdnaOE, ANAR_PrikImeMat, anidautoinc,
    apt5_kaderabotam, aptfondintegr, ArhivaSoCFMA, art_aktiven, art_diviz, art_marza, art_opis_bar,
    art_paleti, Art_Servis, Art_Surov, art_tez, art_transp, art_uces, art_uces_prevz_podat,
    artdo_prenosceni, artsir, auto_devkalk_sysceni, auto_malcena, autoprebar, autorelax, aux5_path,
    aviclab, avt_blok_komint, avt_f8_preview, avt_form_katpodsifra, avtaltkniz, avtkontoeprim,
    avtkontporbr, AvtKontZaokr, avtodelpl, AvtPodelNarPoSto, az_stanaracreal, AzFinDokOEOdPat,
    AzNPSSoKalk, AzSamoTipDokLikv, azur_dokmag_tipdok, azur_dokmagcena, backupponovo,
    BarKod_NovRed, barvaga_dolz_sifr, barvaga_dolz_tez, barvaga_matdok, barvaga_poc_sifr,
    barvaga_poc_tez, barvaga_prefix, blag_dat_nal_predl, Blag_Def_Grad, Blag_Def_Oe, blag_koja,
    Blag_Kup_Vo_Lice, Blag_Saldo_Prik, BlagKIKonto, BlagKPKonto, BlankoRabN, BlankoRedoviRN,
    Blok_SodrziEd, Bo_Dob, BrDejnost, brisi_inp, BrisiAkoNeZema, brivalin_prik, brkopii_rekap,
    broj_obj_kom, BrRabNalVoDokr, BrStavkiNaStr, BrutoTez_MatDok, BrzaOdjava, CarAktSekogas,
    carbr_konsign, carbroj_8_10, carprockata, cen_cist_gore, cen_kom_posusl, cen_kom_rabat,
    cen_kom_rabat0_spec, cen_popustgot, cen_usl_rab_0_def, Cena6Art, cena_1_sodanok, cena_1_zaokr,
    cena_2_sodanok, cena_2_zaokr, cena_3_sodanok, cena_3_zaokr, cena_4_sodanok, cena_4_zaokr,
    cena_5_sodanok, cena_5_zaokr, cena_6_sodanok, cena_6_zaokr, Cena_Grupa_Predl,
    cena_nab_sifrovnik, cena_naslov0, cena_naslov1, cena_naslov2, cena_naslov3, cena_naslov4,
    cena_naslov5, cena_naslov6, cena_naslov_fakt, cena_naslov_spe, cena_od_kom, Cena_PlastAmb,
    cena_pri_pren, cena_spe_sodanok, cendog, CenDog_Prov_Kolic, cendogvr, CenGrOrgPoOznaka,
    ceni_fix_dod, ceni_fix_kolku, ceni_fors_ser, ceni_komint_dog, ceni_tend_neto, ceniflexrab,
    CeniServisProiz, CenKomPodgr_KojaPodel, cenkompodgr_spec, cenovnikdomasen, CenovSamoAsort,
    CenovZaKDrugo1, CenPoPodgr_Rabat2, CenPoPodgrTipArt, CenPoPodgrTipKup, chsamodd, cigfirma,
    CijaDevFakt, CijaDevNarac, CijaFakt, CijaFakt_NizaOrgEd, CijaFakt_OrgEd, CijaFPonuda,
    CijaNarac, CijaNaracBezVredn, CijaNaracK, CijaNaracWMS, CijaPDVPrij, CijaPonuda, CijaSoobr,
    CijKontrList, CijKredit, CijProekt, CijRabNal, CijTranspNalog, cisto_meni_prom_fixc,
    CrrCfr_TipDokList, CrrCfr_TipNarList, CrrCfr_TipPovrList,
    cmdPrikNarSamoNerealiz, company_code, D, DajRabat_PrevzDokOdPeriod, DajTezAmb, Dali_Paleta,
    dali_paleti, Dali_ProcAlkoh, Dali_SodrziEd, daliavic, daliavtkont, daliboivel, DaliCenDogIznos,
    dalidancenacenpooe, DaliDanokVoPecRabNalog, DaliDatumDoKonsolProm, dalideklart, dalidivizii,
    DaliIspNabCeni, dalikaf, DaliKomSpecRabat, DaliLupa_PecFakt, DaliNeispArt, DaliOrgEd_ImpNar,
    DaliOruzje, DaliPelveLin, DaliPredlogSerBr, DaliPrikIspratSaldo, dalisscc,
    dalissccedenartpriem, dalissccpovekeartpriem, dalisscczapprerab, dalistil,
    DaliStornoProizvodstvo, DaliVirman, dalivoizjava, DaliZatvNarSoStatus, dancenapripromena,
    dancenavocenovnik, DatIsporPoRuti, datnal_prik, DatNarDatIspor, def_grorg, def_grupa_org,
    def_import_tip, def_nar_broj, def_obrazec_priem, def_oe_mat, Def_Pec_Etik_Vednas,
    Def_Pec_Kut_Vednas, def_podat_org, def_podat_tipd1, def_podat_tipd2, def_podat_tipd3,
    def_podat_tipd4, def_posn_rabn, Def_Pren_Kart_Art, def_proc_marza, def_rokkontr, def_sema_fix,
    def_sema_sg, Def_Val_Pak, def_vlez_vo_dok, def_vlez_vo_nalog, def_zemja_komint, DefDatNar,
    DefDokZaExport, DefGrOrgIsporaka, DefinLotVoRabN, DefKonto, DefKontoDob, DefKopii_MarkPrevFra,
    DefNarZaRabNal, DefOe_NarPak, DefOe_NarPriem, DefOeGotProiz, DefOEIsporaka, DefOeZaExport,
    DefOrgKartProm, defsifbrand, DefSifNar, deftimeout, deftimeoutizv, DefTipD_NarPriem,
    deftipnarraskn, deklart_osn, deklartpokup, delov_god, delov_god_zemjod, denakc_nab_po,
    denakc_nab_pred, denakc_nab_pred_def, DenaMaxRabPlakOdOrg, DenZatv_Dev_Dozvoli, DepozAmb_Dali,
    DetAMD_xml, Dev_FinDok_DDV, dev_fra_sfwift, dev_kalk_beznal, dev_kalk_detal, dev_kalk_ecd_opis,
    dev_kalk_moze_0_suma, dev_kalk_poslnab, Dev_Kalk_Prik_ProdC, dev_kalk_tros_pred_car,
    dev_nar_kurs_kalk, dev_opc_tros, dev_real_c, dev_real_p6, Dev_SiteKolVnes, DevDefKonto,
    DevDefKontoDob, DevDeklTekst, devfra_altjazik, DevIzjavaTekst, DevIzjavaTekst2, DevIzjGrpBy,
    DevK_TipD_CarFra, devk_tipd_domfra, devk_tipd_matfra, devk_tipd_strusl,
    devkalk_marza_pazi_ist_art, devkalk_marza_prodc_zaokr, devkalk_marza_red, DevKalk_PodTip,
    devkalk_prelevman, devkalk_prevz_profra, DevKalk_PrvaProd_Vo_MalCena, DevKalkMagCDDV,
    DevKalkPrikDDV, DevKalkProdCFixSoDan, DevNar_Dekl, devnarac_altjazik, DevQualCert,
    dgen_ostavi_dupl_art, dgen_zal_zbirenmag, DiskOeMoraPecFisk, Dist_UplVoKas, Div_Prik_GrDiv,
    divizspec, DivizSpecGrid, DivOdPatZaAzur, DKRaspTrosNeto, dm5, Dobav_Katart_Stavr,
    dobav_vo_zprerab, DobavZaOtkup, DodajVisBarArt, DodajVisMaskArt, DodajVisMaskKom, DodCeni456,
    DodOpisNarIspor, dodpodelbi, DodRabatZaDenaMaxRabPlak, dok_car_osn, dok_fors_komerc,
    Dok_Od_KasStav, dok_prevz_rok_uces, dok_prik_tez, Dok_Vlezi_CenaRab_Izl, Dok_Vlezi_CenaRab_Vl,
    dok_za_nabceni, DokCenaDozvDanOpc, DokNeVoAnFin, Dokr_100_Po_Smetki, dokr_popolni_brojstavki,
    dokr_popolni_dogovor, Dokr_Vo_KnigaDDV, dokr_zabrani_tar, dokrzb_defgrorg, Dolz_Kto_Ime,
    dolzorg, Dom_Kalk_PoslNab, dopdok_devfakt, DopTekst_MarkTovL, dozn_preproces, dozn_slob,
    dozv_art_unicode, dozv_brdok_7, dozv_neogr_raskn, Dozv_PreDok, dozv_prima_siteorg,
    dozv_tipnal_kasa, dozvduplbarkod, DozvGrpKasa, DozvOegEdExpDeta, DozvPromDnevnik,
    dozvtipdokotkup, dozvtipkupkart, DozvTipNarProd, draft_blagizv, Draft_DvaDokZaedno,
    draft_izvdist, draft_kasaprimi, draft_preglnal, DraftSoLogo, DrBazaSifKup,
    dva_isti_art_kons_moze, dvaistiart_javi, edb, EditNabCSifr, edm_sifri, ekrandef, eleg_konv,
    elim_dod_pole_pgr, Eliminiraj_Iskl, EMag_DaliDatum, ET_Opis, Etik_SifArt_Barkod, EtikDekl,
    EtikMagPoDekl, excel_exppath, excel_kako_us, Excel_Warn, exp_art_kompl, exp_art_site,
    exp_devkalk, exp_excel_tivko, exp_napl_ios, exp_path, exp_razno, exp_skrij_mod, expnarexcel,
    ExpVirZaBanka, f3_devnar_defjazik, f3_devnar_vredn_tipnar, f3_komdok_hrana_kopii,
    f3_transp_kopii, f3_transp_za_vlez, f3dalipeckomint, F3DevKalk_PecCeni, F3Fakt_Malopr,
    f3fridaliisp, f3frifri, f3friisp, f3ispvredn, f3kalkkalk, f3kalkprlist, f3konsdok, F3NarNar,
    f3prendaliisp, f3prenfri, f3prenisp, f3prenkalk, F3PrenKalkTipd, f3prenprlist,
    F3PrenPrListTipd, F3PriMestoPrlist, F3VozIzjava, f7_min_nab_c_koiorg, f7_opt_zal, F9_LotKgr,
    Fakt_GrpPoArt_Opc, Fakt_Konto, fakt_od_kasa_AM, Fakt_Stil, FaktFont8, FaktPrikSopst,
    faktsamoponar, fakturna_sifrovnik, fce_norrelor_zapisi, Filt_Status, FinIzvSys, fir_drugo5,
    firmarpt, firmasomagr, firmaxml, fisc_comport, Fisc_DefPec, fisc_dolu_mask, fisc_dolu_opis,
    fisc_ibtemp_folder, fisc_mkproiz, fisc_pec_br_fakt, fisc_pec_plak_vnesi, fisc_pec_popust,
    fisc_sifart, fisc_sto_servis, fisc_swap_tipd, fisc_zbirno_opis, fisc_zbirnopotar,
    FiscOdKtoPobar, FiscProm_DDV_Mask, FiscProm_Got_Mask, fisctrs, FiskProm_Promet, fix_c_gotov,
    fix_cena_nar, fix_marza_fond, fix_nar_kup, fix_tros_surov, fixc_devizna, fixce_prozor,
    FixMarkOeIsporaka, fixni_ceni_nar, fixni_ceni_vlez, FixTrosRabN, flex_pakuv_maska,
    FLXG_FORS_POC_SOSTOJBA_KatArt, flxg_mora_refreshodbaza, FLXG_PocDat_Vgnezden_RPT, flxgakt,
    Fond_Spec, font_mat_tocki, form_ska_kup, form_ska_limit, form_ska_org, form_ska_tipd,
    form_stav_zapprerab, fors_ean_tocen, fors_edm, fors_lok_prazna_pecnar, fors_odma_cena_vo_prod,
    fors_prerab_DokNeto_Proiz, fors_prerab_DokNeto_Tros, Fors_Tip_Kart, fors_zabr_neg_prevz,
    forsbtekc, ForsPoMarza, fra_brz_dok, fra_brz_oe, fra_marza, fra_podr, fra_stil, gar_krij_nar,
    gar_mes_art, gig_fixc_tros, gig_org_cena_tros, gig_tipd_cena_tros, gledaj_dandokmaska,
    GledajPopustMar, GledajVoCenPrevzNar, glk_def_oe_anf, glk_nalog_f11, GlkDaliPat, GlkDanMaska,
    GlkDevKoloni, GlkOdmaKupKontr, GlkPopolniRed, GLKPredlKurs, GlkPreduprMesGod, GlkSekogasBrDok,
    grad_vo_org, grid2dijagram, GrOper_VlezCena_Prod, GrpPoGrad_ZbDokr, GrProdRazlC_Val,
    grpzalnar1, grpzalnar2, grupa_dolz, GrUplatiMojaOrgEd, gs1_deczakolic, gs1_formabk,
    gs1_lot_rokdat, hierasortkolku, IdentifKart_MagStavr, IDKart_Barkod, Ign_Vleci_Kat_Pros_Prima,
    Ima0DDVVoKasa, imadenzatvnadevkonta, ImaNacPlakVoBlag, ImaProizKalkArt, ime2boja, Ime2MaskArt,
    ImeBaza_PrethGod, ImeExpToken, imeovojobj, imepretorig, imp_nar_po_nom, Imp_Po_Master,
    impifc_tipnar, ImpNar_Po_Sifra, Import_Dok, import_nar, Ios_Def_Na_Datum, IOS_Virm_OESIFBR,
    IPret_TovList, iskl_kasa_dokr, iskl_nivo_dokr, iskl_orged_sostart, isklmarza,
    iskluci_sifri_prim, IskluciKupProdazba, iskucikupprodazba, Ispr_Vred_E_Ska,
    IzberiRabotenNalogProzorec, izbornematdok, izlezdozvnegzal, izmena_tuga_nar, izmfinpredupredi,
    izmmaticpredupredi, izmmatpredupredi, izmsamodddatvnes, izv2mail, IzvAgencija, IzvBat,
    IzvDistr_UNI, JalvarexKlubADH, KadeDogTxt, KadeOpomTxt, Kalk_Orient, kalk_podr, kalo_dev,
    kalo_mask, KanalKupBezKolicRabat, kart_vo_broevi_akt_privil, KartKomint_PrikDat,
    KartKomint_PrikGot, kartkor_dolz_sifra, kartkor_email_ime3, kasa_od_kom, KasaFormat, KasaPoDDV,
    KasaPrimi_PrikKto, KasStavDetal, KasStavSo4Kluca, kata_carbr, katalbrsys, katprior_vidobj,
    kdec, kgr_altkolic, kirlatgrupi, kirlatimeart, kirlatimekup, kirlatpodelart, KlasicniTipNar,
    KnigaFakt_DaliPren, KnigKartArt, knizavtizvodpooe, KnizBlagPoStavki, KnizZbRazlCeni,
    KnTrg_PecFisc, KObjZemiOdDrCen, koef_mask, Koi_TipNar_F7, KoiCeniStil, KoiDokStornoNeOdobr,
    KojaCenaKom_Dali, KojaFirmaZennovo, KojaTara, KojTipNarMoraKatStatus, Kolic_Rabati,
    kolicrabat_raspr, KolicRabat_Raspr_Max, KolicRabatPoVredn, kolicuslceni, kolicuslcenirok,
    kolku_kasi_pec, kom_banki_sifr, Kom_Kasa_Dali, Kom_Mora_Grad, kom_predl_odorg, kom_vo_org,
    KomBanki_KartIOS, komdok_hrana_odmapec, komerc_brznar, komerc_mnozi_neto, komerc_od_kom,
    Komerc_Usl_Tip, KomercTop_ListaVrak, Komint_CALNOREL_3Kopii, Komint_DolzDogBr, komint_i_prima,
    Komint_Kto_Kolku, komint_limit, Komint_Ne_Kasa, Komint_NePrik, Komint_PrikBarkod,
    komint_vednas_limit, komintpat, KomintRabN, KomintVoDokRabNal, KomintZaNarTreb, KompKomintLevo,
    Konf_Fors_DanMag, konf_i_ceni, konfpregled, kons_rabat, kons_vlez_dok, Konta2VoPromArt,
    KontaDobVoPromArt, konto_vo_kata, kontr_e_boja, kontr_pov_nar_kup, KontrSer_PotrSur,
    konv_zelezo, KopceZaDirPrevzVaga, kopirajuslstavki, kor_vo_dokr, Kor_Vo_Rabn_Servis, KorSoOE,
    kredit_def_kurs, kredit_def_nacin, kredit_mes_procent, krij_c_kata, krij_fra_izl, krij_nabc,
    kto_izramni, Kto_Mora_KartKup, ktoodgrpknizgrdok, ktosaldokup, ktotroskup, KtoVlDDV1,
    KtoVlDDV2, Kurs_Vo_Dokr, kutija_nar, ladno_shift, Likv_Ignor_RazlTar, likvid_mag, LimitPoDiv,
    listaj_dokr_maska, logist_skrij, LogoEtikWHM, LogoSpecForma, Lokac_Desno, Lokac_Pak_Odma_Kata,
    lot_ist_so_specozn, lot_vo_zprerab, LotOdBrojRabNal, magce_izlez_predv, magce_skrij_izlez,
    magce_skrij_kolona, MagOgrPakZaKG, MagSerBr, MagSt_KoiPren_MagCena, MagSt_KoiPren_MagCenaKatC,
    MagSt_KoiPren_TekCena, magst_pren_prima, magst_pren_prima_magst, MagSt_so_tipd,
    MagSt_TipD_MoraNar, MagSt_TipD_ZemiCeni, MagSt_VoStavr_TipD, MagStEtik_SifArt_Barkod,
    MagStPrevzNarBezArt, malopr_grp_isticeni, malopr_org2_isticeni, malopr_org_isticeni,
    MapArtPrerab, mapdivizproekt, MargentSecLimit, Mark_0_Vo_Pec_Dok, mark_fors_oe,
    mark_oper_dodeli, mark_prev_tipd, MarkDokZaAvtVnIzvod, MarkEdiPrevZaGrNar, MarkEdiPrevZaGrOe,
    MarkNarGrpTov, MarkPrevDefGrDok, MarkPrevDokPoGrp, MarkPrevOdmaPecDok, MarkPrevZaGrDok,
    MarkPrevZaGrNar, MarkPrevZaGrNar_Nalog, MarkPrevZaGrOe, MarkPrevZaGrOe_Nalog, Marza_Izlez_NabC,
    marzaodmatvoart, Mask_Patnik_Plata, maska_grid_pregl, Maska_Kom_Kontakt, MaskaKomDogAneks,
    MaskaKomMojaSka, MaskCen_PrevzDodaj, MaskDokr_Pec_Treb_Norrelor, MaskMag_Dodaj_Prevz_Dok,
    MaskMag_Moze_Prevz_1_Dok, MaskMag_Odma_Stavr_Tipd, MaskMag_Prevz_Dok_Abs,
    MaskMag_Prevz_Fors_Lok, MaskMag_Vnes_Patn, MaskProd_PrikZal, MaskProdZatvoriPotv,
    mat_spec_moze, MatDokEditVr, matdoksoserbr, matusl_kaj_p1, max_dni_nanapred, max_dni_nanazad,
    max_dolz_kontrbr, Max_Etik_Pak, max_odazur_dok, max_stavki_avtpren, MaxCena_MaskProd,
    MaxZgol_ProdC, mdsamoserbr, metod_form_dok_mag, minc_kojacena, minc_tipd, MinZgol_ProdC,
    mnozipakuvtez, moraazsobrnal, MoraDaImaPlanCena, MoraOznPriPriemRabN, MoraSmena, moze_c0_izl,
    moze_c0_vl, moze_c0_vlez, moze_dozvbr, moze_gorepor, moze_grp_pros, moze_k0_izl,
    moze_pren_kom_dgen, Moze_Preth_Plat_Fra, MozeBezArtMap, MultiFaktor, nab_cena_sifrovnik,
    nabceni_odma_presm, NabCKatArtBezDDV, NabCPrenZaCenGrOrg, nabcsifrprikneto, nacplak_kusur_ist,
    Nagr2_PatnLokArt, Napolni_Dog_Vo_DevProd, nar_bez_vredn, nar_brz_dok, nar_brz_dok2,
    nar_brz_komerc, nar_brz_oe, nar_form_avt_minmaxopt, nar_fors_dat, nar_fors_komerc, nar_marza,
    nar_od_zal0, nar_po_asort_spec, nar_prevz_dandokc, nar_prevz_pren_magc, nar_prevz_rok_uces,
    nar_prv_panel, nar_rabat_vlezi_flex, nar_samo_dat, nar_site_dodinfo, nar_zabr_cena_prevz,
    nar_zabr_nam_cena, nar_zatv_sekogas, Narac_PecpriemVo, Narac_PrikNasiPodat, Narac_SiteBarKod,
    narac_tovlist, narac_tovlist_odma, Narac_VlKakoIzl, NaracSo_DeklArt, NarDaliDatOcek,
    narpolokac, NarPoLokacPrevoz, Nasa_Firma_Kom, Naslov_ZbDokr, Ne902AkoPerCen, neaz_samo_od_1,
    NeAzurBezAvtKont, NePrevzCeniArt, NeprikOpisFakt, NeProvDivPriAzur, NeProvDozvOrgTipSkrDok,
    NetoGotovVoCena6, nnab_mesto_katc, nom_so_pak, norm_dev_nar, norrelor_odazur_vnes,
    norrelor_predl_vlez_malo, NorrelorPoDatRabat, NorrelorPoDatVnes, NoviKomintPodel,
    ObrStornoNaprDokPoProd, Odb_Opis, odmavoarkakat, Odobr2Rabati, Odobr_PoUplati, odobrdefprodc,
    OdobrDenaGolemRabat, OdobrDenaMalRabat, OdobrPoDefault, odzemi_rabat_pa_dodaj_marza,
    odzemi_rabat_pa_dodaj_marza_fixc, oe_za_nabceni, OeFakZaOdobr, oemdali, OENabCIzlPoDat,
    OENeVleziZapPr, OENeVleziZapTr, OENeVoAnFin, OEZaZaliha, OgrBrojDokZb, OgrBrojKasa,
    OgrBrojRabN, OgrBrojRabNServ, OgrBrojZP, OgrPromArtIma, oocalc, opc_alt_f4, opcspoinar,
    oper_blanko_imepwd, Opis_DokZaHrana, opis_posl_nabc, OpisiSamoSifri, Opom_Tekst2, Opom_Tekst3,
    OpomDenoviDo, OpomPodMinZalGrOE, optim_mask_art, OptKol_PrvEkran, org_ed_so_ceni_kasa,
    org_ed_wild, org_nabckat1, org_nabckat2, org_nabckat3, org_nabckat4, org_spec_zal1,
    org_spec_zal2, org_vo_tipkasa, OrgEdKart, OrgEdMargento, OrgEdMoraLotovi, OrgEdPredlLotBrRN,
    OrgEdPrenBezDepoz, OrgEdZaKalo, OrgEdZaNabCeni, OrgNezavisCenKat, OrgSoFaktKolic,
    OrgVoPovekeGrpCeni, OrgZaPrenSkPiv, OSB_OE_Pat, osn_cen_kom, OsnCenKomBazen, OsnProc1,
    OsnProc2, ostavi_ceni_popis_izv, ostavi_cenrab_od_nar, OstaviCenRabOdNar2, ostavicistolatinf12,
    ostaviproblemservicepack10, ostvar_prod_vo_magcena, ostvar_prod_vo_magcena_fors,
    Osvezi_Komerc_Usl, OtkBel_Format, OtkBel_Orient, OznObr_RabNSur, OznObr_Smenski, OznObr_VoDOk,
    paknarsys, pakuv_art_mask, pakuv_dec, pakuv_draft, pakuv_maska, pakuv_maska_zap,
    pakuv_opom_dec, pakuv_polni_grid, pakuv_proizv, PakuvMnoziWHM, ParcVoArt, patnik_e_komerc,
    patnik_orged_fors, patnik_relax, pec_etik_org, pec_kalk_kako_fakt, PecAltIme, PecatiRptKopce,
    PecatiWHMDok, PecEtik_IsklOper, pecetik_maskdokr, pecetik_maskdokr_file,
    PecEtikImePretLANRAVAN2, PecNaracPoLok, PecZbirnaEtikImaKomerc, PerCenCeniImpExcel,
    PerCenDaliNab, plan_c_proiz_predl, PlanCPriemMagStavr, PlanTipArt, PList_POsnPren,
    plt2_fors_tipd, PLT_Portrait, PlusDenIspor_TovList, Pmal_dok, Pmal_fixc, Pmal_komint, Pmal_oe,
    poc_dat_whm10, poc_oe_tend, PocDatFakZaOdob, pocdatfifo, pocsifartsoserbr,
    PodelArtVoCenPoPodgr, podelartzarabat, podelbi_prv_ekran, podelbi_prv_ekran_kom,
    podelbi_prv_ekran_obj, PodelbiPodgArt, podg_slob_fix, PodgPocnuvaSo, podgr_isti_ceni,
    podgrupi_kako_tugasifra, podigni_dgen_site, PodigPodrStaNar, PodKomint1, PodKomint2,
    podrcombopoime, PodrMatNal, PodTipKart_Dali, ponetoceni, PopisAmb_SifDokDobav,
    PopisAmb_SifDokKupuv, PopLTekstDesno, PopLTekstLevo, popuparttip, Port_Scanp, Pos_Kto_Grupa,
    Pos_Kto_Grupa_Dali, posfragrupa, posfratipnar, poteklo_skrij, povekesmetki, PovRabatiVoGrid,
    PovtKnizNeAzurGlk, pozlistalok, praskomintzakart, PratiDokVoScan, pratipromcenanakasa,
    PratiPromCenaNaKasaW, pratipromfixceni, PratiVoCen, PratiVoCenArtDo, PratiVoCenArtOd,
    PratiVoCenSoBrojDok, predl_def_nar, Predl_Dobav_Kako, predl_kurs_tek, predl_nabc_vlez,
    predl_od_nivo, predl_prodc_vlez, PredlCenaVlezNar, PredlKontrBrPrevzNar, PredlLotBrRN,
    PredlLotZaLokacVoTreb, PredlNarPoOdjava, PredlOEDokVoDokr, PredlRNImeMatZaTipD, PredlStsWHM,
    predupr_dni, predupr_dni_nanapred, predupr_dni_nanazad, predupr_mal_razl, predupr_pod_marza,
    predupr_pod_marza_pren, predupr_prom_c_prod, predupr_prom_c_vlez, predupr_prom_katc,
    predupr_razl_fixc, PreduprDobPriPriem, PreduprKontoVoKata, PredvCeni_0_Moze,
    pref_art_voscanpal, pref_kom_kto_art, prefix_fors_ser, prefix_fri, prefixforssernapustiv,
    Pregl_Grid_Patn, PreglNal_DivKakoTros, PreglNal_Tekst1, PreglNal_Tekst2, PreglNalog_VoRekap,
    PreglNerealizirani, pregustamaska_dokr, Prelev_Edm, prelevm_vo_akciza, Pren100Fisk,
    Prenosnica_PrenDanok, PrepakSamoStsN_Ispor, PresmOtkSamoSoMasl, PrethBaza, prevoz_dokr,
    PrevRabNalTros, prevz_dandokcena, prevz_dat_zgol_c_dok, prevz_dat_zgol_c_dok1,
    prevz_dat_zgol_c_mag, prevz_dekl12, prevz_dok_fra, prevz_dok_mal, prevz_fixc_mal,
    Prevz_Mora_Prima, prevz_oe_mal, prevz_orig_usldok, prevz_orig_usldok_podat, Prevz_Pecat,
    prevz_podat_dok, prevz_podat_dok_drbaza, prevz_podat_pros, prevz_poveke_dok, prevz_real_nar,
    prevz_scanpal, prevz_tek_magc, prevzdok3, PrevzFriOdDrugaBazaZaKup, PrevzNarDajTendCeni,
    PrevzNarOdDokr, prevznarvodokskaldanc, PrevzNarVoKasa, PrevzNarZalGrp, PrevzOdImeDrugaBaza,
    PrevzOdIstSrv, prevzodpalnper, PrevzOdRabNVoDF, PrevzOdZal, PrevzRNNarLokac, PrevzStiklDef,
    prfiscprom_kompl, Prik_Gar_Vednas, Prik_Manager, prik_saldo_vednas, prik_specrabatmask,
    PrikAltImeKup, PrikAltKolicIspr, PrikAmbal, prikanalscan, PrikBrendKol, PrikBtnNapraviDok,
    PrikDanocenFakt, PrikDatIspor, PrikDatZatv_RN, PrikDobav_Fakt, PrikDopOpisFakt, PrikGrArt,
    PrikgrKup, PrikKolicKG_RN, PrikKolonaMarza, PrikKPod1Fakt, PrikLinijaBrivalin,
    PrikMarza_FaktTrgKng, prikmkproiz, priknabcizl, PrikNabCOdKatArtVoCen, PrikNerealizArt,
    PrikNPS, prikoerekmat, PrikOpisKup, PrikPakuv_Kalk, PrikPDA, prikpda_ime, PrikPodg_VoFakt,
    PrikPodg_VoPriemTreb, PrikRabati3BezKU, prikrazl_matdokmaska, PrikSaldoKup, PrikTez_ZbDokr,
    PrikTolerDenaKom, prikuservorep, PrikVol_DevNar, prikvr_matdokmaska, prikvremevorep,
    privdozvolidokcenaizlez, privfiltoper, proc_2c, proc_4c, proc_5c, Proc_PD1, ProcedObrKnizProm,
    ProcKD_I, ProcKD_R, ProcKD_V, ProcOdob, ProcOslPDan, prod_cena_vlez, prodavto,
    ProdZalSporedNarac, proektpoz, proektrabn, ProektVoDokr, prof_prevz_dok, prof_prevz_oe,
    proiz_bez_dv, proiz_kalo_trosok, proiz_org_polu, proiz_org_prima_prerab, proiz_org_proizv,
    proiz_org_trosok, proiz_org_trosok_zap, proiz_sifart_fra, proiz_tipd_fra, proiz_tipd_izlez,
    proiz_tipd_proizv, proiz_tipd_proizv2, proiz_tipd_trosok, proiz_tipd_zapisn, ProizLotFormatRL,
    proizv_skrij, ProizvFixTrosUsl, proizvopcorg, Prom_CenDog_GrPgr_Avic,
    Prom_CenDog_GrPgr_Beltebex, prom_sifra_prerab, Promc_NabC, PromCenaForsNetoCOrg,
    PromOpisDnevnik, propty, prov_az_dokr, prov_az_dokr_devkalk, prov_az_dokr_zapprerab,
    prov_ean_checksum, prov_maski_pri_zatv, prov_optdozv, ProvBrojDokGLK, ProvBrojDokVoPriem,
    ProvDuplaAltSifra, proveriverzija, ProvImaPodelArt, ProvImaPodelKup, ProvKom_KartPromSka,
    psion_path, pusti_slob_kup_nar, rabat_akt_sekogas, rabat_art, rabat_fors_komb, Rabat_Kom_Fors,
    rabat_ne_lokac, rabat_ne_podgr, rabat_ne_tipd, rabat_od_kom, rabat_od_kom_dob, rabat_od_podgr,
    rabat_podgr_tend, rabat_zadrzi_izm, RabatCenovEAkc, RabatKom_Dali, rabatkom_iskltip,
    RabatPoPodelArt, Rabn_KoiCeni_Tros, RabN_Prik_Surov, rabn_slob_cena, rabn_tros_vodecki,
    rabn_vreminja, rabnal_gen, rabnal_gen_zap, rabnal_ispr_tros, rabnal_pecetik, RabNal_So_Polupr,
    rabnal_ucesima, RabNalCCen, RabNalCVgrMat, RabNOELotNeVlezi, RabNSamo1Art, rabotasoponudi,
    rabpovmoz, RabStrogoProdC, rasknkasapovf, RasknKasaPovObic, RasknNorPoNNab, raspr_minus,
    Razdrobi_Drugo, reg_br_kom_ks, region_fors, regnardo, relaxauto, restoranpazividart,
    restoranstd, RezZalSporedTipNar, RK_Raskn_BrVrt, RK_Raskn_KoiNacPlak, RK_Raskn_SamoOdGSostav,
    RKPreduprNegZal, RN_DolgaZabel, RN_SmenskiIzv, RN_SoPProces, RNar_Ang, RNar_Dok, rnar_oe,
    rnar_zal, RNodStaRN, RNRazlCena, rok_gotov_tipd, rok_od_dobav, rok_od_kom, Rok_Plak_Got,
    Rok_ROnly, RokDatPrevzNar, rokkontr, rokkontr_site_prik_pri_nov, rokkontrvlez, roktrames,
    Saldo2VoPromArt, SaldoDobVoPromArt, samf12, Samo_BrDok, samo_potr_polinja, SamoIzlZaUtov,
    samopodgrvocen, SamoZaDatum, scan_c_lanvenex_dogc, scan_dokbr, scan_saldo_org, scan_samo_nar,
    scan_vlez_poslnab, scan_zal_od, scanpal_dir, scanpal_prik, scanpal_xp, scanpal_zemikomintzapat,
    Selviria_Formula16, Selviria_Formula25, ser_ili_bar, serbrdali, SerBrDali2, SerBrIzv,
    SerBrVoMagStavr, servis_fra_org_rabnal, Servis_Klima, servis_priem_aparat,
    servis_vozila_ispraven_nacin, servisima, sif_grad_glaven, sif_osn_val, SifDobPrevzArt,
    SifDobZennovo, SifDokOdob, SifGrOrgZaRezZal, sifkup_nasafirma, SifNivoZabrFK,
    SifNivoZabrTipDok, SifNivoZabrTipNar, SifPodgVozila, sifr_tip_auto, sifra_kup_disk,
    sifra_kup_fisc, Sifra_KupZaJalvarex, Sifra_KupZaRallaza, Sifra_Nal_Blag_Fisc, Sifra_Vo_Bar,
    sifradenar, SifriDokZaEksport, SifriPlakZemiOdAvtIzvod, SirSekvSerBr, sistem_nar_nalozuv,
    SkalaCenVidVoz, SkalaTekIstor, skokni_ispr_artikli, skrij_btnfix, slad_dali, slad_sk_dali,
    sledenbrfindokdo, slednasifartdo, slednasifkordo, slednasifkupdo, slednasifoperdo,
    SlikaKomPodigni, SlobRabatKDrugo2, SlobTGMaskDokr, SlozBlag, sm_denoviizm, sm_faktc_moze0,
    sm_nab_max_denovi_idna_akcija, sm_nab_max_traenje_denovi_akcija,
    sm_prod_max_denovi_idna_akcija, sm_prod_max_traenje_denovi_akcija, sm_prod_maxmarza,
    sm_prod_minmarza, sm_prod_prvocena, sm_prodc_zaokr, SmeniCeniVoLanveNexOdCenGrOrg,
    SmeniKomintPriAzur, smesto, SMLikvMoraProv, SmProd_Grupna, Sokrij_OptKol, sopstv_detali_kom,
    sorandbrstavr, SostArtSiteProdMoze, Spec_Forma_Pec_FlexRabat, Spec_Forma_Pec_Koic,
    Spec_Forma_Pec_Proc, Spec_Forma_Pec_TipD, spec_grp_cen_kom, spec_grp_cen_kom_samopren,
    spec_grp_cen_rabat, Spec_Pop_Lista, Spec_Pop_Lista_Ime, specenasifrovnik, SpecFormaOENeTreba,
    SpecFormaPecSpecRabatKomint, specizvprodboivel, SpecKom_DodSaldo, SpecOtvSta_SiteOdobr,
    SpecPakuv_NaEdProizv, SpecPakuv_Presm, SpecParfim, SpecPobPrvOtvDok, SpecPobSoBanka, specrabat,
    spectextpokom, Spremil_Dokr, SpremNarSamo, SSCCPrefix, stat_dok_fors, stavi_dog_magc,
    stavi_opis_dk, StaviDobavVoPriem, StaviPatVoDokKup, storicmaxsifart, SufiksPecSpecDok,
    sufix_fri, sufix_sifr_art, sufix_sifr_kom, sufix_sifr_nova, SysKolonaMarza, tar_vo_tipkasa,
    TDZatvPodrDat, tekgrpgrsys, tekgrsys, tekregsys, tekst_kasa_anfin, TekstDolu_IzvPopis1,
    TekstDolu_IzvPopis2, TekstG_Nar_Dali, TekstKorCen, TekstOpisCen, TekZal_PrikProd,
    TekZal_TovList, TekzalPoslNabC, tend_ceni_mat, tend_ceni_tipd, tend_ceni_tipdVlez,
    tend_probaj_pren, TesnaMaska, textil_ime_etik_izvedi, textil_optim, textil_optim2, tez_maska,
    tez_transp, tezfaktor, TezPaleta, tip_85_e_prenos_od, tip_dozvorgart, TipCen, tipcenrab,
    tipd_bezimekup, tipd_dev_fdob, tipd_dev_fkup, tipd_dev_udob, tipd_dev_ukup, TipD_EdnaLok,
    tipd_fdob, tipd_fkup, Tipd_Gotov_Tend, tipd_imadanok, Tipd_Kurs_Paz, tipd_nabckat1,
    tipd_nabckat2, tipd_nabckat3, tipd_nabckat4, tipd_prevz_dozv, TipD_Razdolz_Kons, TipD_Rok0,
    tipd_udob, tipd_ukup, TipDAzurDivOdDok, TipDFiscSamoPecKnz, TipDGenMagStavr,
    TipDLanveNexMalCenaPrenos, TipDMas, TipDNabCMagC, tipdok_fin_exp, TipDok_KList_Ceni,
    tipdok_mat_exp, tipdok_nezbdok, TipDok_Razl_Tar_Moze, TipDokFixRabat_OdDok, TipDokFkKart,
    TipDokKart, tipdokmesreal, tipdoknabavka, TipDokNePredlLot, TipDokPredlNNabCenaIzl,
    TipDokPredlNNabCenaVlez, tipdokprenos, TipDokPriem, tipdokprodazba, tipdokprodvrat,
    TipDokRasknKafNeg, TipDokRasknKafNegVlez, TipDokRasknKafPoz, TipDokRasknKafPozVlez,
    TipDokTokenOtkup, TipDokZaLikvid, TipDokZaRabNalSoLot, TipDPrikMagCPrevzNar, TipDRaspr,
    tipdrazlznakkolic, TipDStFSoKasa, TipDTrebuvBezDDV, TipDZaPerDan, TipDZemiPoDatOdMag,
    TipKartKor_Jalvarex, TipKartKor_SOS, TipNalTros_KS, tipnar_nedeli_prik, tipnar_status,
    TipNarBO, tipnarprevzmagc, TipNarPrevzUsl, TipNarSoPrevzRokZemiKonfCeni, tipnarzaavtnar,
    TipNarZaNarTreb, TipNPrevzKolTrans, TipNPrevzPoLokac, tipwhm, TolerDenaSaldoDosp,
    TopL_ProcUdel, TovListCrossPoArt, trajn_art, transp_nal_odmapec, TrebaBarKodPakuv,
    trebazakolicvoabarkod, TrebSoKalo, trg_kniga_90234, TrgKniga_PoNabCenaStavr, tros_faktkolic,
    tros_pakuv, tros_pros_cena, tros_pros_cena_rabn, tros_vo_nabcena, twcd, tx_dodorg_predl_nabc,
    tx_dozv_prom_nabc, tx_dozv_prom_prodc, tx_grorg_predl_nabc, tx_max_razl_fixc, tx_max_razl_nabc,
    tx_ne_pgr1, tx_ne_pgr2, tx_org_neakt_fixc, tx_org_osn_prodc, tx_org_predl_fixc,
    tx_org_predl_nabc, tx_proc_razl_fixc, tx_tipd_predl_fixc, tx_tipd_predl_nabc,
    tx_tipd_predl_nabc_grupa, ubl_probl_sp, uktoken, UpdLanveNexDrBaza, Upl_Odma_Dokr_Kasa, upmal,
    upmal_art, UprosR_AzTekC, UprosR_Denovi, UprosR_KoregNabC, UprosR_SiteDef, UprosR_Vrtenja,
    usernal_prik, Usl_Ceni_Fix_Map, usl_ceni_fix_map_dalinar, uslslobcena, vagadavaiznos,
    Vali_Def_Kto_Blag, verdatum, VidPodelArt, Virm_OstaviNalogodavac, visoka_mat_maska,
    vleci_car_od_carbroj, vleci_dokcena_podat_org, vleci_dokcena_podat_pren,
    vleci_dokcena_podat_vlez, vleci_kat_pros, vm_def_nanazad, vmag_def_oe, vmag_def_pp_dodela,
    vmag_def_pp_fakt, vnesi_proiz_tipdok_tros, VnesiCenNaDatVoCenGrOrg,
    VnesiFinRazl_OdobrZadolz_Art, VnesiMatVoCen, VnesiUplPriTovListi, VnesKlientVoDokOdOE,
    VnesLotIzlWHM10, Volum_Art_Mask, VozDokrAltBr, vozila_ceni, vozila_skratidetali,
    VpjBezAkcRabat, VratiSitePodel, vrzi_dogc_org, vrzi_magc_priem, vrzi_nekojac_grupa,
    vrzi_nekojac_grupa_kojacena, VrziOrgSoKdrugo1, VrziValutaEtik, whm, whm_4dimenzija,
    whm_def_org, whm_star_org, whm_star_org2, whm_star_org3, whm_w_dolz, whm_x_dolz, whm_y_dolz,
    whm_z_dolz, WHMKakovRokProiz, WHMStornoDok, wms_dozv_razl_id_bar, wms_minzal_def, WS_ExpFile,
    WS_ExpPath, xml_excel_font, xmlrep_zbirnointeli, Y, zabel_visok_rabn, ZabelRabRokPatn,
    zabr_fixni_ceni, zabr_neakt_art, ZabraniPromenaBrojRabNalog, ZabraniRazlDatDokNal,
    ZabrIzmenaImaPrev, zabrminusfors, ZabrObjNula, ZabrVnesDokPoPopis, zal_prima_dolu,
    zal_vo_kart_drill, ZalihaGrNarVoDokr, ZalNegPakSys, ZalOdDrugaBaza_Dok, ZalOdDrugaBaza_Dok2,
    ZalOdDrugaBaza_Oe_Ovde, ZalOdDrugaBaza_Oe_Tamu, ZalOdDrugaBaza_Oe_Tamu2, ZalOdDrugaBazaPrik,
    zaokr_dev_vo_den, zaokr_fra, zaokr_iznos, zaokr_kolic, zaokr_pcena, zaokr_pers, zaokr_stavka,
    zap_prerab_fors_0_tros, zap_prerab_fors_ceni, zap_prerab_kartici_knig, zap_prerab_kolic_dat,
    zap_prerab_prik_cena_cinenje, zap_tros_rokkontr, zapis_priem_tekc, zapis_prik_1_tros,
    ZapisiVrskiGLK, zapisn_nab_vo_prod, zapisn_nab_vo_prod2, Zapisn_OgrVnsSamo1ArtProiz,
    zapisn_presm_prod, zapisn_tipd_proiz, zapisn_tipd_tros, ZapisnDokCeNabavna, ZapisnNeVleziCena,
    ZapPrerabProizLotOdBroj, ZapPrerabProizLotOdTros, ZapPrerabProizLotOdTrosBroj,
    ZapPrerabZabraniIzmena, zatvfinednaoe, ZatvNar, ZatvNaracTekZal, zb_dok_prior_2,
    zb_dok_raspr_izlez, zb_dok_raspr_pren, zb_dok_raspr_pren2, zb_dok_raspr_storno_izlez,
    zb_dok_raspr_storno_pren, ZbFakNeNorrelor0Rabat, ZbFakPoObj, ZbFakPoPatnik, ZbFakSifDok1Kup,
    ZbFakSifDokZbirno1Kup, ZbFakt_ZbPoArt, ZbFktPoPat, ZbGotPekPoKup, zbiren_mag, ZbirKolicZaOE,
    ZbirnaFakt_Grp, ZbKupNaPren, ZbZemiRokOdKom, Zemi_Od_Dokr_132, ZemiArtZaKasaSamoZaOE,
    zemiktouplodmatdok, ZemiOdCen, ZemiSamoPrvKontr, zemjod, zgol_font_ceni, ZP_OrgZVkolTopli,
    ZPTolerRazlKolic, ZPZabraniRazlKolic, ZV_Cek_Podg, ZV_Cek_TipDokEkst, ZV_Cek_TipDokInt
);
INSERT INTO Konfig (kojafirma, posebnimaskifirma, imepret, drzava, unicode_fors, fors_latin, bojameni,
    meni_sistem, specmenimagsql, sm_marza_tip_presm_spec, orgnezavis, def_org, siranalkto, fiskdrivflex,
    itidali, autoauto, sifavtodel, dodaj_mag_meni, NajavaMetodIntegriran, Paralelna_Baza)
VALUES ('', '', '', 'MK', '', '', '', '', '', 0, '', '0', 10, '', '', 'N', '', '', 'N', '');

-- Changes to the built-in menus (SELECT * FROM KonfMeni): none.
CREATE TABLE KonfMeni (
    podmeni NVARCHAR(50) COLLATE NOCASE,
    moznost NVARCHAR(50) COLLATE NOCASE,
    aktdane NVARCHAR(1),
    linijapred NVARCHAR(1),
    predmoznost NVARCHAR(50)
);

-- Document shortcuts by group for the MAG= menu (SELECT * FROM SkrDok where skrgrupa = ...).
CREATE TABLE SkrDok (
    skrgrupa NVARCHAR(20) COLLATE NOCASE,
    rbrmeni INT,
    skroznaka NVARCHAR(50)
);

-- Menu configuration per user group or per workstation mark (SP_Podigni_KonfMeniUser): none.
CREATE TABLE KonfMeniUser (
    Grupa_Kor NVARCHAR(128) COLLATE NOCASE,
    OznPC NVARCHAR(50) COLLATE NOCASE,
    Rbr INT,
    PodMeni NVARCHAR(50),
    Moznost NVARCHAR(50)
);

-- Privilege configuration (fx_daj_priv_konf). Fors_Meni other than 'A' or 'B' keeps the menus
-- and the login free of the privilege groups.
CREATE TABLE Priv_Konf (
    Fors_Meni NVARCHAR(1),
    Fors_User NVARCHAR(1)
);
INSERT INTO Priv_Konf VALUES ('N', 'N');

-- Privilege groups and their members (fx_Najdi_Grupa_Kor), used when Fors_Meni is 'A'.
CREATE TABLE Priv_GrKor (
    Sifra_GrKor NVARCHAR(20) PRIMARY KEY COLLATE NOCASE,
    Opis NVARCHAR(100),
    Moze_Najava NVARCHAR(1)
);
INSERT INTO Priv_GrKor VALUES ('ADMIN', 'Administratori', 'D');
CREATE TABLE Priv_GrKor_User (
    NIme_User NVARCHAR(50) COLLATE NOCASE,
    Sifra_GrKor NVARCHAR(20) COLLATE NOCASE
);
INSERT INTO Priv_GrKor_User VALUES ('operator', 'ADMIN');

-- Privileges per user (fx_DajUserPrivil), e.g. TipPrivil 'MeniSistem' names a menu in
-- Priv_Meni: none.
CREATE TABLE Priv_User (
    NIme_User NVARCHAR(50) COLLATE NOCASE,
    TipPrivil NVARCHAR(20) COLLATE NOCASE,
    ImePrivil NVARCHAR(50) COLLATE NOCASE,
    PrivilSodrz NVARCHAR(50),
    Param1 NVARCHAR(50), Param2 NVARCHAR(50), Param3 NVARCHAR(50), Param4 NVARCHAR(50),
    Param5 NVARCHAR(50), Param6 NVARCHAR(50), Param7 NVARCHAR(50),
    dParam1 DECIMAL(18,4), dParam2 DECIMAL(18,4), dParam3 DECIMAL(18,4)
);

-- Menus by menu code (FX_DajUserMeni): none.
CREATE TABLE Priv_Meni (
    Sifra_Meni NVARCHAR(20) COLLATE NOCASE,
    Rbr INT,
    PodMeni NVARCHAR(50),
    Moznost NVARCHAR(50)
);

-- Custom paper sizes (sp_DaliPecatimeCustom): none, so printing keeps the standard sizes.
CREATE TABLE CustomPaper (
    Ime NVARCHAR(50),
    Sirina DECIMAL(9,2),
    Visina DECIMAL(9,2)
);

-- Loyalty card holders (Excel import a-excel-kartkor: sp_ProveriMaticen, SP_ZacuvajKartKor): none.
CREATE TABLE KartKor (
    Sifra_OE INT,
    Sifra_Kor NVARCHAR(20),
    ImeKor NVARCHAR(100),
    SMesto NVARCHAR(50),
    LK NVARCHAR(20),
    Aktiven NCHAR(1),
    Nov_Limit DECIMAL(18,2),
    Sifra_Kup NVARCHAR(10),
    Sifra_TipKartKor NVARCHAR(10),
    -- The loyalty-card export (a-matkonobj, ObrPrefMaticVoObj.PrefKartKor) reads these besides.
    Poc_Popust DECIMAL(6,2),
    ImeKor2 NVARCHAR(40),
    MaticenBr2 NVARCHAR(15),
    ImeKor3 NVARCHAR(40),
    MaticenBr3 NVARCHAR(15),
    RegBrLK NVARCHAR(10),
    DodadenNa DATETIME
);
-- The holder's record (sp_PodigniMatic, BazaKartKor.Smesti): the stored columns, the others empty.
CREATE VIEW Matic_KartKor AS SELECT k.*, Sifra_Kor AS Kluc, Sifra_OE AS Sifra_Oe_Podigni,
    (SELECT ImeKup FROM Komint m WHERE m.Sifra_Kup = k.Sifra_Kup) AS ImeKup,
    (SELECT Ime_TipKartKor FROM TipKartKor t WHERE t.Sifra_TipKartKor = k.Sifra_TipKartKor) AS ImeKartKor,
    Nov_Limit AS Novi_Limi, NULL AS BracenStatus, NULL AS Datum_Rag, NULL AS Email, NULL AS Ime,
    NULL AS PodTipKart, NULL AS Pol, NULL AS Prezime, NULL AS Profesija, NULL AS RegBrKor2,
    NULL AS RegBrKor3, NULL AS Sredno_Ime, NULL AS TelMobil, NULL AS Tuzen,
    NULL AS ZabelKart, NULL AS adresa, NULL AS posta, NULL AS tel2, NULL AS telefon
FROM KartKor k;

-- Clients (a-komint; the .dbf import a-prevz-od-baza): every column BazaKomint.Smesti reads that
-- the client itself holds, and the ones SP_ZacuvajKomint is sent besides. Rows: seed/10-osnovni.sql.
CREATE TABLE Komint (
    Sifra_Kup NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, ImeKup, ImeKup2, Adresa, Adresa2, Posta,
    SMesto, Zemja, Ispzemja, Telefon, Tel1, Fax, EMail, AdrWeb, Ziro, Danocen, Banka, Banka2,
    Ziro2, TipKup, Sifra_reg, Kdrugo1, Kdrugo2, Kdrugo3, Kdrugo4, Kdrugo5, Kdrugo6, Kdrugo7,
    Kdrugo11, Kdrugo12, Sifra_Pat, Sifra_Pat2, ImaObj, ImaBanka, Uces DECIMAL DEFAULT 0,
    Sifra_Grad, Sopstvenik, Brizjava, LK, Sopst_mat, Sifra_Nivo, Kojasmetka,
    Rok_dosp DECIMAL DEFAULT 0, BrPoseti DECIMAL DEFAULT 0, Kasa DECIMAL DEFAULT 0, KojaCena,
    DirDistr, ZemaOd, Kontakt, Zabeleska, Aktiven, DogovorBroj, BrProdMesta DECIMAL DEFAULT 0,
    BrAktProdMesta DECIMAL DEFAULT 0, Alt_ImeKup, Alt_Adresa, MozeIsporaka, Garancija, Prenesen,
    MatBr, Sopst_adr, Sopst_mesto, ForsUces, SkrOznaka, Limit_Dolzi DECIMAL DEFAULT 0,
    Prioritet DECIMAL DEFAULT 0, Aneks1, Aneks2, God_Rabat DECIMAL DEFAULT 0,
    Spec_Rabat DECIMAL DEFAULT 0, m2 DECIMAL DEFAULT 0, Sifra_Tip, Sifra_VPJ, Rok_Dobav,
    Uces_Kol DECIMAL DEFAULT 0, MemoKup, Priv_Lice, TolerDena_Dosp DECIMAL DEFAULT 0, IspMesto,
    Kto_Anal, EMail2, EMail3, Sifra_Kom_Man, Sifra_Kom_Ref, TipCenaDatum, Datum_Kom_Poc DATETIME,
    Datum_Kom_Kr DATETIME, Sifra_Kup_Sablon, GLN, PriemPoNar, IspAdresa, IspAdresa2, IspPosta,
    Tel2, TelMobil, Telex, Sifra_Ban, Sifra_Ban2
);

-- Articles (KatArt) and document items (Stavr) for the item card a-kartart (sp_stavr_kart_art):
-- one article with two receipts and an invoice in warehouse 1.
-- KatArt: every column BazaArtikl.Smesti reads that the article itself holds (the names of its
-- linked codes come from Matic_KatArt), and Datum_Cena, the date SP_ZacuvajArtikl gets for the
-- prices. Rows (the article 001001 of these items among them): seed/10-osnovni.sql.
CREATE TABLE KatArt (
    Sifra_Art NVARCHAR(20) PRIMARY KEY COLLATE NOCASE, imeart, imeart2, sifra_tar, Edmera,
    Alt_EdMera, smatusl, MKProiz, sifra_podg, sifra_div INT, kto, lokacija, PopusMar,
    Proc_Marza DECIMAL DEFAULT 0, sifra_drg, SMin_sost DECIMAL DEFAULT 0,
    SMax_sost DECIMAL DEFAULT 0, SOpt_sost DECIMAL DEFAULT 0, Nom, imakomerc DECIMAL DEFAULT 0,
    imabroevi DECIMAL DEFAULT 0, tezina DECIMAL DEFAULT 0, BTezina DECIMAL DEFAULT 0,
    kolkudrg DECIMAL DEFAULT 0, dogcena DECIMAL DEFAULT 0, malcena DECIMAL DEFAULT 0,
    gotcena DECIMAL DEFAULT 0, specena DECIMAL DEFAULT 0, Nabavna DECIMAL DEFAULT 0,
    Fakturna DECIMAL DEFAULT 0, PCena4 DECIMAL DEFAULT 0, PCena5 DECIMAL DEFAULT 0,
    PCena6 DECIMAL DEFAULT 0, Volumen DECIMAL DEFAULT 0, iskluci, Rabat_Dali, alt_sifra, alt_ime,
    alt_ime2, SpecRabat DECIMAL DEFAULT 0, SpecRabatOd DATETIME, SpecRabatDo DATETIME, Drugo1 INT,
    Drugo2 INT, Drugo3 INT, Drugo4 INT, Drugo5 INT, Drugo6 INT, Drugo7 INT,
    SodrziEd DECIMAL DEFAULT 0, ProcAlk DECIMAL DEFAULT 0, RokKontrDali, Prenesen, CarBroj,
    Aktiven, Sifra_Amb, Rok_Tra DATETIME, Uces DECIMAL DEFAULT 0, DaliSurov,
    RokTraDen DECIMAL DEFAULT 0, ImaPaleta DECIMAL DEFAULT 0, Sif_Depoz_Amb, Sifra_KHier, Kto_Anal,
    DeklArt, PDA_Ime, Koef DECIMAL DEFAULT 0, ProcKalo DECIMAL DEFAULT 0, VoPDA, Sifra_ATC, AvtNar,
    Sifra_TipArtZal INT, Sifra_LayOutUnit INT, PrivLabel, KategArt, IzvorNab, SeVodiNaZaliha,
    BlokadaPopust, Sifra_Pat_Man INT, Sifra_Pat_Ref INT, TipEtiketa, Sirina INT, Visina INT,
    Dolzina INT, PodTipUsl, MultiFaktorNar DECIMAL DEFAULT 0, Sifra_Art_Sablon,
    Datum_Art_Poc DATETIME, Datum_Art_Kr DATETIME, Datum_Art_MozeNar_Poc DATETIME,
    Datum_Art_MozeNar_Kr DATETIME, StatusArt, Sezonski, Datum_Art_MozePriem_Poc DATETIME,
    Datum_Art_MozePriem_Kr DATETIME, broj_presmgrupa DECIMAL DEFAULT 0, Promotiven,
    CarProcKata DECIMAL DEFAULT 0, Poteklo, DenIsporaka INT, Grupa_GrOrg DECIMAL DEFAULT 0,
    Grupa_Marza DECIMAL DEFAULT 0, Sifra_Zemja DECIMAL DEFAULT 0, Tip_Etalon,
    Kolic_Etalon DECIMAL DEFAULT 0, DenZaRokIspor DECIMAL DEFAULT 0, Brivalin DECIMAL DEFAULT 0,
    Paket_Dolzina DECIMAL, Paket_Sirina DECIMAL, Paket_Visina DECIMAL, Paleta_Dolzina DECIMAL,
    Paleta_Sirina DECIMAL, Paleta_Visina DECIMAL, Proizvoditel, Ambalaza, Cena DECIMAL DEFAULT 0,
    Sostojba DECIMAL DEFAULT 0, Datum_Cena DATETIME
);
-- Document items (sp_ZacuvajStavr writes one row per item of a Dokr header, DokrID; the columns
-- are its parameters). Kolic carries the type's sign (Plus_Minus '-' = a reversal, negative);
-- VlIzl 'V' in, 'I' out. Cena is the document price (DokCena), as the item card reads it; the
-- prices, rates and discounts a row does not give are 0.
CREATE TABLE Stavr (
    DokID INTEGER PRIMARY KEY,
    DokrID INT,
    Sifra_OE INT,
    Sifra_Dok NVARCHAR(10) COLLATE NOCASE,
    Broj_Dok INT,
    Sifra_Prim INT,
    Imadodatna NVARCHAR(1),
    RBr INT,
    Datum_Dok DATETIME,
    Sifra_Art NVARCHAR(20) COLLATE NOCASE,
    Sifra_Kup NVARCHAR(10),
    VlIzl NCHAR(1),
    Kolic DECIMAL(18,4),
    Cena DECIMAL(18,4),
    DokCena DECIMAL(18,6) DEFAULT 0, MagCena DECIMAL(18,6) DEFAULT 0, NabCena DECIMAL(18,6) DEFAULT 0, POsn DECIMAL(9,2) DEFAULT 0, POsnPren DECIMAL(9,2) DEFAULT 0,
    PTar NVARCHAR(3), Uces DECIMAL(9,4) DEFAULT 0, DanDokCena NVARCHAR(1), DanMagCena NVARCHAR(1), CenaIznos NVARCHAR(1),
    Kod_Danok NVARCHAR(1), Tros NVARCHAR(1), KontrSer NVARCHAR(50), ImeMat NVARCHAR(100), EdMera NVARCHAR(10),
    Dobav NVARCHAR(10), KaloProc DECIMAL(9,4) DEFAULT 0, Sifra_CRR INT, UcesOsn INT DEFAULT 0, UcesKol INT DEFAULT 0, UcesDod INT DEFAULT 0, Proc_Rand INT DEFAULT 0,
    Alt_Kolic DECIMAL(18,4) DEFAULT 0, TrsCena DECIMAL(18,6) DEFAULT 0, NabCenaZadad NVARCHAR(1), BrAmbal INT, NarID NVARCHAR(20),
    TokenKontr NVARCHAR(50), Sifra_Art_Paket NVARCHAR(20), Kolku_Akcii INT, LotBr NVARCHAR(30)
);
INSERT INTO Stavr (DokID, Sifra_OE, Sifra_Dok, Broj_Dok, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena) VALUES (1, 1, 'PRI', 3, '2026-11-02', '001001', NULL, 'V', 100, 38.5);
INSERT INTO Stavr (DokID, Sifra_OE, Sifra_Dok, Broj_Dok, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena) VALUES (2, 1, 'PRI', 5, '2026-11-20', '001001', NULL, 'V', 50, 39);
INSERT INTO Stavr (DokID, Sifra_OE, Sifra_Dok, Broj_Dok, Datum_Dok, Sifra_Art, Sifra_Kup, VlIzl, Kolic, Cena) VALUES (3, 1, 'FAK', 17, '2026-12-01', '001001', NULL, 'I', 30, 55);

-- Operators (a-operatori: SP_lkpSleden_Operatori): none.
CREATE TABLE Operatori (
    Sifra_Oper NVARCHAR(10) PRIMARY KEY COLLATE NOCASE,
    Ime_Oper NVARCHAR(50)
);

-- Projects (a-proekt: SP_lkpSleden_MK): none.
CREATE TABLE Proekt (
    Broj_Proekt NVARCHAR(10) PRIMARY KEY COLLATE NOCASE,
    ImeProekt NVARCHAR(100)
);


-- Screens of menu codes a-smeni .. a-preglprod_akcii (empty: each screen opens with no record).
-- Shifts (MaskSmeni: SELECT MAX(Sifra_Smena), SP_lkpSleden_Smeni).
CREATE TABLE Smeni (
    Sifra_Smena NVARCHAR(2) PRIMARY KEY COLLATE NOCASE,
    Ime_Smena NVARCHAR(30),
    Aktivna NVARCHAR(1)
);
-- Points of sale (MaskProdMest, SP_lkpSleden_ProdMest).
CREATE TABLE ProdMest (
    Sifra_Mest NVARCHAR(6) PRIMARY KEY COLLATE NOCASE,
    Opis NVARCHAR(100)
);
-- Types of periodic price lists (MaskTipPerCenovnik, SP_lkpSleden_TipPerCenovnik).
CREATE TABLE TipPerCenovnik (
    Sifra_TipC NVARCHAR(4) PRIMARY KEY COLLATE NOCASE,
    ImeTipC NVARCHAR(100)
);
-- Diary of activities (MaskDnevAkt, SP_lkpSleden_Dnevnik).
CREATE TABLE Dnevnik (
    IdDnevnik INT PRIMARY KEY,
    OpisAkt NVARCHAR(100)
);
-- Payment orders abroad (MaskDoznaki, SP_lkpSleden_Doznaki).
CREATE TABLE Doznaki (
    Broj_Doznaka INT PRIMARY KEY,
    Opis NVARCHAR(100)
);
-- Shelf-label lists (MaskKLista: SELECT MAX(BROJ) FROM KListaD).
CREATE TABLE KListaD (
    Broj INT
);
-- Last journal number per journal type (ObrOdobrenija: SELECT Broj_Nal FROM BrNal) and the
-- date it was set (ObrPromBrNal lists it).
CREATE TABLE BrNal (
    Sifra_Nal NVARCHAR(10) PRIMARY KEY COLLATE NOCASE,
    Broj_Nal NVARCHAR(10),
    Datum_Nal DATETIME DEFAULT CURRENT_DATE
);
-- What category lists are kept by (MaskKatAsortListi needs two letters): G groups, A articles.
ALTER TABLE Konfig ADD COLUMN KatAsortPoSto NVARCHAR(2);
UPDATE Konfig SET KatAsortPoSto = 'GA';
-- Whether the diary's activity types are entered as codes ("S") or as text (MaskDnevAkt): text.
ALTER TABLE Konfig ADD COLUMN tipdnevsifra NVARCHAR(1) DEFAULT '';

-- Card types (SP_lkpSleden_TipKartKor): one.
CREATE TABLE TipKartKor (
    Sifra_TipKartKor NVARCHAR(10),
    Ime_TipKartKor NVARCHAR(50)
);
INSERT INTO TipKartKor VALUES ('0008', 'Kartica na kupuvac');

-- Transfers between sites (PrefDokVoDrFirma, PrefCentrala): which master data and which documents
-- go from which site to which. None, so every transfer option stays open.
CREATE TABLE KonfNasObjMatic (
    Tabela NVARCHAR(30),
    Izvor NVARCHAR(30),
    PrenosVoObj NVARCHAR(200),
    Turni NCHAR(1),
    Vleci NCHAR(1),
    Sinhr_Bris NCHAR(1),
    OdmaPrenos NCHAR(1),
    Poc_Char NVARCHAR(20), Kr_Char NVARCHAR(20), Poc_Int INT, Kr_Int INT
);
CREATE TABLE KonfDokPrenos (
    Tabela NVARCHAR(30),
    ISifra_oe INT,
    ISifra_dok INT,
    ISifra_Kup NVARCHAR(10),
    ISifra_Obj INT,
    Izvor NVARCHAR(30),
    PrenosVoObj NVARCHAR(200),
    Turni NCHAR(1),
    Vleci NCHAR(1),
    PSifra_Oe INT,
    PSifra_Dok INT,
    PSifra_Kup NVARCHAR(10),
    PGolMal NCHAR(1),
    PImeBaza NVARCHAR(50),
    PUrl NVARCHAR(200)
);

-- Menu screens of MeniDef's first third (MeniAktTests), empty: each opens with no record.
-- Stock counts (BazaPopis.NajdiPoslPopis: the latest count's unit and date).
CREATE TABLE Popis (
    IDPopis INT PRIMARY KEY,
    Sifra_Oe INT,
    Datum DATETIME
);
-- System event log (PodgPregledLog: the log names).
CREATE TABLE OpstLog (
    ImeLog NVARCHAR(50)
);
-- Trade book (BazaKnigaTrg.SledenBroj: MAX(InterenBr)).
CREATE TABLE KnigaTrg (
    InterenBr INT
);
-- Code tables of the Артикли menu and the documents (schema here, rows in seed/10-osnovni.sql).
-- Org units, document, journal and order types: every column BazaOrgEd, BazaTipDok, BazaTipNal
-- and BazaTipNar.Smesti read (numeric codes are INT, so a code sent as '010' matches 10).
CREATE TABLE OrgEd (
    Sifra_OE INT PRIMARY KEY, ImeOrg, GolMal, SMatFin, CeniSoDanok, Sifra_Mark, OrgDaliFin,
    ProcSpecPopust, OrgEdVoMark, DaliZbirenMag, DozvTipdok, ZabrTipdok, OePrva, OeVtora, NabFifo,
    PosCena_Pri_Pren, Predupr_Neg, Nabavni, DaliRokKontr, DanDokMaska, PrikNabcDet, TipMag,
    TipD_Izlez_Redoven, TipD_Vlez_Redoven, Tip_Randeman, OsnUslProd, KolicUslRabat, Rabati3,
    Alt_Kolic_Dali, Dobav_Stavr, Vleci_PlanskaC, prod_cena_vlez, LotoviIma, OrgEdKons,
    NabCenaOdLanvenex, Sifra_Reg, Sifra_LayOut, Datum_Org_Poc, Datum_Org_Kr, Status_Org,
    Sifra_Org_Man, Sifra_Org_Ref, Sifra_LokOrg, m2_magacin, m2_prodazen, DenaMaxRabPlak,
    DenaRabPlak, Vleci_Kat_Pros, Sifra_Kup, MestoIsporaka, Def_Patnik, Lokacija, OrgGrad, WHM_1Lok,
    WHM_DefLok, OrgAdresa, OrgPosta, OrgTelefon, pon_od, pon_do, vto_od, vto_do, sre_od, sre_do,
    cet_od, cet_do, pet_od, pet_do, sab_od, sab_do, ned_od, ned_do, GLN, Sifra_Oe_Whm, Sifra_Div
);
CREATE TABLE TipDok (
    Sifra_dok INT PRIMARY KEY, ImeDok, Sifra_Nal DECIMAL DEFAULT 0, NaslovDok, NaslovIspr,
    NaslovPrIme, NaslovObicPr, NaslovKlist, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za,
    Anal_Prof, DaliFin, DaliMarza, DaliFisc, Koi_FixText, ProTar, VoDDV_Knig, VoTrg_Knig, KoeKto,
    AnalKupDob, Obrazec, TipObr, Norrelor_Tek_Ceni, Upl_Dok DECIMAL DEFAULT 0,
    Odma_KP DECIMAL DEFAULT 0, Odma_Az, pec_BrDok, pec_Imekup, pec_ImeNase, TekstDolu1, TekstDolu2,
    TekstDolu3, TekstDolu4, TekstDolu5, TekstDolu6, Sif_GrDok, AmbDali, MozeRasknKaf, ImaDanok,
    Sifra_Dok_Raskn, Sifra_Dok_RasknNeg, kolku_dok_pec, predl_ispr, Prov_Limit, Disk_OE,
    Zaokr_Suma_Dok DECIMAL DEFAULT 0, Dali_Accru, DaliStorno, Sifra_Dok_Storno, Fix_Org_Prima2,
    ForsNetoC, DokCena_Dev, Kom_i_Prim, Ostavi_Nabc, Sifra_Kup_Tipd, Oznaka_Obrazec, Dali_CRR,
    SamoNivel, Lokacija, Fix_Rabat DECIMAL DEFAULT 0, PrevzOdSifDok
);
CREATE TABLE TipNal (
    Sifra_Nal INT PRIMARY KEY, ImeNal, Knizi, SvojNal, MoraSubAn, NorrelorDanok, NorrelorDanokDev,
    PredlDatNaDok, VoDDV_KNig, KojaKnigaFakt, Kto_Blag, SimeVal_Blag, Kto_Anal_Def_Blag,
    Dozv_Kurs_Blag, Fors_Kurs DECIMAL DEFAULT 0, Predl_Nar_Nal, Kto_Anal_Kontra_Avt
);
CREATE TABLE TipNarac (
    Sifra_Nar INT PRIMARY KEY, ImeNar, Plus_Minus, Naslov, VlIzl, Sifra_GrNar, NacinZatv, Obrazec,
    VleziCena, VleziCenaM, NorrelorFix, DaliDev, DaliVredn, DaliAltKolic, Dali_BO, Dozv_Neg,
    Dali_OdZal, OdiVo_Sifra_Dok, OdiVo_Sifra_OE, Oznaka_Obrazec, Sifra_Nar_Otkaz, Dali_CRR,
    DokCena_Dev, Kontr_Boi, Fra_Tipd_Samo, DaliKolic, VleziRabati, PodTipNar, KojaCena, Prov_Limit,
    def3Kade, DefTekstDolu
);
-- Tariffs, groups, subgroups (BazaTarifi, BazaGrupi, BazaPodgrupi), units (BazaEdmeri,
-- EdMeriList), the article's second mark (Drugo2: brand) and its barcodes (ABARKOD,
-- BazaArtikl.PodigniSiteBarKodovi).
CREATE TABLE Tarifi (Sifra_Tar NVARCHAR(3) PRIMARY KEY COLLATE NOCASE, ImeTar, ProcOsn DECIMAL DEFAULT 0);
-- VAT rates by the date they hold from (SP_NajdiDDVStapkiZaDatum).
CREATE TABLE DDVStapki (Od_Datum DATETIME, Stapka1 DECIMAL, Stapka2 DECIMAL);
CREATE TABLE Grupi (Sifra_Gr NVARCHAR(6) PRIMARY KEY COLLATE NOCASE, Ime_Gr, Sifra_PodOblast, Kto_Anal_Grp);
CREATE TABLE Podgrupi (
    Sifra_Podg NVARCHAR(6) PRIMARY KEY COLLATE NOCASE, Ime_Podg, Ime_Podg2, Sifra_Gr,
    Period_Nar INT DEFAULT 0, Period_Sigurno INT DEFAULT 0, Marza_Mal DECIMAL DEFAULT 0,
    Marza_Gol DECIMAL DEFAULT 0, Planska_Cena DECIMAL DEFAULT 0, Sifra_PodgrWeb,
    Grupa_Marza INT DEFAULT 0, Proc_MinZal DECIMAL, Proc_MaxZal DECIMAL
);
-- Divisions of articles (BazaDivizii; the article's division combo box).
CREATE TABLE Divizii (
    Sifra_Div INT PRIMARY KEY, ImeDiv, Sif_Prik, ImeStr, Gr_Div, ImeGrDiv, KojaSmetka, Sifra_PProces INT,
    Sifra_Art, Sledna_Div INT, Pol, Denovi INT
);
-- Web subgroups a subgroup is shown under (BazaPodgrWeb; the subgroup's web combo box): none.
CREATE TABLE PodgrWeb (Sifra_PodgrWeb NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, Ime_PodgrWeb, Sifra_GrWeb);
-- The other code tables of the article and client screens' combo boxes and their records: brands and
-- brand groups (BazaBrand, BazaZbBrand), the article hierarchy (BazaKatHier), client types, kinds of
-- point of sale, regions, towns, price levels (BazaTipKomint, BazaVidProdObj, BazaGRegion, BazaNivo),
-- the clients' marks KDrugo1 .. KDrugo12, the client-type groups (Gtipkup) and the groups of org units
-- (GrOrg, BazaGrOrg): none.
CREATE TABLE DrgPodel (Sifra_Drg INT PRIMARY KEY, Ime, Sifra_drg1, MinSuma DECIMAL, Uces DECIMAL);
CREATE TABLE DrgPodel1 (Sifra_Drg1 NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, Ime_drg1);
CREATE TABLE KatHier (Sifra_KHier NVARCHAR(8) PRIMARY KEY COLLATE NOCASE, Ime_KHier, Sifra_KHier_Hier, Alt_ImeKHier);
CREATE TABLE TipKomint (Sifra_Tip NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, ImeTip, Alt_ImeTip);
CREATE TABLE VidProdObj (Sifra_VPJ NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, Ime_VPJ, Alt_Ime_VPJ);
CREATE TABLE GRegion (Sifra_Reg NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, ImeRegion);
CREATE TABLE Grad (Sifra_Grad NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, ImeGrad);
CREATE TABLE Nivo (Sifra_Nivo NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, ImeNivo, Prioritet INT DEFAULT 0, Rok_dosp INT DEFAULT 0, Kasa, Uces, KojaCena);
CREATE TABLE GrOrg (
    Sif_GrOrg NVARCHAR(6) PRIMARY KEY COLLATE NOCASE, Ime_GrOrg, Edinstvena, GotovPro, Aktivna, ZaedPlanCeni,
    DaliPogon, Oznaka, Zaokr_ZC, DanCeni, FinIzvKod INT DEFAULT 0
);
-- Sales representatives (a-patnik, BazaPatnici): none.
CREATE TABLE Patnici (
    Sifra_Pat INT PRIMARY KEY, ImePat, Adresa, Adresa2, SMesto, Posta, Zemja, Aktiven, Telefon, TelMobil, Fax, EMail,
    LK, Sopst_Mat, ProcNagr DECIMAL DEFAULT 0, OsnovnaPlata DECIMAL DEFAULT 0, Sifra_Div, Sifra_TrosM, OE_OS, OE_REK,
    OE_REP, Dali_Man, Kade_Rab, OE_OSB
);
CREATE TABLE Gtipkup (TipKup NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, ImeTipKup);
CREATE TABLE KDrugo1 (Sifra_1K INT PRIMARY KEY, Ime_1K);
CREATE TABLE KDrugo2 (Sifra_2K INT PRIMARY KEY, Ime_2K);
CREATE TABLE KDrugo3 (Sifra_3K INT PRIMARY KEY, Ime_3K);
CREATE TABLE KDrugo4 (Sifra_4K INT PRIMARY KEY, Ime_4K);
CREATE TABLE KDrugo5 (Sifra_5K INT PRIMARY KEY, Ime_5K);
CREATE TABLE KDrugo6 (Sifra_6K INT PRIMARY KEY, Ime_6K);
CREATE TABLE KDrugo7 (Sifra_7K INT PRIMARY KEY, Ime_7K);
CREATE TABLE KDrugo11 (Sifra_11K INT PRIMARY KEY, Ime_11K);
CREATE TABLE KDrugo12 (Sifra_12K INT PRIMARY KEY, Ime_12K);
CREATE TABLE EdMeriList (EdMera NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, ImeEdMera, OpisEdMera);
CREATE TABLE Drugo2 (Sifra_2 INT PRIMARY KEY, Ime_2, DodOzn2, Sirina DECIMAL, Visina DECIMAL);
-- The article's other marks (Drugo1 .. Drugo7, BazaDrugo; its combo boxes on the Podelba page), with
-- the extra column each list has.
CREATE TABLE Drugo1 (Sifra_1 INT PRIMARY KEY, Ime_1, CenaParam DECIMAL, CenaParam2 DECIMAL, Kompr);
CREATE TABLE Drugo3 (Sifra_3 INT PRIMARY KEY, Ime_3, Tezina DECIMAL);
CREATE TABLE Drugo4 (Sifra_4 INT PRIMARY KEY, Ime_4, Poraka);
CREATE TABLE Drugo5 (Sifra_5 INT PRIMARY KEY, Ime_5);
CREATE TABLE Drugo6 (Sifra_6 INT PRIMARY KEY, Ime_6);
CREATE TABLE Drugo7 (Sifra_7 INT PRIMARY KEY, Ime_7, FormulaP);
CREATE TABLE ABARKOD (
    Sifra_Art NVARCHAR(20) COLLATE NOCASE, Nom NVARCHAR(30), Drugo2 INT,
    ZaKolic DECIMAL DEFAULT 0, CenaPak DECIMAL DEFAULT 0, OpisPak
);
-- The article's characteristics and picture (sp_PodigniKatKarakt, sp_PodigniKatSliki).
CREATE TABLE KatKarakt (Sifra_Art NVARCHAR(20) COLLATE NOCASE, Sifra_Karakt INT, Karakt);
CREATE TABLE KatSliki (Sifra_Art NVARCHAR(20) PRIMARY KEY COLLATE NOCASE, SlikaArt BLOB, ImeFile, VerSlika);
-- The clients' bank accounts (sp_PodigniKBankiSite).
CREATE TABLE KBanki (Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Sifra_Ban, RbrBan INT DEFAULT 0, ZiroSka, ImeKor, IBAN);
-- Rights per user group on org units, document and journal types (sp_KorOrgTip): none.
CREATE TABLE PrivOrgTip (
    Sifra_GrKor NVARCHAR(128) COLLATE NOCASE, Sifra_Oe INT, Sifra_Dok INT, Sifra_prim INT, Sifra_Nal INT,
    Gener_Moze, Vnes, Izmena, Brisenje, Pregled
);
-- Privilege concept per user (sp_KorPrivKoncept): none, so every user has the defaults.
CREATE TABLE PrivKoncept (
    Sifra_Kor INT, NabavniCeni, PromCena, Promet, Maticni, GlkVnes, GlkPrg, KupDobVnes, KupDobPrg,
    Zaliha, Komerc, FiltPatnik, IzborKonto, KatCeniZal, GrOrgIzv, DozvoliDokCenaIzlez,
    DozvoliOtvZatvRabN, ZabraniPreglTekZal
);
-- Print settings of the forms (IzvMater reads Logo WHERE LogoID = ...).
CREATE TABLE Logo (
    LogoID INT PRIMARY KEY, Picture BLOB, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic INT,
    DecCena INT, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt,
    PrikKontrBr, PrikVremePec, DopTekst, PrikTezina
);

-- Code lookups (SP_lkpSleden, SP_lkpSleden_Ime and sp_podigni_sifrovnik read lkp_<table>):
-- code, name and second name of each code table.
CREATE VIEW lkp_KatArt AS SELECT Sifra_Art AS Sifra, ImeArt AS Ime, ImeArt2 AS Ime2 FROM KatArt;
CREATE VIEW lkp_Komint AS SELECT Sifra_Kup AS Sifra, ImeKup AS Ime, ImeKup2 AS Ime2 FROM Komint;
CREATE VIEW lkp_OrgEd AS SELECT Sifra_OE AS Sifra, ImeOrg AS Ime, '' AS Ime2 FROM OrgEd;
CREATE VIEW lkp_TipDok AS SELECT Sifra_dok AS Sifra, ImeDok AS Ime, '' AS Ime2 FROM TipDok;
CREATE VIEW lkp_TipNal AS SELECT Sifra_Nal AS Sifra, ImeNal AS Ime, '' AS Ime2 FROM TipNal;
CREATE VIEW lkp_TipNarac AS SELECT Sifra_Nar AS Sifra, ImeNar AS Ime, '' AS Ime2 FROM TipNarac;
CREATE VIEW lkp_Tarifi AS SELECT Sifra_Tar AS Sifra, ImeTar AS Ime, '' AS Ime2 FROM Tarifi;
CREATE VIEW lkp_Grupi AS SELECT Sifra_Gr AS Sifra, Ime_Gr AS Ime, '' AS Ime2 FROM Grupi;
CREATE VIEW lkp_Podgrupi AS SELECT Sifra_Podg AS Sifra, Ime_Podg AS Ime, Ime_Podg2 AS Ime2 FROM Podgrupi;
CREATE VIEW lkp_EdMeriList AS SELECT EdMera AS Sifra, ImeEdMera AS Ime, '' AS Ime2 FROM EdMeriList;
CREATE VIEW lkp_Divizii AS SELECT Sifra_Div AS Sifra, ImeDiv AS Ime, '' AS Ime2 FROM Divizii;
CREATE VIEW lkp_PodgrWeb AS SELECT Sifra_PodgrWeb AS Sifra, Ime_PodgrWeb AS Ime, '' AS Ime2 FROM PodgrWeb;
CREATE VIEW lkp_DrgPodel AS SELECT Sifra_Drg AS Sifra, Ime AS Ime, '' AS Ime2 FROM DrgPodel;
CREATE VIEW lkp_DrgPodel1 AS SELECT Sifra_Drg1 AS Sifra, Ime_drg1 AS Ime, '' AS Ime2 FROM DrgPodel1;
CREATE VIEW lkp_KatHier AS SELECT Sifra_KHier AS Sifra, Ime_KHier AS Ime, '' AS Ime2 FROM KatHier;
CREATE VIEW lkp_TipKomint AS SELECT Sifra_Tip AS Sifra, ImeTip AS Ime, '' AS Ime2 FROM TipKomint;
CREATE VIEW lkp_VidProdObj AS SELECT Sifra_VPJ AS Sifra, Ime_VPJ AS Ime, '' AS Ime2 FROM VidProdObj;
CREATE VIEW lkp_GRegion AS SELECT Sifra_Reg AS Sifra, ImeRegion AS Ime, '' AS Ime2 FROM GRegion;
CREATE VIEW lkp_Grad AS SELECT Sifra_Grad AS Sifra, ImeGrad AS Ime, '' AS Ime2 FROM Grad;
CREATE VIEW lkp_Nivo AS SELECT Sifra_Nivo AS Sifra, ImeNivo AS Ime, '' AS Ime2 FROM Nivo;
CREATE VIEW lkp_GrOrg AS SELECT Sif_GrOrg AS Sifra, Ime_GrOrg AS Ime, '' AS Ime2 FROM GrOrg;
CREATE VIEW lkp_Patnici AS SELECT Sifra_Pat AS Sifra, ImePat AS Ime, '' AS Ime2 FROM Patnici;
CREATE VIEW lkp_Gtipkup AS SELECT TipKup AS Sifra, ImeTipKup AS Ime, '' AS Ime2 FROM Gtipkup;
CREATE VIEW lkp_KDrugo1 AS SELECT Sifra_1K AS Sifra, Ime_1K AS Ime, '' AS Ime2 FROM KDrugo1;
CREATE VIEW lkp_KDrugo2 AS SELECT Sifra_2K AS Sifra, Ime_2K AS Ime, '' AS Ime2 FROM KDrugo2;
CREATE VIEW lkp_KDrugo3 AS SELECT Sifra_3K AS Sifra, Ime_3K AS Ime, '' AS Ime2 FROM KDrugo3;
CREATE VIEW lkp_KDrugo4 AS SELECT Sifra_4K AS Sifra, Ime_4K AS Ime, '' AS Ime2 FROM KDrugo4;
CREATE VIEW lkp_KDrugo5 AS SELECT Sifra_5K AS Sifra, Ime_5K AS Ime, '' AS Ime2 FROM KDrugo5;
CREATE VIEW lkp_KDrugo6 AS SELECT Sifra_6K AS Sifra, Ime_6K AS Ime, '' AS Ime2 FROM KDrugo6;
CREATE VIEW lkp_KDrugo7 AS SELECT Sifra_7K AS Sifra, Ime_7K AS Ime, '' AS Ime2 FROM KDrugo7;
CREATE VIEW lkp_KDrugo11 AS SELECT Sifra_11K AS Sifra, Ime_11K AS Ime, '' AS Ime2 FROM KDrugo11;
CREATE VIEW lkp_KDrugo12 AS SELECT Sifra_12K AS Sifra, Ime_12K AS Ime, '' AS Ime2 FROM KDrugo12;
CREATE VIEW lkp_Drugo1 AS SELECT Sifra_1 AS Sifra, Ime_1 AS Ime, '' AS Ime2 FROM Drugo1;
CREATE VIEW lkp_Drugo2 AS SELECT Sifra_2 AS Sifra, Ime_2 AS Ime, '' AS Ime2 FROM Drugo2;
CREATE VIEW lkp_Drugo3 AS SELECT Sifra_3 AS Sifra, Ime_3 AS Ime, '' AS Ime2 FROM Drugo3;
CREATE VIEW lkp_Drugo4 AS SELECT Sifra_4 AS Sifra, Ime_4 AS Ime, '' AS Ime2 FROM Drugo4;
CREATE VIEW lkp_Drugo5 AS SELECT Sifra_5 AS Sifra, Ime_5 AS Ime, '' AS Ime2 FROM Drugo5;
CREATE VIEW lkp_Drugo6 AS SELECT Sifra_6 AS Sifra, Ime_6 AS Ime, '' AS Ime2 FROM Drugo6;
CREATE VIEW lkp_Drugo7 AS SELECT Sifra_7 AS Sifra, Ime_7 AS Ime, '' AS Ime2 FROM Drugo7;
-- Database users and roles (the user-group fields of the privilege screens).
CREATE VIEW lkp_SYSUSERS AS SELECT Ime_Kor AS Sifra, Ime_Kor AS Ime, '' AS Ime2 FROM Korisnici
    UNION SELECT Name, Name, '' FROM Kor_Grupa;

-- Records (sp_PodigniMatic reads Matic_<table> WHERE Kluc = @Sifra): the row with the names of its
-- linked codes.
CREATE VIEW Matic_KatArt AS SELECT k.*, k.Sifra_Art AS Kluc, hi.Ime_KHier, p.Ime_Podg,
    br.Ime AS Ime_Brand, d.ImeKup AS Ime_Dobav, d1.Ime_1, b.Ime_2, d3.Ime_3, d4.Ime_4,
    d5.Ime_5, d6.Ime_6, d7.Ime_7, v.ImeDiv, t.ImeTar
    FROM KatArt k LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar
    LEFT JOIN Komint d ON d.Sifra_Kup = k.Kto LEFT JOIN Drugo2 b ON b.Sifra_2 = k.Drugo2
    LEFT JOIN Divizii v ON v.Sifra_Div = k.Sifra_Div LEFT JOIN Drugo1 d1 ON d1.Sifra_1 = k.Drugo1
    LEFT JOIN Drugo3 d3 ON d3.Sifra_3 = k.Drugo3 LEFT JOIN Drugo4 d4 ON d4.Sifra_4 = k.Drugo4
    LEFT JOIN Drugo5 d5 ON d5.Sifra_5 = k.Drugo5 LEFT JOIN Drugo6 d6 ON d6.Sifra_6 = k.Drugo6
    LEFT JOIN Drugo7 d7 ON d7.Sifra_7 = k.Drugo7 LEFT JOIN KatHier hi ON hi.Sifra_KHier = k.Sifra_KHier
    LEFT JOIN DrgPodel br ON br.Sifra_Drg = k.Sifra_drg;
CREATE VIEW Matic_Komint AS SELECT m.*, m.Sifra_Kup AS Kluc, n.Uces AS uces_nivo, n.Kasa AS kasa_nivo,
    n.KojaCena AS KojaCenaNivo, n.Rok_dosp AS Rok_dosp_nivo, t.ImeTip, v.Ime_VPJ,
    (SELECT Ime_1K FROM KDrugo1 WHERE Sifra_1K = m.Kdrugo1) AS Ime_1K, (SELECT Ime_2K FROM KDrugo2 WHERE Sifra_2K = m.Kdrugo2) AS Ime_2K,
    (SELECT Ime_3K FROM KDrugo3 WHERE Sifra_3K = m.Kdrugo3) AS Ime_3K, (SELECT Ime_4K FROM KDrugo4 WHERE Sifra_4K = m.Kdrugo4) AS Ime_4K,
    (SELECT Ime_5K FROM KDrugo5 WHERE Sifra_5K = m.Kdrugo5) AS Ime_5K, (SELECT Ime_6K FROM KDrugo6 WHERE Sifra_6K = m.Kdrugo6) AS Ime_6K,
    (SELECT Ime_7K FROM KDrugo7 WHERE Sifra_7K = m.Kdrugo7) AS Ime_7K, (SELECT Ime_11K FROM KDrugo11 WHERE Sifra_11K = m.Kdrugo11) AS Ime_11K,
    (SELECT Ime_12K FROM KDrugo12 WHERE Sifra_12K = m.Kdrugo12) AS Ime_12K, n.ImeNivo, r.ImeRegion, g.ImeGrad,
    (SELECT ImeTipKup FROM Gtipkup WHERE TipKup = m.TipKup) AS ImeTipKup
    FROM Komint m LEFT JOIN Nivo n ON n.Sifra_Nivo = m.Sifra_Nivo LEFT JOIN TipKomint t ON t.Sifra_Tip = m.Sifra_Tip
    LEFT JOIN VidProdObj v ON v.Sifra_VPJ = m.Sifra_VPJ LEFT JOIN GRegion r ON r.Sifra_Reg = m.Sifra_reg
    LEFT JOIN Grad g ON g.Sifra_Grad = m.Sifra_Grad;
CREATE VIEW Matic_OrgEd AS SELECT *, Sifra_OE AS Kluc FROM OrgEd;
CREATE VIEW Matic_TipDok AS SELECT *, Sifra_dok AS Kluc FROM TipDok;
CREATE VIEW Matic_TipNal AS SELECT *, Sifra_Nal AS Kluc FROM TipNal;
CREATE VIEW Matic_TipNarac AS SELECT *, Sifra_Nar AS Kluc FROM TipNarac;
CREATE VIEW Matic_Tarifi AS SELECT *, Sifra_Tar AS Kluc FROM Tarifi;
CREATE VIEW Matic_Grupi AS SELECT *, Sifra_Gr AS Kluc FROM Grupi;
CREATE VIEW Matic_Drugo1 AS SELECT *, Sifra_1 AS Kluc FROM Drugo1;
CREATE VIEW Matic_Drugo2 AS SELECT *, Sifra_2 AS Kluc FROM Drugo2;
CREATE VIEW Matic_Drugo3 AS SELECT *, Sifra_3 AS Kluc FROM Drugo3;
CREATE VIEW Matic_Drugo4 AS SELECT *, Sifra_4 AS Kluc FROM Drugo4;
CREATE VIEW Matic_Drugo5 AS SELECT *, Sifra_5 AS Kluc FROM Drugo5;
CREATE VIEW Matic_Drugo6 AS SELECT *, Sifra_6 AS Kluc FROM Drugo6;
CREATE VIEW Matic_Drugo7 AS SELECT *, Sifra_7 AS Kluc FROM Drugo7;
CREATE VIEW Matic_DrgPodel AS SELECT d.*, d.Sifra_Drg AS Kluc, g.Ime_Drg1 FROM DrgPodel d LEFT JOIN DrgPodel1 g ON g.Sifra_Drg1 = d.Sifra_drg1;
CREATE VIEW Matic_DrgPodel1 AS SELECT *, Sifra_Drg1 AS Kluc FROM DrgPodel1;
CREATE VIEW Matic_KatHier AS SELECT h.*, h.Sifra_KHier AS Kluc, n.Ime_KHier AS Ime_KHier_Hier FROM KatHier h LEFT JOIN KatHier n ON n.Sifra_KHier = h.Sifra_KHier_Hier;
CREATE VIEW Matic_TipKomint AS SELECT *, Sifra_Tip AS Kluc FROM TipKomint;
CREATE VIEW Matic_VidProdObj AS SELECT *, Sifra_VPJ AS Kluc FROM VidProdObj;
CREATE VIEW Matic_GRegion AS SELECT *, Sifra_Reg AS Kluc FROM GRegion;
CREATE VIEW Matic_Nivo AS SELECT *, Sifra_Nivo AS Kluc FROM Nivo;
CREATE VIEW Matic_GrOrg AS SELECT *, Sif_GrOrg AS Kluc FROM GrOrg;
CREATE VIEW Matic_KDrugo1 AS SELECT *, Sifra_1K AS Kluc FROM KDrugo1;
CREATE VIEW Matic_KDrugo2 AS SELECT *, Sifra_2K AS Kluc FROM KDrugo2;
CREATE VIEW Matic_KDrugo3 AS SELECT *, Sifra_3K AS Kluc FROM KDrugo3;
CREATE VIEW Matic_KDrugo4 AS SELECT *, Sifra_4K AS Kluc FROM KDrugo4;
CREATE VIEW Matic_KDrugo5 AS SELECT *, Sifra_5K AS Kluc FROM KDrugo5;
CREATE VIEW Matic_KDrugo6 AS SELECT *, Sifra_6K AS Kluc FROM KDrugo6;
CREATE VIEW Matic_KDrugo7 AS SELECT *, Sifra_7K AS Kluc FROM KDrugo7;
CREATE VIEW Matic_KDrugo11 AS SELECT *, Sifra_11K AS Kluc FROM KDrugo11;
CREATE VIEW Matic_KDrugo12 AS SELECT *, Sifra_12K AS Kluc FROM KDrugo12;
CREATE VIEW Matic_Patnici AS SELECT *, Sifra_Pat AS Kluc FROM Patnici;
CREATE VIEW Matic_Divizii AS SELECT *, Sifra_Div AS Kluc FROM Divizii;
CREATE VIEW Matic_Podgrupi AS SELECT p.*, p.Sifra_Podg AS Kluc, g.Ime_Gr, w.Ime_PodgrWeb
    FROM Podgrupi p LEFT JOIN Grupi g ON g.Sifra_Gr = p.Sifra_Gr LEFT JOIN PodgrWeb w ON w.Sifra_PodgrWeb = p.Sifra_PodgrWeb;
CREATE VIEW Matic_PodgrWeb AS SELECT *, Sifra_PodgrWeb AS Kluc, NULL AS Ime_GrWeb FROM PodgrWeb;

-- SP_BrisiMatic deletes through Matic_<table>: each view's trigger deletes the stored row.
CREATE TRIGGER Matic_KatArt_Brisi INSTEAD OF DELETE ON Matic_KatArt BEGIN DELETE FROM KatArt WHERE Sifra_Art = OLD.Kluc; END;
CREATE TRIGGER Matic_Komint_Brisi INSTEAD OF DELETE ON Matic_Komint BEGIN DELETE FROM Komint WHERE Sifra_Kup = OLD.Kluc; END;
CREATE TRIGGER Matic_OrgEd_Brisi INSTEAD OF DELETE ON Matic_OrgEd BEGIN DELETE FROM OrgEd WHERE Sifra_OE = OLD.Kluc; END;
CREATE TRIGGER Matic_TipDok_Brisi INSTEAD OF DELETE ON Matic_TipDok BEGIN DELETE FROM TipDok WHERE Sifra_dok = OLD.Kluc; END;
CREATE TRIGGER Matic_TipNal_Brisi INSTEAD OF DELETE ON Matic_TipNal BEGIN DELETE FROM TipNal WHERE Sifra_Nal = OLD.Kluc; END;
CREATE TRIGGER Matic_TipNarac_Brisi INSTEAD OF DELETE ON Matic_TipNarac BEGIN DELETE FROM TipNarac WHERE Sifra_Nar = OLD.Kluc; END;
CREATE TRIGGER Matic_Tarifi_Brisi INSTEAD OF DELETE ON Matic_Tarifi BEGIN DELETE FROM Tarifi WHERE Sifra_Tar = OLD.Kluc; END;
CREATE TRIGGER Matic_Grupi_Brisi INSTEAD OF DELETE ON Matic_Grupi BEGIN DELETE FROM Grupi WHERE Sifra_Gr = OLD.Kluc; END;
CREATE TRIGGER Matic_PodgrWeb_Brisi INSTEAD OF DELETE ON Matic_PodgrWeb BEGIN DELETE FROM PodgrWeb WHERE Sifra_PodgrWeb = OLD.Kluc; END;
CREATE TRIGGER Matic_Drugo1_Brisi INSTEAD OF DELETE ON Matic_Drugo1 BEGIN DELETE FROM Drugo1 WHERE Sifra_1 = OLD.Kluc; END;
CREATE TRIGGER Matic_Drugo2_Brisi INSTEAD OF DELETE ON Matic_Drugo2 BEGIN DELETE FROM Drugo2 WHERE Sifra_2 = OLD.Kluc; END;
CREATE TRIGGER Matic_Drugo3_Brisi INSTEAD OF DELETE ON Matic_Drugo3 BEGIN DELETE FROM Drugo3 WHERE Sifra_3 = OLD.Kluc; END;
CREATE TRIGGER Matic_Drugo4_Brisi INSTEAD OF DELETE ON Matic_Drugo4 BEGIN DELETE FROM Drugo4 WHERE Sifra_4 = OLD.Kluc; END;
CREATE TRIGGER Matic_Drugo5_Brisi INSTEAD OF DELETE ON Matic_Drugo5 BEGIN DELETE FROM Drugo5 WHERE Sifra_5 = OLD.Kluc; END;
CREATE TRIGGER Matic_Drugo6_Brisi INSTEAD OF DELETE ON Matic_Drugo6 BEGIN DELETE FROM Drugo6 WHERE Sifra_6 = OLD.Kluc; END;
CREATE TRIGGER Matic_Drugo7_Brisi INSTEAD OF DELETE ON Matic_Drugo7 BEGIN DELETE FROM Drugo7 WHERE Sifra_7 = OLD.Kluc; END;
CREATE TRIGGER Matic_DrgPodel_Brisi INSTEAD OF DELETE ON Matic_DrgPodel BEGIN DELETE FROM DrgPodel WHERE Sifra_Drg = OLD.Kluc; END;
CREATE TRIGGER Matic_DrgPodel1_Brisi INSTEAD OF DELETE ON Matic_DrgPodel1 BEGIN DELETE FROM DrgPodel1 WHERE Sifra_Drg1 = OLD.Kluc; END;
CREATE TRIGGER Matic_KatHier_Brisi INSTEAD OF DELETE ON Matic_KatHier BEGIN DELETE FROM KatHier WHERE Sifra_KHier = OLD.Kluc; END;
CREATE TRIGGER Matic_TipKomint_Brisi INSTEAD OF DELETE ON Matic_TipKomint BEGIN DELETE FROM TipKomint WHERE Sifra_Tip = OLD.Kluc; END;
CREATE TRIGGER Matic_VidProdObj_Brisi INSTEAD OF DELETE ON Matic_VidProdObj BEGIN DELETE FROM VidProdObj WHERE Sifra_VPJ = OLD.Kluc; END;
CREATE TRIGGER Matic_GRegion_Brisi INSTEAD OF DELETE ON Matic_GRegion BEGIN DELETE FROM GRegion WHERE Sifra_Reg = OLD.Kluc; END;
CREATE TRIGGER Matic_Nivo_Brisi INSTEAD OF DELETE ON Matic_Nivo BEGIN DELETE FROM Nivo WHERE Sifra_Nivo = OLD.Kluc; END;
CREATE TRIGGER Matic_GrOrg_Brisi INSTEAD OF DELETE ON Matic_GrOrg BEGIN DELETE FROM GrOrg WHERE Sif_GrOrg = OLD.Kluc; END;
CREATE TRIGGER Matic_KDrugo1_Brisi INSTEAD OF DELETE ON Matic_KDrugo1 BEGIN DELETE FROM KDrugo1 WHERE Sifra_1K = OLD.Kluc; END;
CREATE TRIGGER Matic_KDrugo2_Brisi INSTEAD OF DELETE ON Matic_KDrugo2 BEGIN DELETE FROM KDrugo2 WHERE Sifra_2K = OLD.Kluc; END;
CREATE TRIGGER Matic_KDrugo3_Brisi INSTEAD OF DELETE ON Matic_KDrugo3 BEGIN DELETE FROM KDrugo3 WHERE Sifra_3K = OLD.Kluc; END;
CREATE TRIGGER Matic_KDrugo4_Brisi INSTEAD OF DELETE ON Matic_KDrugo4 BEGIN DELETE FROM KDrugo4 WHERE Sifra_4K = OLD.Kluc; END;
CREATE TRIGGER Matic_KDrugo5_Brisi INSTEAD OF DELETE ON Matic_KDrugo5 BEGIN DELETE FROM KDrugo5 WHERE Sifra_5K = OLD.Kluc; END;
CREATE TRIGGER Matic_KDrugo6_Brisi INSTEAD OF DELETE ON Matic_KDrugo6 BEGIN DELETE FROM KDrugo6 WHERE Sifra_6K = OLD.Kluc; END;
CREATE TRIGGER Matic_KDrugo7_Brisi INSTEAD OF DELETE ON Matic_KDrugo7 BEGIN DELETE FROM KDrugo7 WHERE Sifra_7K = OLD.Kluc; END;
CREATE TRIGGER Matic_KDrugo11_Brisi INSTEAD OF DELETE ON Matic_KDrugo11 BEGIN DELETE FROM KDrugo11 WHERE Sifra_11K = OLD.Kluc; END;
CREATE TRIGGER Matic_KDrugo12_Brisi INSTEAD OF DELETE ON Matic_KDrugo12 BEGIN DELETE FROM KDrugo12 WHERE Sifra_12K = OLD.Kluc; END;
CREATE TRIGGER Matic_Patnici_Brisi INSTEAD OF DELETE ON Matic_Patnici BEGIN DELETE FROM Patnici WHERE Sifra_Pat = OLD.Kluc; END;
CREATE TRIGGER Matic_Divizii_Brisi INSTEAD OF DELETE ON Matic_Divizii BEGIN DELETE FROM Divizii WHERE Sifra_Div = OLD.Kluc; END;
CREATE TRIGGER Matic_Podgrupi_Brisi INSTEAD OF DELETE ON Matic_Podgrupi BEGIN DELETE FROM Podgrupi WHERE Sifra_Podg = OLD.Kluc; END;

-- The lookup lists (frmMatic, opened from the icon beside a code field) per table: title, the
-- SELECT of the list's columns (sOpen; for KATART the list's TOP 1000 form), the code and name
-- columns a typed filter and the order use (KIIME up to its comma, CIIME), a column prefix.
CREATE TABLE SITE1SIF (KIME NVARCHAR(30) PRIMARY KEY COLLATE NOCASE, CIME, sOpen, prefix, CIIME, KIIME, KOD);

-- unv: orders being split (a-podelnar, ObrPodelNar: sp_StaviVoProcesPodelbaNar takes the order while
-- its screen holds it, sp_OslobodiProcesPodelbaNar lets it go), with who took it and when.
CREATE TABLE NarVoPodelba (NarID INT PRIMARY KEY, Sifra_Oper NVARCHAR(30), Vreme DATETIME);
-- unv: the confirmation (of conformity) and warranty numbers a vehicle statement was printed with,
-- per article and serial (chassis) number (UnvForsSer: sp_daj_potvrda_art_ser, sp_set_potvrda_art_ser).
CREATE TABLE PotvrdaArtSer (Sifra_Art NVARCHAR(20) COLLATE NOCASE, KontrSer NVARCHAR(30) COLLATE NOCASE,
    PotvrdaBr NVARCHAR(20), GarancBr NVARCHAR(30), PRIMARY KEY (Sifra_Art, KontrSer));
-- izvfin: the general ledger's lines (the ledger cards, the trial balance and the journal reviews,
-- IzvNal): each posting of GStav with its own amounts, or, for a summary posting linked to client
-- documents (AvtVrski), one line per linked document with the document's amounts, client, number,
-- date, currency and division; with the account's synthetic account.
CREATE VIEW GKStav AS
SELECT g.GStID, g.Sifra_Nal, g.Broj_Nal, g.Datum_Nal, COALESCE(a.Datum_Dok, g.Datum_Dok) AS Datum_Dok,
       COALESCE(g.Sifra_OE, a.Sifra_OE) AS Sifra_OE, g.Kto_Anal, COALESCE(n.Kto_Sint, substr(g.Kto_Anal, 1, 3)) AS Kto_Sint,
       g.RbrNalog, COALESCE(NULLIF(g.Opis, ''), a.Opis, '') AS Opis, COALESCE(NULLIF(g.Opis2, ''), a.BrojDok, '') AS Opis2,
       a.Sifra_Kup, a.Sifra_Dok, a.Broj_Dok, a.BrojDok,
       CASE WHEN v.GStID IS NULL THEN g.Dolzi ELSE v.Dolzi END AS Dolzi,
       CASE WHEN v.GStID IS NULL THEN g.Pobaruva ELSE v.Pobaruva END AS Pobaruva,
       CASE WHEN v.GStID IS NULL THEN g.Dev_Dolzi ELSE COALESCE(a.Dev_Dolzi, v.Dev_Dolzi) END AS Dev_Dolzi,
       CASE WHEN v.GStID IS NULL THEN g.Dev_Pobaruva ELSE COALESCE(a.Dev_Pobaruva, v.Dev_Pobaruva) END AS Dev_Pobaruva,
       COALESCE(NULLIF(g.KojaVal, ''), a.KojaVal, '') AS KojaVal, COALESCE(g.Sifra_Div, a.Sifra_Div) AS Sifra_Div, g.Sts_Kniz
FROM GStav g
LEFT JOIN AvtVrski v ON v.GStID = g.GStID
LEFT JOIN ANFINDOK a ON a.AnID = v.AnID
LEFT JOIN Anal n ON n.Kto_Anal = g.Kto_Anal;

-- izvfin: the card holders' deposits (BazaKartDepoz, MaskKartDepoz a-kartdepoz; the deposits'
-- report a-izvdepoz, sp_IzvKartDepoz): per deposit its number, the client and the holder, the date,
-- the amount received and the amount returned.
CREATE TABLE KartDepoz (
    Broj_Depoz INT PRIMARY KEY, Sifra_Kup NVARCHAR(10), Sifra_Kor NVARCHAR(20), Datum DATETIME,
    Primen_Izn DECIMAL(18,2) DEFAULT 0, Vraten_Izn DECIMAL(18,2) DEFAULT 0
);
-- bazalz: the clothing code tables of the article (a-stilovi styles, a-velicini-t sizes,
-- a-def-serii-t size scales with their ordered sizes) and the article's model, loyalty-term and
-- contract-kind tables (a-tarmodel, a-verntraenje, a-viddog); records read through Matic_<T>,
-- deleted through its trigger, looked up through lkp_<T>.
CREATE TABLE Stil (Sifra_Stil NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, ImeStil NVARCHAR(50));
CREATE TABLE Velicina (Sifra_Velic INT PRIMARY KEY, ImeVelic NVARCHAR(30), SkrImeVelic NVARCHAR(10), OpcStandard NVARCHAR(15));
CREATE TABLE VelicSkala (Sifra_VelSkala NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, Ime_VelSkala NVARCHAR(30));
CREATE TABLE VelicSkalaStav (Sifra_VelSkala NVARCHAR(10) COLLATE NOCASE, RbrVoSkala INT, Sifra_Velic INT, PRIMARY KEY (Sifra_VelSkala, RbrVoSkala));
CREATE TABLE TarModel (Sifra_TarModel NVARCHAR(20) PRIMARY KEY COLLATE NOCASE, Ime_TarModel NVARCHAR(30));
CREATE TABLE VernTraenje (Sifra_Vernost INT PRIMARY KEY, Ime_Vernost NVARCHAR(30));
CREATE TABLE VidDog (Sifra_VidDog NVARCHAR(20) PRIMARY KEY COLLATE NOCASE, Ime_VidDog NVARCHAR(30));
CREATE VIEW Matic_Velicina AS SELECT *, Sifra_Velic AS Kluc FROM Velicina;
CREATE VIEW Matic_TarModel AS SELECT *, Sifra_TarModel AS Kluc FROM TarModel;
CREATE VIEW Matic_VernTraenje AS SELECT *, Sifra_Vernost AS Kluc FROM VernTraenje;
CREATE VIEW Matic_VidDog AS SELECT *, Sifra_VidDog AS Kluc FROM VidDog;
CREATE TRIGGER Matic_Velicina_Brisi INSTEAD OF DELETE ON Matic_Velicina BEGIN DELETE FROM Velicina WHERE Sifra_Velic = OLD.Kluc; END;
CREATE TRIGGER Matic_TarModel_Brisi INSTEAD OF DELETE ON Matic_TarModel BEGIN DELETE FROM TarModel WHERE Sifra_TarModel = OLD.Kluc; END;
CREATE TRIGGER Matic_VernTraenje_Brisi INSTEAD OF DELETE ON Matic_VernTraenje BEGIN DELETE FROM VernTraenje WHERE Sifra_Vernost = OLD.Kluc; END;
CREATE TRIGGER Matic_VidDog_Brisi INSTEAD OF DELETE ON Matic_VidDog BEGIN DELETE FROM VidDog WHERE Sifra_VidDog = OLD.Kluc; END;
CREATE VIEW lkp_Stil AS SELECT Sifra_Stil AS Sifra, ImeStil AS Ime, '' AS Ime2 FROM Stil;
CREATE VIEW lkp_Velicina AS SELECT Sifra_Velic AS Sifra, ImeVelic AS Ime, SkrImeVelic AS Ime2 FROM Velicina;
CREATE VIEW lkp_VelicSkala AS SELECT Sifra_VelSkala AS Sifra, Ime_VelSkala AS Ime, '' AS Ime2 FROM VelicSkala;
CREATE VIEW lkp_TarModel AS SELECT Sifra_TarModel AS Sifra, Ime_TarModel AS Ime, '' AS Ime2 FROM TarModel;
CREATE VIEW lkp_VernTraenje AS SELECT Sifra_Vernost AS Sifra, Ime_Vernost AS Ime, '' AS Ime2 FROM VernTraenje;
CREATE VIEW lkp_VidDog AS SELECT Sifra_VidDog AS Sifra, Ime_VidDog AS Ime, '' AS Ime2 FROM VidDog;
-- bazalz: the daily production plan of a unit (a-planproizdn, BazaPlanProizDn): per day, shift and
-- article the quantity planned.
CREATE TABLE PlanProizDn (Sifra_Oe INT, Datum_Pl DATE, Sifra_Smena NVARCHAR(2) COLLATE NOCASE, Sifra_Art NVARCHAR(20) COLLATE NOCASE, Kolicina DECIMAL(18,4));
-- bazalz: the characteristics typed for the items of a record of processing (a-zprerab, F11 with
-- PosebniMaski Selviria; BazaZapPrerab.bStaRabNKarakt), per work order.
CREATE TABLE StaRabNKarakt (RabNalId INT, Sifra_Art NVARCHAR(20) COLLATE NOCASE, Sifra_Karakt INT, DVredn_Karakt DECIMAL(18,4),
    CVredn_Karakt NVARCHAR(50), KontrSer NVARCHAR(40), TokenKontr NVARCHAR(40));
-- bazalz: the labour hours of a work order (Konfig zemjod: the service work order's hours panel,
-- BazaRabN.RabCasoviStavki): worker, day, operation, hours and price of an hour.
CREATE TABLE RabNalIzrab (RabNalID INT, Sifra_Rab INT, Datum DATETIME, Operacija NVARCHAR(50), RabCasovi DECIMAL(18,4), CenaCas DECIMAL(18,4));
-- obr: the log of article code changes (a-prom-artsif, ObrPromSifArt: SP_promeni_sifra_artikal logs a
-- change made, sp_ZacuvajPromKatSifra an attempt refused): old and new code, when, who, done or not.
CREATE TABLE PromKatSifra (Sifra_Art_Star NVARCHAR(20) COLLATE NOCASE, Sifra_Art_Nov NVARCHAR(20) COLLATE NOCASE,
    Datum DATETIME, Korisnik NVARCHAR(50), Uspesno NVARCHAR(1));

-- obr: what waits to go to a unit's registers (a-promcen with "APT5" ticked, ObrPromCena.SmeniCenaVoAPT5:
-- rk_Podatoci_Za_Prenos_EdenArt writes one article's row for the register service to pick up).
CREATE TABLE PodatociZaPrenos (Sifra_OE INT, Sifra_Art NVARCHAR(20) COLLATE NOCASE, ImeArt NVARCHAR(100), EdMera NVARCHAR(10),
    Sifra_Tar NVARCHAR(3), Cena DECIMAL DEFAULT 0, Datum DATETIME, PRIMARY KEY (Sifra_OE, Sifra_Art));

-- obr: orders split off another (a-podelnar, ObrPodelNar: sp_ZacuvajNarPodnar; sp_DaliPodelenaNar reads
-- it): the original order, the new sub-order, the order it was split from, the kind ('P' split, 'D'
-- supplement, 'F' return), whether it wants a material document, and whether the link is active.
CREATE TABLE NarPodnar (NarID_Orig INT, NarID_PodNar INT, NarID_OdKoja INT, TipPodNar NVARCHAR(1), DaliMat NVARCHAR(1),
    Aktiven NVARCHAR(1) DEFAULT 'D');

-- obr: the automatic postings' links as the program reads them when it reopens a posted document
-- (a-otvkniz with Konfig daliavtkont 'D', ObrOtvKniz: FAvtVrski by DokrID or DokrZbID, and
-- sp_PodigniFAvtVrski_AnID by AnID): the stand-in keeps them in AvtVrski (seed/30-finansii.sql).
CREATE VIEW FAvtVrski AS SELECT * FROM AvtVrski;

-- obr: the loyalty points of a document (the Margento terminal, ObrMargento from the document screen's
-- "Margento" button, Konfig.xml DaliMargento D): whether its points were used (sp_zapisiIskorDokrMargento).
CREATE TABLE MargentoDokr (DokrID INT PRIMARY KEY, Iskoristena NVARCHAR(1) DEFAULT 'N');
-- izvkomerc: the groups of clients' trading objects (a-kobjekt's button of the groups, Konfig PrikgrKup:
-- sp_Pregled_GrKup_OdObj lists them, sp_ZacuvajSGrKupObj / sp_BrisiObjektOdGrKup add and take out an
-- object of a group of clients, GrKup); a client's own membership is SGrKup.
CREATE TABLE SGrKupObj (Sif_GrKup NVARCHAR(6) COLLATE NOCASE, Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Sifra_Obj INT);
-- izvkomerc: the groups of articles (BazaGrArt: Sif_GrArt, ImeGrArt, Aktivna) and their articles (SGrArt);
-- a-katart's button of the groups lists them for an article (sp_Pregled_GrArt_OdArtikal) and F8 in that
-- grid adds and takes out the article (sp_ZacuvajSGrArt, sp_BrisiArtikalOdGrArt).
CREATE TABLE GrArt (Sif_GrArt NVARCHAR(6) PRIMARY KEY COLLATE NOCASE, ImeGrArt NVARCHAR(60), Aktivna NVARCHAR(1));
CREATE TABLE SGrArt (Sif_GrArt NVARCHAR(6) COLLATE NOCASE, Sifra_Art NVARCHAR(20) COLLATE NOCASE);
-- bazaak: serial numbers of the articles kept by serial number (KatArt RokKontrDali 'S'; Konfig
-- matdoksoserbr D, a-matdok: SrvKatSerKlas, BazaKatSerKlas): one row per article and control
-- serial number (KontrSer, "CD-<article>-00001"), with the chassis number (KontrSerExt), another
-- number, a description, the year made, the colour (a Drugo3 code, Sifra_3), mass and power.
-- The document's warehouse items (MagStavr, SpecOzn) say where each one is.
CREATE TABLE KatSerKlas (Sifra_Art NVARCHAR(20) COLLATE NOCASE, KontrSer NVARCHAR(30) COLLATE NOCASE,
    KontrSerExt NVARCHAR(30) COLLATE NOCASE, AltKontrSer NVARCHAR(30), Opis NVARCHAR(100), GodProiz INT,
    Sifra_3 INT, Masa_Kgr DECIMAL(18,3) DEFAULT 0, Sila_KW DECIMAL(18,3) DEFAULT 0,
    PRIMARY KEY (Sifra_Art, KontrSer));
-- bazaak: the articles' declarations (Konfig dalideklart D: a-devnar checks the declaration mark
-- typed on an item, BazaDeklArt): per article and mark (Ozn) the declaration's text, package,
-- name, instructions and picture; its marking elements (Oznaka) and the buyers it is for (DeklArtKup).
CREATE TABLE DeklArt (Sifra_Art NVARCHAR(20) COLLATE NOCASE, Ozn NVARCHAR(20) COLLATE NOCASE, DeklTekst NVARCHAR(2000),
    Sifra_KatPak NVARCHAR(10), ImeArt NVARCHAR(100), Upatstvo NVARCHAR(2000), FileTmp BLOB, PRIMARY KEY (Sifra_Art, Ozn));
CREATE TABLE Oznaka (Sifra_Art NVARCHAR(20) COLLATE NOCASE, Ozn NVARCHAR(20) COLLATE NOCASE, Ozn_Elem NVARCHAR(100));
CREATE TABLE DeklArtKup (Sifra_Art NVARCHAR(20) COLLATE NOCASE, Ozn NVARCHAR(20) COLLATE NOCASE, Sifra_Kup NVARCHAR(10) COLLATE NOCASE);
-- bazaak: the kinds of points of sale an article has priority for (Konfig katprior_vidobj D,
-- a-katart's check list of VidProdObj: BazaArtikl).
CREATE TABLE KatPrior_VidObj (Sifra_Art NVARCHAR(20) COLLATE NOCASE, Sifra_VPJ NVARCHAR(10) COLLATE NOCASE);
-- bazaak: the makers' (OEM) numbers of an article (Konfig oemdali D, a-katart's OEM grid: BazaArtikl).
CREATE TABLE KatartOEM (Sifra_Art NVARCHAR(20) COLLATE NOCASE, OEMBroj NVARCHAR(40) COLLATE NOCASE, OpisOEM NVARCHAR(100), RbrOEM INT);
-- bazaak: a client's picture (Konfig slikakompodigni D, a-komint's picture box: BazaKomint).
CREATE TABLE KomSliki (Sifra_Kup NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, SlikaKom BLOB, ImeFile NVARCHAR(260));
-- bazaak: groups of packaging (a-gambal, from a-ambal's left menu: BazaGAmbal; KatAmb.Sifra_GAmb
-- names one), how many packages a group holds.
CREATE TABLE KatGAmb (Sifra_GAmb NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, ImeGAmb NVARCHAR(50), SodrziAmb DECIMAL(18,4) DEFAULT 0);
CREATE VIEW Matic_KatGAmb AS SELECT *, Sifra_GAmb AS Kluc FROM KatGAmb;
CREATE TRIGGER Matic_KatGAmb_Brisi INSTEAD OF DELETE ON Matic_KatGAmb BEGIN DELETE FROM KatGAmb WHERE Sifra_GAmb = OLD.Kluc; END;
CREATE VIEW lkp_KatGAmb AS SELECT Sifra_GAmb AS Sifra, ImeGAmb AS Ime, '' AS Ime2 FROM KatGAmb;
-- bazaak: an import calculation's customs tariff numbers with their two taxes (DevNaim) and the
-- descriptions and amounts under each (DevNaimSt): a-devkalk's tab "m-carb" (BazaDevKalk).
CREATE TABLE DevNaim (Sifra_oe INT, Sifra_Dok NVARCHAR(10), Broj_Kalk INT, CarBroj NVARCHAR(10) COLLATE NOCASE,
    Danok1 DECIMAL(18,4) DEFAULT 0, Danok2 DECIMAL(18,4) DEFAULT 0);
CREATE TABLE DevNaimSt (Sifra_oe INT, Sifra_Dok NVARCHAR(10), Broj_Kalk INT, CarBroj NVARCHAR(10) COLLATE NOCASE,
    Opis NVARCHAR(100), Iznos DECIMAL(18,4) DEFAULT 0);
-- izvmater: the simplified export declarations (a-vlizl, BazaEvDekl / MaskEvDekl; listed by a-pregvlzil,
-- sp_PreglEvDekl): per year and number the date, time, packages, document text, vehicle, the R/A/W
-- numbers, client, border crossing and the foreign invoice taken over (unit, type, number), and
-- their items per customs tariff number with the net and gross weights, invoice and statistical values.
CREATE TABLE EvDekl (Godina INT, Rbr INT, Datum_Dok DATETIME, Cas NVARCHAR(10), Br_Paketi INT DEFAULT 0,
    BrojDok NVARCHAR(30), Reg_Vozilo NVARCHAR(20), R_Broj NVARCHAR(30), A_Broj NVARCHAR(30),
    Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Gran_Premin NVARCHAR(50), W_Broj NVARCHAR(30), R_Broj_Dop NVARCHAR(30),
    Sifra_Oe NVARCHAR(10), Sifra_Dok NVARCHAR(10), Broj_Dok NVARCHAR(20), PRIMARY KEY (Godina, Rbr));
CREATE TABLE EvDeklSta (Godina INT, Rbr INT, CarBroj NVARCHAR(10) COLLATE NOCASE, NetoTez DECIMAL(18,4) DEFAULT 0,
    BrutoTez DECIMAL(18,4) DEFAULT 0, FaktVred DECIMAL(18,4) DEFAULT 0, StatVred DECIMAL(18,4) DEFAULT 0);
-- izvmater2: a document's undelivered order lines (sp_ZacuvajStaNeReal's parameters: the document,
-- its order, the article, ordered and delivered quantity, name, active flag), which the printed
-- invoice lists with Konfig DaliNeispArt D (sp_NeisporArt_PoDokrID).
CREATE TABLE StaNeReal (DokrId INT, NarId INT, Sifra_art NVARCHAR(20) COLLATE NOCASE, Kolic_Nar DECIMAL(18,4),
    Kolic_Real DECIMAL(18,4), Opis NVARCHAR(100), AktNeakt NVARCHAR(1));
-- bazaak: an article's size scale and whether its sizes and colours are forced (Konfig daliboivel D,
-- a-katart's fields m-velicskala and m-dalivelicboja: BazaArtikl).
CREATE TABLE KatVelicBoja (Sifra_Art NVARCHAR(20) PRIMARY KEY COLLATE NOCASE, Sifra_VelSkala NVARCHAR(10) COLLATE NOCASE,
    ForsVelic NVARCHAR(1), ForsBoi NVARCHAR(1));
-- bazaak: the registers' catalogue (Konfig odmavoarkakat D: a-katart puts an article there as soon
-- as it is saved, rk_Polni_ArkaKat): the article's name, unit, tariff, price and barcode as KatArt has them.
CREATE TABLE ArkaKat (Sifra_Art NVARCHAR(20) PRIMARY KEY COLLATE NOCASE, ImeArt NVARCHAR(100), EdMera NVARCHAR(10),
    Sifra_Tar NVARCHAR(3), Cena DECIMAL(18,4) DEFAULT 0, Nom NVARCHAR(50), Datum DATETIME);
-- bazaak: the colours of clothing articles (Konfig daliboivel D: the colour columns of the items of
-- a-devfri and a-devkalk, TugaSifra "Boja"; a lot "article colour:size" names one), as BazaBoja keeps them.
CREATE TABLE Boja (Sifra_Boja INT PRIMARY KEY, ImeBoja NVARCHAR(30), SkrImeBoja NVARCHAR(10), OpcStandard NVARCHAR(15));
CREATE VIEW lkp_Boja AS SELECT Sifra_Boja AS Sifra, ImeBoja AS Ime, '' AS Ime2 FROM Boja;

-- obr: the import definitions of the document screens' import button (Konfig Import_Dok 'D' in a-matdok,
-- import_nar 'D' in the foreign calculation; ObrImpTxtKalk, import "nargen": sp_podigni_importDef). Per
-- import and sheet range (Sheet "1", "2-4" or "2-K" for sheet 2 on; the first in the order Rbr that
-- matches a sheet counts): the header lines to skip, how many blank rows end the sheet, the field whose
-- blank cell makes a row blank, whether a text file is tab-delimited, and the command (%1 = the import's
-- token) that gives the imported rows back to the screen. The program has no screen to enter them.
CREATE TABLE ImportDef (ImeImp NVARCHAR(20) COLLATE NOCASE, Sheet NVARCHAR(10) COLLATE NOCASE, Rbr INT, NaslovLinii_Skokni INT DEFAULT 0,
    PrazniLinii_E_Kraj INT DEFAULT 1, Pole_Neprazno NVARCHAR(30), DaliTabDel NVARCHAR(1) DEFAULT 'N', VratiSoKomanda NVARCHAR(2000),
    PRIMARY KEY (ImeImp, Sheet));
-- obr: the fields of an import definition in their order Rbr (the n of the value's Pole<n>C/N/D): the
-- name, the Excel column (RbrPole) or a text line's first and last character, the kind (C text, N number,
-- D date), the date's pattern and the decimal sign ('Z' a comma).
CREATE TABLE ImportDefPole (ImeImp NVARCHAR(20) COLLATE NOCASE, Sheet NVARCHAR(10) COLLATE NOCASE, Rbr INT, ImePole NVARCHAR(30),
    RbrPole INT, TipPole NVARCHAR(1), PocIndex INT, KrIndex INT, FormatDatum NVARCHAR(20), FormatDec NVARCHAR(1),
    PRIMARY KEY (ImeImp, Sheet, Rbr));
-- obr: the imported rows (sp_import_vrednosti): import, token of the run (one per sheet), row number,
-- the file's name, when, the sheet, whether the row was read and what failed, and the values by field.
CREATE TABLE ImportVrednosti (ImeImp NVARCHAR(20) COLLATE NOCASE, TokenStamp BIGINT, TokenMaster BIGINT, RbrZapis INT,
    Ext_Vrska NVARCHAR(255) COLLATE NOCASE, Datum_Vnes DATETIME, SheetIme NVARCHAR(50), SheetIndex INT, DaliUspeh NVARCHAR(1),
    OpisGreska NVARCHAR(1000),
    Pole1C NVARCHAR(255), Pole2C NVARCHAR(255), Pole3C NVARCHAR(255), Pole4C NVARCHAR(255), Pole5C NVARCHAR(255),
    Pole6C NVARCHAR(255), Pole7C NVARCHAR(255), Pole8C NVARCHAR(255), Pole9C NVARCHAR(255), Pole10C NVARCHAR(255),
    Pole11C NVARCHAR(255), Pole12C NVARCHAR(255), Pole13C NVARCHAR(255), Pole14C NVARCHAR(255), Pole15C NVARCHAR(255),
    Pole16C NVARCHAR(255), Pole17C NVARCHAR(255), Pole18C NVARCHAR(255), Pole19C NVARCHAR(255), Pole20C NVARCHAR(255),
    Pole1N DECIMAL(18,6), Pole2N DECIMAL(18,6), Pole3N DECIMAL(18,6), Pole4N DECIMAL(18,6), Pole5N DECIMAL(18,6),
    Pole6N DECIMAL(18,6), Pole7N DECIMAL(18,6), Pole8N DECIMAL(18,6), Pole9N DECIMAL(18,6), Pole10N DECIMAL(18,6),
    Pole11N DECIMAL(18,6), Pole12N DECIMAL(18,6), Pole13N DECIMAL(18,6), Pole14N DECIMAL(18,6), Pole15N DECIMAL(18,6),
    Pole16N DECIMAL(18,6), Pole17N DECIMAL(18,6), Pole18N DECIMAL(18,6), Pole19N DECIMAL(18,6), Pole20N DECIMAL(18,6),
    Pole1D DATETIME, Pole2D DATETIME, Pole3D DATETIME, Pole4D DATETIME, Pole5D DATETIME,
    Pole6D DATETIME, Pole7D DATETIME, Pole8D DATETIME, Pole9D DATETIME, Pole10D DATETIME,
    Pole11D DATETIME, Pole12D DATETIME, Pole13D DATETIME, Pole14D DATETIME, Pole15D DATETIME,
    Pole16D DATETIME, Pole17D DATETIME, Pole18D DATETIME, Pole19D DATETIME, Pole20D DATETIME);
-- bazalz: the promotional (and group) sales price lists of a-sm-cenartprod (BazaTenokSmCenProdGrupen,
-- the "otv-akc-cen" tab): name, validity, kind R/A and activity; the articles' prices of a list are
-- the SmCenArtProd rows with its SmCenArtProdGrupenID.
CREATE TABLE SMCenProdGrupen (SmCenArtProdGrupenID INTEGER PRIMARY KEY AUTOINCREMENT, SmCenProdAkc_Ime NVARCHAR(60),
    Vazi_Od DATETIME, Vazi_Do DATETIME, TipRedAkc NCHAR(1), SmCenArtProdAktiven NCHAR(1));
-- bazalz: the serial codes of labels made for a document's items (Konfig SerBrVoMagStavr, the
-- labels' dialog of a-pecetik_serbr, BazaLotSer): code, article, position in its set and set size;
-- the document's warehouse items (MagStavr) carry the same code in SpecOzn.
CREATE TABLE LotSer (SpecOzn NVARCHAR(40) COLLATE NOCASE, Sifra_Art NVARCHAR(20) COLLATE NOCASE, TugaOzn NVARCHAR(40),
    RbrVoSet INT, Tip_Set INT, KolkuVoSet INT, Status_Spec NVARCHAR(10));
-- bazalz: the promotion packages (sets) sold on an issued document (a-matdok with Konfig
-- akciiprodtab: BazaDokr.bStavAkciiProd), how many of each; its rows hold the sets' articles.
CREATE TABLE AkciiProd (DokrID INT, Sifra_Art_Paket NVARCHAR(20) COLLATE NOCASE, Kolic DECIMAL(18,4));
-- bazaak2: the serial numbers of a document's items (Konfig sorandbrstavr D; BazaDokr:
-- sp_ZacuvajBrStavrArt / sp_PodigniBrStavrSite / sp_BrisiBrStavr).
CREATE TABLE BrStavr (DokrId INT, Sifra_Art NVARCHAR(20) COLLATE NOCASE, SeriskiBr NVARCHAR(50));
-- bazaak2: the production records of a receipt from production (rolls, weights, times; BazaDokRabNal:
-- SP_PodigniEvProizvod reads them with the document, sp_BrisiEvProizvod / sp_ZacuvajEvProizvod write
-- them again on a change).
CREATE TABLE EvProizvod (DokrId INT, Sifra_Art NVARCHAR(20) COLLATE NOCASE, Kolic DECIMAL(18,4), KontrSer NVARCHAR(50),
    Kolku_Edinici DECIMAL(18,4), Tezina_Bruto DECIMAL(18,4), Tezina_Dara DECIMAL(18,4), Tezina_Neto DECIMAL(18,4),
    Sirina_Proiz DECIMAL(18,4), Dolzina_Proiz INT, Precnik_Proiz DECIMAL(18,4), Precnik_Amb DECIMAL(18,4), Broj_Prekini INT,
    Sifra_Boja NVARCHAR(10), Vreme_Pocetok DATETIME, Vreme_Kraj DATETIME);
-- unv2: an article's kind for spreading the quantity discount over a document (SP_DajKolicRabTip:
-- K an article of the quantity discount, B one barred from it); quantity-dependent prices
-- (a-matdok with Konfig kolicuslceni: sp_DajKolicUslCeniArt, sp_DajKolicUslCena), for one client
-- or for all (Sifra_Kup NULL), from quantity OdKolic on, in force from Datum_Od to Datum_Do.
CREATE TABLE KolicRabTip (Sifra_Art NVARCHAR(20) PRIMARY KEY COLLATE NOCASE, KolicRabTip NVARCHAR(1));
CREATE TABLE KolicUslCeni (Sifra_Art NVARCHAR(20) COLLATE NOCASE, Sifra_Kup NVARCHAR(10), OdKolic DECIMAL(18,4),
    Cena DECIMAL(18,4), Datum_Od DATETIME, Datum_Do DATETIME);
-- unv2: the texts an invoice to a client prints at its foot (sp_DajSpecTextPoKom, Konfig
-- spectextpokom D) and the excise rate in force from a date (sp_DajStapkaAkciza).
CREATE TABLE SpecTextPoKom (Sifra_Kup NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, TextDolu2 NVARCHAR(1000), TextDolu3 NVARCHAR(1000));
CREATE TABLE StapkaAkciza (Datum_Od DATETIME, StapkaAkciza DECIMAL(18,4));
-- unv2: the locations whose part of an order a transfer already took over (SP_ZacuvajNarRealLok,
-- SP_PodigniNarRealLok: a-matdok's "from order" with Konfig narpolokac D).
CREATE TABLE NarRealLok (NarID INT, Lokacija NVARCHAR(20) COLLATE NOCASE, Vreme DATETIME, PRIMARY KEY (NarID, Lokacija));
-- baza3: the financial keys (a-gknal with Konfig finizvsys D; NorrelorGstFinKluc looks their names
-- up: BazaFKluc) with their lines, and the keys a journal's posting on an account of class 4 or 7
-- is spread by (BazaTenokGstFinKluc: one row a line of the posting's key text).
CREATE TABLE FKluc (Sifra_Kluc INT PRIMARY KEY, ImeKluc NVARCHAR(100), Kto_Anal NVARCHAR(10) COLLATE NOCASE,
    DPKluc NVARCHAR(1));
CREATE TABLE FKlucDet (Sifra_Kluc INT, Rbr INT, Tip_Podatok NVARCHAR(10), Sifra_Podatok NVARCHAR(20) COLLATE NOCASE,
    Procent_Kluc DECIMAL(18,4) DEFAULT 0, ZabelKluc NVARCHAR(100));
CREATE TABLE GstFinKluc (GstID INT, RbrStavka INT, Sifra_Kluc INT, Iznos DECIMAL(18,2) DEFAULT 0,
    Tip_Podatok NVARCHAR(10), Sifra_Podatok NVARCHAR(20) COLLATE NOCASE, ProcentKluc DECIMAL(18,4) DEFAULT 0,
    ZabelKluc NVARCHAR(100), Sifra_Kl_Sleden INT, Iskluci NVARCHAR(1), PRIMARY KEY (GstID, RbrStavka));
-- baza3: the cost lines of a customs document (a-devkalk's tab "m-cardok", TipDevKalk C: BazaFinDok's
-- bStavkiCar), their description and amount, by the document's AnID.
CREATE TABLE DevCar (AnId INT, Rbr INTEGER PRIMARY KEY AUTOINCREMENT, Opis NVARCHAR(100), Iznos DECIMAL(18,2) DEFAULT 0);

-- obr2: the entries' numbers in a unit's trade book (a-trg_kniga_disk's "form numbers",
-- sp_ZapisiBroeviNaDok), one row a document of the book.
CREATE TABLE TrgKnigaBroevi (Sifra_OE INT, Sifra_Dok NVARCHAR(10), Broj_Dok INT, Datum DATE, RBr INT, Knigata_OE INT,
    PRIMARY KEY (Knigata_OE, Sifra_OE, Sifra_Dok, Broj_Dok));
-- obr2: the register codes (PLU) the Flink_ME fiscal driver gives an article under a name (ArkaFisk,
-- rk_DajKod_ArkaFisk), and the per-document report settings of Konfig propty (ProPTY, sp_podigni_propty:
-- kind FAKT or DET_PREGL, the document type, the settings cProPTY, c2ProPTY, c3ProPTY).
CREATE TABLE ArkaFisk (Sifra_Art NVARCHAR(20) COLLATE NOCASE, ImeArt NVARCHAR(100), Plu_Sifra NVARCHAR(20), Plu_Ime NVARCHAR(100),
    PRIMARY KEY (Sifra_Art, ImeArt));
CREATE TABLE ProPTY (ProPTY NVARCHAR(20), Sifra_Oe INT, Sifra_Dok INT, cProPTY NVARCHAR(50), c2ProPTY NVARCHAR(50), c3ProPTY NVARCHAR(50));
-- obr2: which site keeps which documents (KonfNasObjDok, sp_NajdiKonfNasObjDok: a table's documents by
-- unit, type and sender, 0 or NULL meaning any) and each site's general settings (KonfNasObjOpst,
-- SP_PodigniKonfNasObjOpst: moze_glk 'D' lets the site post to the general ledger), for Konfig ImeOvojObj.
CREATE TABLE KonfNasObjDok (Tabela NVARCHAR(30), Sifra_oe INT, Sifra_dok INT, Sifra_prim INT, Izvor NVARCHAR(30),
    Azur_Izvor NCHAR(1), Azur_Drug NCHAR(1), Sinhr_Bris NCHAR(1), PrenosVoObj NVARCHAR(10), Vleci NCHAR(1), Turni NCHAR(1), Vo_Sifra_Dok INT);
CREATE TABLE KonfNasObjOpst (Izvor NVARCHAR(30) PRIMARY KEY COLLATE NOCASE, moze_glk NCHAR(1));
-- obr2: the commercial terms by sales channel and division of articles or of clients (Konfig
-- Komerc_Usl_Tip PODELART_KANAL; SP_PodigniPodelArtKomUsl, sp_EdnaPodelArtKomUsl, sp_EdnaPodelArtKomUslKup):
-- the default and highest discount and the price.
CREATE TABLE PodelArtKomUsl (Sifra_Kanal INT, Sifra_Kup NVARCHAR(10) COLLATE NOCASE, PodelKupKomerc NVARCHAR(10) COLLATE NOCASE,
    Sifra_Art NVARCHAR(20) COLLATE NOCASE, PodelArtKomerc NVARCHAR(10) COLLATE NOCASE, UcesDef DECIMAL(9,4), UcesMax DECIMAL(9,4), Cena DECIMAL(18,4));
-- obr2: an article's sub-codes by colour and size (KatPodSifra, sp_NajdiArtOdKatPodSifra: with Konfig
-- daliboivel 'D' a scanned code finds its article, colour and size); Nom is the sub-code's barcode.
CREATE TABLE KatPodSifra (Sifra_Art NVARCHAR(20) COLLATE NOCASE, Sifra_PodSif_Art NVARCHAR(20) COLLATE NOCASE, Sifra_Boja INT, Sifra_Velic INT,
    Nom NVARCHAR(30) COLLATE NOCASE);
-- obr2: the log of e-mails the program sent (EMail, sp_ZacuvajEMail: a-email's PodgEMail and the report
-- window's "mail", IBMail after each message went).
CREATE TABLE EMail (EMailID INTEGER PRIMARY KEY AUTOINCREMENT, Sifra NVARCHAR(20), Opis NVARCHAR(100), EMail_Od NVARCHAR(200),
    EMail_Za NVARCHAR(1000), Cc NVARCHAR(1000), Bcc NVARCHAR(1000), Subject NVARCHAR(500), Body NVARCHAR(4000), Attachment NVARCHAR(1000),
    Datum DATETIME, Sifra_Oper NVARCHAR(50));
-- obr2: the pallets' SSCC marks given out (SSCC, sp_ZacuvajSSCC: the warehouse items of a-magstavr and the
-- work orders' documents with Konfig dalisscc, a-sscc_gen's generated marks) and whether one is used.
CREATE TABLE SSCC (SSCC_Oznaka NVARCHAR(40) PRIMARY KEY COLLATE NOCASE, Upotreben NVARCHAR(1), Datum DATETIME, Sifra_Oper NVARCHAR(50));
-- The pallet field's lookup (SP_lkpSleden_SSCC: a-mag_sost's pallet) reads a mark by itself.
CREATE VIEW lkp_SSCC AS SELECT SSCC_Oznaka AS Sifra, SSCC_Oznaka AS Ime, '' AS Ime2 FROM SSCC;
-- baza5: a work order's lines by colour and size (Konfig daliboivel D: a-otv-rabnal's grid keeps one line
-- per article, colour and size; BazaRabN saves them beside the order's items, StaRabNal, by the SRNID of
-- the article's first item).
CREATE TABLE StaRabNalPelveLin (RabNalID INT, SRNID INT, Sifra_Boja INT, Sifra_Velic INT, Kolic DECIMAL(18,4) DEFAULT 0,
    RbrPL INTEGER PRIMARY KEY AUTOINCREMENT);
-- baza4: a-zprerab's own store of processing records when Konfig rabnal_gen_zap is D (BazaZapPrerab in
-- Zap mode: SP_ZacuvajRabNal_Zap, SP_PodigniRabNal_Zap, SP_IzmeniRabNal_Zap, SP_BrisiRabNal_Zap,
-- sp_DajMaxBrDokZP_Zap); their documents belong to the general work order picked on opening.
CREATE TABLE RabNal_Zap (RabNalID INTEGER PRIMARY KEY AUTOINCREMENT, Sifra_oeRab INT, Broj_RabN INT,
    Datum_Otv DATETIME, Datum_Zatv DATETIME, Datum_Dog DATETIME, Datum_Rok DATETIME, Opis NVARCHAR(100),
    Alt_BrojRN NVARCHAR(30), Dogovor NVARCHAR(50), Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Zabel NVARCHAR(200),
    Sifra_OePrim INT, Pomosen NVARCHAR(1), BrGotovi INT, Sema_Fix INT, Sema_Surov_Gotov NVARCHAR(1), Lot NVARCHAR(30));
-- baza4: the articles on a pallet (SSCC mark): per mark and row the article, lot, expiry and
-- quantity (BazaMagStavr/BazaDokRabNal with Konfig dalisscc, dalissccedenartpriem,
-- dalissccpovekeartpriem: sp_ZacuvajSSCC_Artikli, sp_IzmeniSSCC_Artikli, sp_BrisiSSCC_Artikli).
CREATE TABLE SSCC_Artikli (SSCC_Oznaka NVARCHAR(40) COLLATE NOCASE, Rbr INT, GTIN NVARCHAR(20), Sifra_Art NVARCHAR(20) COLLATE NOCASE,
    LotBr NVARCHAR(30), RokRed NVARCHAR(10), Kolic DECIMAL(18,4));
-- izv4: the parallel companies whose databases the reports can combine (sp_PodigniFirParal, the
-- "Paralelni firmi" lists of a-kartanal, a-kartsint, a-brutobilans, a-tekzal and the others).
CREATE TABLE FirParal (Rbr INT, ImeBaza NVARCHAR(50) COLLATE NOCASE, ImeFirma NVARCHAR(100), DaliKup NVARCHAR(1),
    DaliArt NVARCHAR(1), DaliArtCeni NVARCHAR(1), DaliAnal NVARCHAR(1), DaliPodelKup NVARCHAR(1),
    Sifra_Kup_Za_Izlezna_Faktura NVARCHAR(10), Sifra_Kup_Za_Vlezna_Faktura NVARCHAR(10), Sifra_Oe_Za_Vlezna_Faktura INT);
-- unv4: the deposit packaging of a deposit group (KatArt.Sif_Depoz_Amb): the packaging article
-- and its deposit price (SP_PodigniDepozAmb_Site; a-matdok / a-dgen with Konfig DepozAmb_Dali).
CREATE TABLE DepozAmb (Sif_Depoz_Amb NVARCHAR(20) PRIMARY KEY COLLATE NOCASE, Sifra_Art NVARCHAR(20) COLLATE NOCASE,
    Cena_Depoz_Amb DECIMAL(18,4));
-- unv4: the extra parameters of a list's UDF layout (sp_Daj_UDFStavki; a-komint's list with a UDF
-- layout): per layout name the procedure, parameter, its value and type and the report title.
CREATE TABLE UDFStavki (XML NVARCHAR(50) COLLATE NOCASE, Rbr INT, Procedura NVARCHAR(100), Param NVARCHAR(50),
    VrednParam NVARCHAR(100), TipParam NVARCHAR(2), Naslov NVARCHAR(100));
-- unv4: a document type's paper, printer and copies per unit and computer (sp_DajPaperSizeKonfLokPrn;
-- the material documents' print with Konfig PecCustomPaperSize).
CREATE TABLE KonfLokPrn (Sifra_OE INT, Sifra_Dok INT, ImePC NVARCHAR(50) COLLATE NOCASE, PaperName NVARCHAR(50),
    ImePrinter NVARCHAR(100), BrKopii INT, PRIMARY KEY (Sifra_OE, Sifra_Dok, ImePC));
-- unv4: the archived (scanned) files of a document (arh_PodigniArhDok_OdCFMA; the document lists'
-- "archived document" with Konfig ArhivaSoCFMA): per document the file name and its contents.
CREATE TABLE ArhDokCFMA (Sifra_OE INT, Sifra_Dok INT, Broj_Dok INT, Rbr INT, PatekaDoc NVARCHAR(260), SlikaDoc BLOB);
-- baza6: the stocktaking documents at the clients' (per document the client and its object, per
-- article the quantity on the document, the quantity counted and the quantity left there; MaskDokr's
-- take-over with Konfig Prevz_Pecat D: sp_Pecat_Art_Po_PopisDok).
CREATE TABLE PopisDok (Sifra_Oe INT, Sifra_Dok INT, Broj_Dok INT, RbrPopis INT, Datum_Dok DATETIME,
    Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Sifra_Obj INT, Sifra_Art NVARCHAR(20) COLLATE NOCASE,
    Kolic DECIMAL(18,4), Popis DECIMAL(18,4), Ostaveno DECIMAL(18,4));
-- izv5: the bill of material by colour (Konfig daliboivel D: product and its colour, each raw material
-- with its colour, quantity and colour mark; read by Sp_RabNal_SuroviniPoSostavPelveLin; a-sostav-t,
-- which keeps it, opens only from the left menus of screens no menu code reaches).
CREATE TABLE SostavPelveLin (Sifra_Art NVARCHAR(20) COLLATE NOCASE, Sifra_Boja INT, Sifra_Sur NVARCHAR(20) COLLATE NOCASE,
    Sifra_Boja_Sur INT, Kolic DECIMAL(18,4), Oznaka_Boja NVARCHAR(10));
-- izv5: the number of children a unit (a kindergarten) cares for by age, the older and the younger
-- group, from a date on (sp_DajBrojDecaPoVozrast: a requisition's print with Konfig KojaFirma GradSnez).
CREATE TABLE DecaPoVozrast (Sifra_Oe INT, Datum DATETIME, Pogolemi INT, Pomali INT, PRIMARY KEY (Sifra_Oe, Datum));
-- izv5: the loyalty clients a unit's documents are issued to (Konfig VnesKlientVoDokOdOE: a-matdok's client
-- field, Dokr.Sifra_Kor; the points given on a document are its Dokr.AltBroj), with the points each has
-- collected (sp_PreglDokKlient_Sumarno), and their code lookup.
CREATE TABLE Klienti (Sifra_Kor NVARCHAR(10) PRIMARY KEY COLLATE NOCASE, ImeKlient NVARCHAR(50), Poeni DECIMAL(18,2) DEFAULT 0);
CREATE VIEW lkp_Klienti AS SELECT Sifra_Kor AS Sifra, ImeKlient AS Ime, '' AS Ime2 FROM Klienti;
-- baza7: the output a report screen opens on, per menu code and operator (Sifra_Oper NULL: every
-- operator), with Konfig konfpregled D (PodgOpst.PregledKadeFlex: SP_Daj_KadeDefPregl; E preview,
-- G the grid, P the printer).
CREATE TABLE KadeDefPregl (Operacija NVARCHAR(50) COLLATE NOCASE, Sifra_Oper NVARCHAR(50) COLLATE NOCASE, KadeDefPregl NVARCHAR(1));
-- baza7: a client's discounts by division of articles (Tip_Podelba V: Sifra_Podelba a division of
-- Divizii), the client's conditions a document of a unit with OsnUslProd D takes with Konfig
-- podelartzarabat (MaskDokr, BazaUslKolRabKomint: sp_PodigniUslKolRabKomint).
CREATE TABLE UslKolRabKomint (Sifra_Kup NVARCHAR(10) COLLATE NOCASE, Sifra_Podelba NVARCHAR(20) COLLATE NOCASE,
    Tip_Podelba NVARCHAR(1), Rabat DECIMAL(18,4) DEFAULT 0);
-- baza7: the bands of purchase prices and the fixed margin (and participation) each carries
-- (BazaLstPartic; SP_DajIzn_MarzaZaCena: a-matdok's receipt with Konfig fix_marza_fond adds the band's
-- margin to an article's price to give its sale price).
CREATE TABLE LstPartic (Iznos_Od DECIMAL(18,4), Iznos_Do DECIMAL(18,4), Izn_Partic DECIMAL(18,4) DEFAULT 0,
    Izn_Marza DECIMAL(18,4) DEFAULT 0, Preth_Marza DECIMAL(18,4) DEFAULT 0);
-- PodZStoka: the origin, slaughter and cutting data of a lot of livestock (BazaPodZStoka, by ear tag
-- BrMarkica = the lot): read for the GS1 labels of a-magstavr, the work orders and the processing
-- records (Konfig PosebniMaskiFirmaTemp GS1_128, articles with a label type); its own screen
-- (MaskPodZStoka, launcher VnesStoka) is reached by no menu code, so nothing fills it here.
CREATE TABLE PodZStoka (BrMarkica NVARCHAR(30) PRIMARY KEY COLLATE NOCASE, Dat_Izdavanje DATETIME, Dat_Ragjanje DATETIME,
    Pol NVARCHAR(1), Rasa NVARCHAR(20), BrMarkicaMajka NVARCHAR(30), Sifra_KupOdgoj NVARCHAR(10), Sifra_Obj INT,
    BrSertifZdrav NVARCHAR(30), Sifra_KupSertif NVARCHAR(10), Dat_Sertif DATETIME, Dat_Kolenje DATETIME,
    RodenoVo NVARCHAR(50), OdgledanoVo NVARCHAR(50), ZaklanoVo NVARCHAR(50), RasecenoVo NVARCHAR(50),
    Dat_Rasekuv DATETIME, Uvoznik NVARCHAR(100));
-- reach5: the links of an order with the order or document it was made from (BazaTenokSmDokNarVrski;
-- a-profak with Konfig DM5, an order taken over from a pro-forma, sp_SM_ZacuvajDokNarVrski).
CREATE TABLE SM_DokNarVrski (SM_DokNarVrskiID INTEGER PRIMARY KEY AUTOINCREMENT, TipVrska NVARCHAR(20), NarID_Orig INT,
    DokrID_Orig INT, NarID_Real INT, DokrID_Real INT, Realiziran NVARCHAR(1));
