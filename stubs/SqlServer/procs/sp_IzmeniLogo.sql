-- Stand-in for SQL Server: procedure sp_IzmeniLogo, changes the letterhead and print layout of
-- form type @TipObr, unit @Sifra_OE, document type @Sifra_Dok.
UPDATE Logo SET
    ImeFile = @ImeFile, Picture = @Picture, SirinaLogo = @SirinaLogo, VisinaLogo = @VisinaLogo,
    LeftLogo = @LeftLogo, TopLogo = @TopLogo, Telefon = @Telefon, ImePret = @ImePret, Banka = @Banka,
    Mesto = @Mesto, Adresa = @Adresa, Ziro = @Ziro, DDVBroj = @DDVBroj, EMail = @EMail, LeftOff = @LeftOff,
    TextDolu1 = @TextDolu1, TextDolu2 = @TextDolu2, TextDolu3 = @TextDolu3,
    SpecFormaTekst = @SpecFormaTekst, TextDolu4 = @TextDolu4, TextDolu5 = @TextDolu5,
    TextDolu6 = @TextDolu6, TextDolu7 = @TextDolu7, FontI_ImePret = @FontI_ImePret,
    FontSi_ImePret = @FontSi_ImePret, FontSt_ImePret = @FontSt_ImePret, FontI_Nsl = @FontI_Nsl,
    FontSi_Nsl = @FontSi_Nsl, FontSt_Nsl = @FontSt_Nsl, FontI_EMail = @FontI_EMail,
    FontSi_EMail = @FontSi_EMail, FontSt_EMail = @FontSt_EMail, FontI_Komint = @FontI_Komint,
    FontSi_Komint = @FontSi_Komint, FontSt_Komint = @FontSt_Komint, TopKomint = @TopKomint,
    LeftKomint = @LeftKomint, SirinaKomint = @SirinaKomint, VisinaKomint = @VisinaKomint,
    FontI_SlTekst = @FontI_SlTekst, FontSi_SlTekst = @FontSi_SlTekst, FontSt_SlTekst = @FontSt_SlTekst,
    TopSlTekst = @TopSlTekst, LeftSlTekst = @LeftSlTekst, SirinaSlTekst = @SirinaSlTekst,
    VisinaSlTekst = @VisinaSlTekst, FontI_Dospeva = @FontI_Dospeva, FontSi_Dospeva = @FontSi_Dospeva,
    FontSt_Dospeva = @FontSt_Dospeva, FontI_Dolu1 = @FontI_Dolu1, FontSi_Dolu1 = @FontSi_Dolu1,
    FontSt_Dolu1 = @FontSt_Dolu1, FontI_Dolu2 = @FontI_Dolu2, FontSi_Dolu2 = @FontSi_Dolu2,
    FontSt_Dolu2 = @FontSt_Dolu2, PrikPakuv = @PrikPakuv, PrikKomint = @PrikKomint, AltImeArt = @AltImeArt,
    AltSifArt = @AltSifArt, DecKolic = @DecKolic, DecCena = @DecCena, Kasa = @Kasa,
    IznSoBukvi = @IznSoBukvi, LeftDolu4 = @LeftDolu4, TopDolu4 = @TopDolu4, LeftDolu5 = @LeftDolu5,
    TopDolu5 = @TopDolu5, LeftDolu6 = @LeftDolu6, TopDolu6 = @TopDolu6, LeftDolu7 = @LeftDolu7,
    TopDolu7 = @TopDolu7, PatnikDaNe = @PatnikDaNe, PrikBarKod = @PrikBarKod, PrikKontrBr = @PrikKontrBr,
    PrikVremePec = @PrikVremePec, PrikTezina = @PrikTezina, PrikSubPoTarifi = @PrikSubPoTarifi,
    PrikNeispArt = @PrikNeispArt, PresmPak = @PresmPak, MemoGore = @MemoGore, VisMemoGore = @VisMemoGore,
    MemoDolu = @MemoDolu, VisMemoDolu = @VisMemoDolu, DopTekst = @DopTekst, LeftDopTxt = @LeftDopTxt,
    TopDopTxt = @TopDopTxt, Podr = @Podr, PrikAltImeKup = @PrikAltImeKup, PaperSize = @PaperSize
WHERE TipObr = @TipObr AND IFNULL(Sifra_OE, 0) = IFNULL(@Sifra_OE, 0) AND IFNULL(Sifra_Dok, 0) = IFNULL(@Sifra_Dok, 0);
