-- Stand-in for SQL Server: procedure SP_ZacuvajOE (BazaOrgEd.ParamOpst): an org unit, with every value
-- it is sent in its OrgEd column.
INSERT INTO OrgEd (
    Sifra_OE, ImeOrg, GolMal, SMatFin, Sifra_Mark, CeniSoDanok, OrgDaliFin, ProcSpecPopust,
    DaliZbirenMag, DozvTipdok, ZabrTipdok, OePrva, OeVtora, NabFifo, PosCena_Pri_Pren, Predupr_Neg,
    Nabavni, DaliRokKontr, DanDokMaska, TipMag, TipD_Izlez_Redoven, TipD_Vlez_Redoven,
    Tip_Randeman, Sifra_Kup, Vleci_PlanskaC, MestoIsporaka, OrgGrad, Sifra_Reg, Sifra_LayOut,
    Sifra_Org_Man, Sifra_Org_Ref, Datum_Org_Poc, Datum_Org_Kr, Status_Org, m2_magacin, m2_prodazen,
    Sifra_LokOrg, OrgAdresa, OrgPosta, OrgTelefon, pon_od, pon_do, vto_od, vto_do, sre_od, sre_do,
    cet_od, cet_do, pet_od, pet_do, sab_od, sab_do, ned_od, ned_do, GLN
) VALUES (
    @Sifra_OE, @ImeOrg, @GolMal, @SMatFin, @SifMark, @CeniSoDanok, @OrgDaliFin, @ProcSpecPopust,
    @DaliZbirenMag, @DozvTipdok, @ZabrTipDok, @OePrva, @OeVtora, @NabFifo, @PosCena_Pri_Pren,
    @Predupr_Neg, @Nabavni, @DaliRokKontr, @DanDokMaska, @TipMag, @TipD_Izlez_Redoven,
    @TipD_Vlez_Redoven, @Tip_Randeman, @Sifra_Kup, @Vleci_PlanskaC, @MestoIsporaka, @OrgGrad,
    @Sifra_Reg, @Sifra_LayOut, @Sifra_Org_Man, @Sifra_Org_Ref, @Datum_Org_Poc, @Datum_Org_Kr,
    @Status_Org, @m2_magacin, @m2_prodazen, @Sifra_LokOrg, @OrgAdresa, @OrgPosta, @OrgTelefon,
    @Pon_Od, @Pon_Do, @Vto_Od, @Vto_Do, @Sre_Od, @Sre_Do, @Cet_Od, @Cet_Do, @Pet_Od, @Pet_Do,
    @Sab_Od, @Sab_Do, @Ned_Od, @Ned_Do, @GLN
);
