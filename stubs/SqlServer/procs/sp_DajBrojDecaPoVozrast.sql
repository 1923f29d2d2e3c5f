-- Stand-in for SQL Server: procedure sp_DajBrojDecaPoVozrast @Sifra_Oe, @Datum, @Pogolemi OUTPUT, @Pomali
-- OUTPUT (IzvMater.FakturaKalkulacija: a document printed as a requisition, a-ispfakt "Trebuvanje",
-- with Konfig KojaFirma GradSnez): how many older and younger children unit @Sifra_Oe cares for on the
-- document's date @Datum: its row of DecaPoVozrast with the latest date on or before it, else none (0).
-- @Sifra_Dok, @Broj_Dok, @Sifra_Prim, @Sifra_Kup, @Sifra_Art, @DajDobav, @ImaDodatna, @KontrSer,
-- @SpecFra and @ZbPoArt belong to the document's own queries around the call; this command sends
-- only @Sifra_Oe, @Datum and the two outputs.
SELECT IFNULL((SELECT Pogolemi FROM DecaPoVozrast WHERE Sifra_Oe = @Sifra_Oe AND date(Datum) <= date(@Datum) ORDER BY Datum DESC LIMIT 1), 0) AS Pogolemi,
       IFNULL((SELECT Pomali FROM DecaPoVozrast WHERE Sifra_Oe = @Sifra_Oe AND date(Datum) <= date(@Datum) ORDER BY Datum DESC LIMIT 1), 0) AS Pomali;
