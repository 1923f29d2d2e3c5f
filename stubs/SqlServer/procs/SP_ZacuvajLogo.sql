-- Stand-in for SQL Server: procedure SP_ZacuvajLogo, the letterhead and print layout of a form
-- type @TipObr for unit @Sifra_OE and document type @Sifra_Dok (0 = any), a new row of Logo under
-- the next LogoID (the printed form finds its picture by it).
INSERT INTO Logo (
    LogoID, TipObr, Sifra_OE, Sifra_Dok, ImeFile, Picture, SirinaLogo, VisinaLogo, LeftLogo, TopLogo, Telefon,
    ImePret, Banka, Mesto, Adresa, Ziro, DDVBroj, EMail, LeftOff, TextDolu1, TextDolu2, TextDolu3,
    SpecFormaTekst, TextDolu4, TextDolu5, TextDolu6, TextDolu7, FontI_ImePret, FontSi_ImePret,
    FontSt_ImePret, FontI_Nsl, FontSi_Nsl, FontSt_Nsl, FontI_EMail, FontSi_EMail, FontSt_EMail,
    FontI_Komint, FontSi_Komint, FontSt_Komint, TopKomint, LeftKomint, SirinaKomint, VisinaKomint,
    FontI_SlTekst, FontSi_SlTekst, FontSt_SlTekst, TopSlTekst, LeftSlTekst, SirinaSlTekst, VisinaSlTekst,
    FontI_Dospeva, FontSi_Dospeva, FontSt_Dospeva, FontI_Dolu1, FontSi_Dolu1, FontSt_Dolu1, FontI_Dolu2,
    FontSi_Dolu2, FontSt_Dolu2, PrikPakuv, PrikKomint, AltImeArt, AltSifArt, DecKolic, DecCena, Kasa,
    IznSoBukvi, LeftDolu4, TopDolu4, LeftDolu5, TopDolu5, LeftDolu6, TopDolu6, LeftDolu7, TopDolu7,
    PatnikDaNe, PrikBarKod, PrikKontrBr, PrikVremePec, PrikTezina, PrikSubPoTarifi, PrikNeispArt, PresmPak,
    MemoGore, VisMemoGore, MemoDolu, VisMemoDolu, DopTekst, LeftDopTxt, TopDopTxt, Podr, PrikAltImeKup,
    PaperSize)
VALUES (
    (SELECT IFNULL(MAX(LogoID), 0) + 1 FROM Logo), @TipObr, @Sifra_OE, @Sifra_Dok, @ImeFile, @Picture, @SirinaLogo, @VisinaLogo, @LeftLogo, @TopLogo,
    @Telefon, @ImePret, @Banka, @Mesto, @Adresa, @Ziro, @DDVBroj, @EMail, @LeftOff, @TextDolu1, @TextDolu2,
    @TextDolu3, @SpecFormaTekst, @TextDolu4, @TextDolu5, @TextDolu6, @TextDolu7, @FontI_ImePret,
    @FontSi_ImePret, @FontSt_ImePret, @FontI_Nsl, @FontSi_Nsl, @FontSt_Nsl, @FontI_EMail, @FontSi_EMail,
    @FontSt_EMail, @FontI_Komint, @FontSi_Komint, @FontSt_Komint, @TopKomint, @LeftKomint, @SirinaKomint,
    @VisinaKomint, @FontI_SlTekst, @FontSi_SlTekst, @FontSt_SlTekst, @TopSlTekst, @LeftSlTekst,
    @SirinaSlTekst, @VisinaSlTekst, @FontI_Dospeva, @FontSi_Dospeva, @FontSt_Dospeva, @FontI_Dolu1,
    @FontSi_Dolu1, @FontSt_Dolu1, @FontI_Dolu2, @FontSi_Dolu2, @FontSt_Dolu2, @PrikPakuv, @PrikKomint,
    @AltImeArt, @AltSifArt, @DecKolic, @DecCena, @Kasa, @IznSoBukvi, @LeftDolu4, @TopDolu4, @LeftDolu5,
    @TopDolu5, @LeftDolu6, @TopDolu6, @LeftDolu7, @TopDolu7, @PatnikDaNe, @PrikBarKod, @PrikKontrBr,
    @PrikVremePec, @PrikTezina, @PrikSubPoTarifi, @PrikNeispArt, @PresmPak, @MemoGore, @VisMemoGore,
    @MemoDolu, @VisMemoDolu, @DopTekst, @LeftDopTxt, @TopDopTxt, @Podr, @PrikAltImeKup, @PaperSize);
