-- Stand-in for SQL Server: procedure SP_ZacuvajArtikl, a new article (BazaArtikl.ParamZaednicki):
-- stores every value it is sent, each in its KatArt column (@AltSifra in alt_sifra; @Popust,
-- always 0, has no column).
INSERT INTO KatArt (
    Sifra_Art, imeart, imeart2, Edmera, Alt_EdMera, alt_ime, alt_ime2, sifra_podg, sifra_div,
    sifra_tar, kto, Cena, Sostojba, smatusl, MKProiz, sifra_drg, Drugo1, Drugo2, Drugo3, Drugo4,
    Drugo5, Drugo6, Drugo7, DaliSurov, Uces, Datum_Cena, Fakturna, Nabavna, dogcena, malcena,
    gotcena, specena, PCena4, PCena5, PCena6, Proc_Marza, Nom, SMin_sost, SMax_sost, SOpt_sost,
    Volumen, lokacija, imabroevi, imakomerc, tezina, PopusMar, kolkudrg, iskluci, alt_sifra,
    SpecRabat, SpecRabatOd, SpecRabatDo, BTezina, Rabat_Dali, SodrziEd, ProcAlk, RokKontrDali,
    Prenesen, Aktiven, CarBroj, Sifra_Amb, Rok_Tra, RokTraDen, ImaPaleta, Sif_Depoz_Amb,
    Sifra_KHier, Kto_Anal, DeklArt, PDA_Ime, Koef, ProcKalo, VoPDA, AvtNar, Sifra_ATC,
    Sifra_TipArtZal, Sifra_LayOutUnit, PrivLabel, KategArt, IzvorNab, SeVodiNaZaliha,
    BlokadaPopust, Sifra_Pat_Man, Sifra_Pat_Ref, TipEtiketa, Sirina, Visina, Dolzina, PodTipUsl,
    MultiFaktorNar, Sifra_Art_Sablon, Datum_Art_Poc, Datum_Art_Kr, Datum_Art_MozeNar_Poc,
    Datum_Art_MozeNar_Kr, StatusArt, Sezonski, Datum_Art_MozePriem_Poc, Datum_Art_MozePriem_Kr,
    broj_presmgrupa, Promotiven, CarProcKata, DenIsporaka, Poteklo, Brivalin, Paket_Dolzina,
    Paket_Sirina, Paket_Visina, Paleta_Dolzina, Paleta_Sirina, Paleta_Visina, Proizvoditel,
    Ambalaza, Grupa_Marza, Grupa_GrOrg, Sifra_Zemja, Tip_Etalon, Kolic_Etalon, DenZaRokIspor
) VALUES (
    @Sifra_Art, @ImeArt, @ImeArt2, @EdMera, @Alt_EdMera, @Alt_Ime, @Alt_Ime2, @Sifra_Podg,
    @Sifra_Div, @Sifra_Tar, @Kto, @Cena, @Sostojba, @SMatUsl, @MKProiz, @Sifra_Drg, @Drugo1,
    @Drugo2, @Drugo3, @Drugo4, @Drugo5, @Drugo6, @Drugo7, @DaliSurov, @Uces, @Datum_cena,
    @Fakturna, @Nabavna, @DogCena, @MalCena, @GotCena, @SpeCena, @PCena4, @PCena5, @PCena6,
    @Proc_Marza, @Nom, @SMin_Sost, @SMax_Sost, @SOpt_Sost, @Volumen, @Lokacija, @ImaBroevi,
    @ImaKomerc, @Tezina, @PopusMar, @KolkuDrg, @Iskluci, @AltSifra, @SpecRabat, @SpecRabatOd,
    @SpecRabatDo, @BTezina, @Rabat_Dali, @SodrziEd, @ProcAlk, @RokKontrDali, @Prenesen, @Aktiven,
    @CarBroj, @Sifra_Amb, @Rok_Tra, @RokTraDen, @ImaPaleta, @Sif_Depoz_Amb, @Sifra_KHier,
    @Kto_Anal, @DeklArt, @PDA_Ime, @Koef, @ProcKalo, @VoPDA, @AvtNar, @Sifra_ATC, @Sifra_TipArtZal,
    @Sifra_LayOutUnit, @PrivLabel, @KategArt, @IzvorNab, @SeVodiNaZaliha, @BlokadaPopust,
    @Sifra_Pat_Man, @Sifra_Pat_Ref, @TipEtiketa, @Sirina, @Visina, @Dolzina, @PodTipUsl,
    @MultiFaktorNar, @Sifra_Art_Sablon, @Datum_Art_Poc, @Datum_Art_Kr, @Datum_Art_MozeNar_Poc,
    @Datum_Art_MozeNar_Kr, @StatusArt, @Sezonski, @Datum_Art_MozePriem_Poc,
    @Datum_Art_MozePriem_Kr, @Broj_PresmGrupa, @Promotiven, @CarProcKata, @DenIsporaka, @Poteklo,
    @Brivalin, @Paket_Dolzina, @Paket_Sirina, @Paket_Visina, @Paleta_Dolzina, @Paleta_Sirina,
    @Paleta_Visina, @Proizvoditel, @Ambalaza, @Grupa_Marza, @Grupa_GrOrg, @Sifra_Zemja,
    @Tip_Etalon, @Kolic_Etalon, @DenZaRokIspor
);
