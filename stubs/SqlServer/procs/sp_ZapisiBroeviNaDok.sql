-- Stand-in for SQL Server: procedure sp_ZapisiBroeviNaDok (a-trg_kniga_disk with "form numbers" ticked,
-- PodgIzvTrgKniga.FormirajBroevi): the documents of the trade book of unit @Sifra_Oe and the units
-- @Koi_Oe_Diskont ("1,4"), as sp_KnigaTrg_Diskont lists them (view TrgKnigaStavki), are numbered in the
-- book's order (date, unit, document type, number) from its opening @Datum_Otv; those dated @Datum_Od
-- to @Datum_Do get their number kept in TrgKnigaBroevi (book of @Sifra_Oe), replacing earlier ones.
DELETE FROM TrgKnigaBroevi WHERE Knigata_OE = @Sifra_Oe AND Datum >= date(@Datum_Od) AND Datum <= date(@Datum_Do);
INSERT OR REPLACE INTO TrgKnigaBroevi (Knigata_OE, Sifra_OE, Sifra_Dok, Broj_Dok, Datum, RBr)
SELECT @Sifra_Oe, Sifra_OE, Sifra_Dok, Broj_Dok, Datum, RBr FROM (
    SELECT Sifra_OE, Sifra_Dok, Broj_Dok, Datum,
           ROW_NUMBER() OVER (ORDER BY Datum, Sifra_OE, Sifra_Dok, Broj_Dok) AS RBr
    FROM TrgKnigaStavki
    WHERE (Sifra_OE = @Sifra_Oe OR ',' || @Koi_Oe_Diskont || ',' LIKE '%,' || Sifra_OE || ',%')
      AND (@Datum_Otv IS NULL OR Datum >= date(@Datum_Otv)) AND Datum <= date(@Datum_Do))
WHERE Datum >= date(@Datum_Od);
