-- Stand-in for SQL Server: procedure sp_ZacuvajDokRabNalSoBrNal @DokrID, @Broj_RabNal, @Sifra_oe,
-- @Tip_RabStav, @Sifra_Oe_Tros, @Datum_dok (BazaMagStavr.ZacuvajDokRabNal, a-magstavr with a
-- work order number for the document types of Konfig's list): ties the saved document to the work
-- order of that number of the cost unit @Sifra_Oe_Tros (the document's unit when none is set),
-- as receipt (P) or issue (T).
INSERT OR REPLACE INTO DokRabNal (DokrID, RabNalID, Sifra_Oe, Datum_Dok, Tip_RabStav)
SELECT @DokrID, RabNalID, @Sifra_oe, @Datum_dok, @Tip_RabStav FROM RabNal
WHERE Sifra_oeRab = COALESCE(NULLIF(trim(@Sifra_Oe_Tros), ''), @Sifra_oe) AND Broj_RabN = @Broj_RabNal;
