-- Stand-in for SQL Server: procedure sp_PodigniDevfSite @Sifra_OE, @Broj_DevF, @Sifra_Dok, the
-- header of one foreign-currency invoice to print (IzvMater.DevFra, a-pec_dev_fra): the DevFra row
-- with the buyer's name, address and tax number, the type's titles, the salesman's name and the
-- due days (Rok, from the header's Rok_Dosp, else the buyer's).
SELECT f.*, f.Sifra_dok AS Sifra_Dok, f.Datum_dok AS Datum_Dok,
       IFNULL(t.NaslovDok, t.ImeDok) AS NaslovDok, IFNULL(t.NaslovPrIme, '') AS NaslovPrIme, IFNULL(t.NaslovObicPr, IFNULL(t.NaslovDok, t.ImeDok)) AS NaslovObicPr,
       IFNULL(m.ImeKup, '') AS ImeKup, IFNULL(m.ImeKup2, '') AS ImeKup2, IFNULL(m.Adresa, '') AS Adresa, IFNULL(m.Posta, '') AS Posta,
       IFNULL(m.SMesto, '') AS SMesto, IFNULL(m.Zemja, '') AS Zemja, IFNULL(m.Danocen, '') AS Danocen, IFNULL(m.Telefon, '') AS Telefon,
       IFNULL(m.Fax, '') AS Fax, IFNULL(m.Alt_ImeKup, '') AS Alt_ImeKup, IFNULL(m.Alt_Adresa, '') AS Alt_Adresa,
       IFNULL(m.IspZemja, '') AS IspZemja, IFNULL(m.SMesto, '') AS IspMesto,
       IFNULL(p.ImePat, '') AS ImePat, CAST(IFNULL(NULLIF(f.Rok_Dosp, ''), IFNULL(m.Rok_dosp, 0)) AS INT) AS Rok,
       '' AS ImeObj, '' AS OAdresa, '' AS OSMesto
FROM DevFra f
LEFT JOIN Komint m ON m.Sifra_Kup = f.Sifra_Kup
LEFT JOIN TipDok t ON t.Sifra_dok = f.Sifra_dok
LEFT JOIN Patnici p ON p.Sifra_Pat = f.Sifra_Pat
WHERE f.Sifra_oe = @Sifra_OE AND f.Broj_DevF = @Broj_DevF AND f.Sifra_dok = @Sifra_Dok;
