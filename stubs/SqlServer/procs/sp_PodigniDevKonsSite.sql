-- Stand-in for SQL Server: procedure sp_PodigniDevKonsSite (IzvMater.PecKonsDok, a-pec_konsdok): the
-- header of consignment document @Sifra_OE/@Sifra_Dok/@Broj_Kons (DevKons) with its type's title and
-- the client's name and address.
SELECT t.NaslovDok, d.Sifra_Dok, d.VlIzl, IFNULL(d.KojaSmetka, '') AS KojaSmetka, IFNULL(d.Banka, '') AS Banka, d.Koleti, d.Bruto, d.Neto,
       IFNULL(d.Swift, '') AS Swift, IFNULL(d.Vozilo, '') AS Vozilo, d.TekstPosle, d.TekstPred, IFNULL(d.Paleti, '') AS Paleti, d.ECD AS Ecd,
       d.IspZemja, d.Identif_Br, d.Datum_Mag, d.Kurs, d.DevIznos, IFNULL(k.ImeKup, '') AS ImeKup, IFNULL(k.Adresa, '') AS Adresa,
       IFNULL(k.ImeKup2, '') AS ImeKup2, IFNULL(k.Posta, '') AS Posta, IFNULL(k.SMesto, '') AS SMesto, IFNULL(k.Zemja, '') AS Zemja,
       d.KojaVal, d.Datum_dok AS Datum_Dok, d.Rok_Dosp, d.Sifra_kup AS Sifra_Kup
FROM DevKons d LEFT JOIN TipDok t ON t.Sifra_dok = d.Sifra_Dok LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_kup
WHERE d.Sifra_OE = @Sifra_OE AND d.Sifra_Dok = @Sifra_Dok AND d.Broj_Kons = @Broj_Kons;
