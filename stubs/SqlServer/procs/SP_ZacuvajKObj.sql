-- Stand-in for SQL Server: procedure SP_ZacuvajKObj, a client's new object (a-kobjekt, BazaKObj.ParamOpst).
INSERT INTO KObj (Sifra_Kup, Sifra_Obj, ImeObj, ImeObj2, Adresa, Adresa2, SMesto, Posta, Zemja, Telefon, Tel1, Tel2, TelMobil, Fax, Telex,
    EMail, Kontakt, Sifra_pat, Sifra_pat2, Sifra_Grad, TipKup, Sifra_reg, KDrugo1, KDrugo2, KDrugo3, KDrugo4, KDrugo5, KDrugo6, KDrugo7,
    KDrugo11, KDrugo12, Sifra_nivo, Sifra_Tip, Star_kup, Zabeleska, Aktiven, BrProdMesta, BrAktProdMesta, Prenesen, BrPoseti, m2,
    Sifra_VPJ, GLN, EMail2, EMail3, Sifra_Kup_Cenov)
VALUES (rtrim(@Sifra_Kup), @Sifra_obj, @ImeObj, @ImeObj2, @Adresa, @Adresa2, @SMesto, @Posta, @Zemja, @Telefon, @Tel1, @Tel2, @TelMobil, @Fax, @Telex,
    @EMail, @Kontakt, @Sifra_pat, @Sifra_pat2, @Sifra_Grad, @TipKup, @Sifra_reg, @KDrugo1, @KDrugo2, @KDrugo3, @KDrugo4, @KDrugo5, @KDrugo6, @KDrugo7,
    @KDrugo11, @KDrugo12, @Sifra_nivo, @Sifra_Tip, @Star_kup, @Zabeleska, @Aktiven, @BrProdMesta, @BrAktProdMesta, @Prenesen, @BrPoseti, @m2,
    @Sifra_VPJ, @GLN, @EMail2, @EMail3, @Sifra_Kup_Cenov);
