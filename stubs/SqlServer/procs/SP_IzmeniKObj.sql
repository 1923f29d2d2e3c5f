-- Stand-in for SQL Server: procedure SP_IzmeniKObj, a client's changed object (a-kobjekt, BazaKObj.ParamOpst).
UPDATE KObj SET ImeObj = @ImeObj, ImeObj2 = @ImeObj2, Adresa = @Adresa, Adresa2 = @Adresa2, SMesto = @SMesto, Posta = @Posta, Zemja = @Zemja,
    Telefon = @Telefon, Tel1 = @Tel1, Tel2 = @Tel2, TelMobil = @TelMobil, Fax = @Fax, Telex = @Telex, EMail = @EMail, Kontakt = @Kontakt,
    Sifra_pat = @Sifra_pat, Sifra_pat2 = @Sifra_pat2, Sifra_Grad = @Sifra_Grad, TipKup = @TipKup, Sifra_reg = @Sifra_reg,
    KDrugo1 = @KDrugo1, KDrugo2 = @KDrugo2, KDrugo3 = @KDrugo3, KDrugo4 = @KDrugo4, KDrugo5 = @KDrugo5, KDrugo6 = @KDrugo6, KDrugo7 = @KDrugo7,
    KDrugo11 = @KDrugo11, KDrugo12 = @KDrugo12, Sifra_nivo = @Sifra_nivo, Sifra_Tip = @Sifra_Tip, Star_kup = @Star_kup,
    Zabeleska = @Zabeleska, Aktiven = @Aktiven, BrProdMesta = @BrProdMesta, BrAktProdMesta = @BrAktProdMesta, Prenesen = @Prenesen,
    BrPoseti = @BrPoseti, m2 = @m2, Sifra_VPJ = @Sifra_VPJ, GLN = @GLN, EMail2 = @EMail2, EMail3 = @EMail3, Sifra_Kup_Cenov = @Sifra_Kup_Cenov
WHERE Sifra_Kup = rtrim(@Sifra_Kup) AND Sifra_Obj = @Sifra_obj;
