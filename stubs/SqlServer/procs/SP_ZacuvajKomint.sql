-- Stand-in for SQL Server: procedure SP_ZacuvajKomint, a new client (BazaKomint.ParamOpst; also the
-- .dbf import a-prevz-od-baza): stores every value it is sent, each in its Komint column
-- (@KojaCenaKom in KojaCena, @AltImeKup in Alt_ImeKup, @AltAdresa in Alt_Adresa).
INSERT INTO Komint (
    Sifra_Kup, ImeKup, ImeKup2, Adresa, Adresa2, IspAdresa, IspAdresa2, IspPosta, Posta, SMesto,
    IspMesto, Zemja, Ispzemja, Telefon, Tel1, Tel2, TelMobil, Telex, Fax, EMail, AdrWeb, Ziro,
    Danocen, Banka, Sopstvenik, LK, Sopst_mat, Ziro2, Banka2, Sifra_Ban, Sifra_Ban2, Brizjava,
    Sifra_Pat, Sifra_Pat2, Sifra_Grad, TipKup, Sifra_reg, Sifra_Nivo, Kojasmetka, Kdrugo1, Kdrugo2,
    Kdrugo3, Kdrugo4, Kdrugo5, Kdrugo6, Kdrugo7, Kdrugo11, Kdrugo12, Uces, Kasa, Rok_dosp,
    BrPoseti, KojaCena, DirDistr, ZemaOd, Kontakt, Zabeleska, Aktiven, DogovorBroj, BrProdMesta,
    BrAktProdMesta, ImaBanka, Alt_ImeKup, Alt_Adresa, MozeIsporaka, Garancija, Prenesen, MatBr,
    Sopst_adr, Sopst_mesto, ForsUces, SkrOznaka, Limit_Dolzi, Prioritet, Aneks1, Aneks2, God_Rabat,
    Spec_Rabat, m2, Sifra_Tip, Sifra_VPJ, Rok_Dobav, Uces_Kol, MemoKup, Priv_Lice, TolerDena_Dosp,
    Kto_Anal, EMail2, EMail3, Datum_Kom_Poc, Datum_Kom_Kr, Sifra_Kom_Man, Sifra_Kom_Ref,
    Sifra_Kup_Sablon, TipCenaDatum, GLN, PriemPoNar
) VALUES (
    @Sifra_Kup, @ImeKup, @ImeKup2, @Adresa, @Adresa2, @IspAdresa, @IspAdresa2, @IspPosta, @Posta,
    @SMesto, @IspMesto, @Zemja, @IspZemja, @Telefon, @Tel1, @Tel2, @TelMobil, @Telex, @Fax, @EMail,
    @AdrWeb, @Ziro, @Danocen, @Banka, @Sopstvenik, @LK, @Sopst_Mat, @Ziro2, @Banka2, @Sifra_Ban,
    @Sifra_Ban2, @Brizjava, @Sifra_Pat, @Sifra_Pat2, @Sifra_Grad, @TipKup, @Sifra_reg, @Sifra_Nivo,
    @KojaSmetka, @KDrugo1, @KDrugo2, @KDrugo3, @KDrugo4, @KDrugo5, @KDrugo6, @KDrugo7, @KDrugo11,
    @KDrugo12, @Uces, @Kasa, @Rok_Dosp, @BrPoseti, @KojaCenaKom, @DirDistr, @ZemaOd, @Kontakt,
    @Zabeleska, @Aktiven, @DogovorBroj, @BrProdMesta, @BrAktProdMesta, @ImaBanka, @AltImeKup,
    @AltAdresa, @MozeIsporaka, @Garancija, @Prenesen, @MatBr, @Sopst_Adr, @Sopst_Mesto, @ForsUces,
    @SkrOznaka, @Limit_Dolzi, @Prioritet, @Aneks1, @Aneks2, @God_Rabat, @Spec_Rabat, @m2,
    @Sifra_Tip, @Sifra_VPJ, @Rok_Dobav, @Uces_Kol, @MemoKup, @Priv_Lice, @TolerDena_dosp,
    @Kto_Anal, @EMail2, @EMail3, @Datum_Kom_Poc, @Datum_Kom_Kr, @Sifra_Kom_Man, @Sifra_Kom_Ref,
    @Sifra_Kup_Sablon, @TipCenaDatum, @GLN, @PriemPoNar
);
