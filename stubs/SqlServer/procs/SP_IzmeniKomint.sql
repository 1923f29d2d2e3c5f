-- Stand-in for SQL Server: procedure SP_IzmeniKomint, a changed client: the same values as
-- SP_ZacuvajKomint, written over the stored client @Sifra_Kup.
UPDATE Komint SET
    ImeKup = @ImeKup, ImeKup2 = @ImeKup2, Adresa = @Adresa, Adresa2 = @Adresa2,
    IspAdresa = @IspAdresa, IspAdresa2 = @IspAdresa2, IspPosta = @IspPosta, Posta = @Posta,
    SMesto = @SMesto, IspMesto = @IspMesto, Zemja = @Zemja, Ispzemja = @IspZemja,
    Telefon = @Telefon, Tel1 = @Tel1, Tel2 = @Tel2, TelMobil = @TelMobil, Telex = @Telex,
    Fax = @Fax, EMail = @EMail, AdrWeb = @AdrWeb, Ziro = @Ziro, Danocen = @Danocen, Banka = @Banka,
    Sopstvenik = @Sopstvenik, LK = @LK, Sopst_mat = @Sopst_Mat, Ziro2 = @Ziro2, Banka2 = @Banka2,
    Sifra_Ban = @Sifra_Ban, Sifra_Ban2 = @Sifra_Ban2, Brizjava = @Brizjava, Sifra_Pat = @Sifra_Pat,
    Sifra_Pat2 = @Sifra_Pat2, Sifra_Grad = @Sifra_Grad, TipKup = @TipKup, Sifra_reg = @Sifra_reg,
    Sifra_Nivo = @Sifra_Nivo, Kojasmetka = @KojaSmetka, Kdrugo1 = @KDrugo1, Kdrugo2 = @KDrugo2,
    Kdrugo3 = @KDrugo3, Kdrugo4 = @KDrugo4, Kdrugo5 = @KDrugo5, Kdrugo6 = @KDrugo6,
    Kdrugo7 = @KDrugo7, Kdrugo11 = @KDrugo11, Kdrugo12 = @KDrugo12, Uces = @Uces, Kasa = @Kasa,
    Rok_dosp = @Rok_Dosp, BrPoseti = @BrPoseti, KojaCena = @KojaCenaKom, DirDistr = @DirDistr,
    ZemaOd = @ZemaOd, Kontakt = @Kontakt, Zabeleska = @Zabeleska, Aktiven = @Aktiven,
    DogovorBroj = @DogovorBroj, BrProdMesta = @BrProdMesta, BrAktProdMesta = @BrAktProdMesta,
    ImaBanka = @ImaBanka, Alt_ImeKup = @AltImeKup, Alt_Adresa = @AltAdresa,
    MozeIsporaka = @MozeIsporaka, Garancija = @Garancija, Prenesen = @Prenesen, MatBr = @MatBr,
    Sopst_adr = @Sopst_Adr, Sopst_mesto = @Sopst_Mesto, ForsUces = @ForsUces,
    SkrOznaka = @SkrOznaka, Limit_Dolzi = @Limit_Dolzi, Prioritet = @Prioritet, Aneks1 = @Aneks1,
    Aneks2 = @Aneks2, God_Rabat = @God_Rabat, Spec_Rabat = @Spec_Rabat, m2 = @m2,
    Sifra_Tip = @Sifra_Tip, Sifra_VPJ = @Sifra_VPJ, Rok_Dobav = @Rok_Dobav, Uces_Kol = @Uces_Kol,
    MemoKup = @MemoKup, Priv_Lice = @Priv_Lice, TolerDena_Dosp = @TolerDena_dosp,
    Kto_Anal = @Kto_Anal, EMail2 = @EMail2, EMail3 = @EMail3, Datum_Kom_Poc = @Datum_Kom_Poc,
    Datum_Kom_Kr = @Datum_Kom_Kr, Sifra_Kom_Man = @Sifra_Kom_Man, Sifra_Kom_Ref = @Sifra_Kom_Ref,
    Sifra_Kup_Sablon = @Sifra_Kup_Sablon, TipCenaDatum = @TipCenaDatum, GLN = @GLN,
    PriemPoNar = @PriemPoNar
WHERE Sifra_Kup = @Sifra_Kup;
