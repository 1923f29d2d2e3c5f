-- Stand-in for SQL Server: procedure SP_IzmeniOE: an org unit changed, the values of SP_ZacuvajOE.
UPDATE OrgEd SET
    ImeOrg = @ImeOrg, GolMal = @GolMal, SMatFin = @SMatFin, Sifra_Mark = @SifMark,
    CeniSoDanok = @CeniSoDanok, OrgDaliFin = @OrgDaliFin, ProcSpecPopust = @ProcSpecPopust,
    DaliZbirenMag = @DaliZbirenMag, DozvTipdok = @DozvTipdok, ZabrTipdok = @ZabrTipDok,
    OePrva = @OePrva, OeVtora = @OeVtora, NabFifo = @NabFifo, PosCena_Pri_Pren = @PosCena_Pri_Pren,
    Predupr_Neg = @Predupr_Neg, Nabavni = @Nabavni, DaliRokKontr = @DaliRokKontr,
    DanDokMaska = @DanDokMaska, TipMag = @TipMag, TipD_Izlez_Redoven = @TipD_Izlez_Redoven,
    TipD_Vlez_Redoven = @TipD_Vlez_Redoven, Tip_Randeman = @Tip_Randeman, Sifra_Kup = @Sifra_Kup,
    Vleci_PlanskaC = @Vleci_PlanskaC, MestoIsporaka = @MestoIsporaka, OrgGrad = @OrgGrad,
    Sifra_Reg = @Sifra_Reg, Sifra_LayOut = @Sifra_LayOut, Sifra_Org_Man = @Sifra_Org_Man,
    Sifra_Org_Ref = @Sifra_Org_Ref, Datum_Org_Poc = @Datum_Org_Poc, Datum_Org_Kr = @Datum_Org_Kr,
    Status_Org = @Status_Org, m2_magacin = @m2_magacin, m2_prodazen = @m2_prodazen,
    Sifra_LokOrg = @Sifra_LokOrg, OrgAdresa = @OrgAdresa, OrgPosta = @OrgPosta,
    OrgTelefon = @OrgTelefon, pon_od = @Pon_Od, pon_do = @Pon_Do, vto_od = @Vto_Od,
    vto_do = @Vto_Do, sre_od = @Sre_Od, sre_do = @Sre_Do, cet_od = @Cet_Od, cet_do = @Cet_Do,
    pet_od = @Pet_Od, pet_do = @Pet_Do, sab_od = @Sab_Od, sab_do = @Sab_Do, ned_od = @Ned_Od,
    ned_do = @Ned_Do, GLN = @GLN
WHERE Sifra_OE = @Sifra_OE;
