-- Stand-in for SQL Server: procedure sp_PodigniPodatVozilo, the vehicle an invoice in the vehicle form
-- sells, printed under it (Konfig VozDokrAltBr D and the document's Spec_Forma_Pec V:
-- IzvMater.FakturaKalkulacija): the Vozila row of article @Sifra_Art (the document's alternative
-- number) with the article's name.
SELECT v.*, k.ImeArt
FROM Vozila v JOIN KatArt k ON k.Sifra_Art = v.Sifra_Art
WHERE v.Sifra_Art = @Sifra_Art;
