-- Stand-in for SQL Server: procedure sp_PodigniTransNalStav @Sifra_OE, @Broj_Trans
-- (BazaTransNal.DodeliStavkiOdReader): the documents of the order with their unit, value and buyer.
SELECT s.DokrID, s.Opis, d.Sifra_oe AS OEDok, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
       IFNULL(d.Toc200, 0) AS Toc200, d.Sifra_Kup, k.ImeKup
FROM TransNalStav s JOIN Dokr d ON d.DokrID = s.DokrID LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE s.Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND s.Broj_Trans = CAST(@Broj_Trans AS INTEGER)
ORDER BY d.Sifra_oe, d.Sifra_dok, d.Broj_dok;
