-- Stand-in for SQL Server: procedure sp_PodigniDevNarSite @Sifra_OE, @Broj_DevN, @Sifra_Nar, the
-- header of one foreign-currency order to print as a pro-forma (IzvMater.DevProFakt,
-- a-pec_devprofakt): the DevNar row with the order type's title, the buyer's name, address and tax
-- number and the salesman's name.
SELECT n.*, IFNULL(t.Naslov, t.ImeNar) AS Naslov, IFNULL(m.ImeKup, '') AS ImeKup, IFNULL(m.ImeKup2, '') AS ImeKup2,
       IFNULL(m.Adresa, '') AS Adresa, IFNULL(m.Posta, '') AS Posta, IFNULL(m.SMesto, '') AS SMesto, IFNULL(m.Zemja, '') AS Zemja,
       IFNULL(m.Danocen, '') AS Danocen, IFNULL(m.Telefon, '') AS Telefon, IFNULL(m.Fax, '') AS Fax,
       IFNULL(m.Alt_ImeKup, '') AS Alt_ImeKup, IFNULL(m.Alt_Adresa, '') AS Alt_Adresa, IFNULL(m.IspZemja, '') AS IspZemja,
       IFNULL(p.ImePat, '') AS ImePat, IFNULL(p.Adresa, '') AS PatAdresa, IFNULL(p.SMesto, '') AS PatSMesto,
       IFNULL(p.Telefon, '') AS PatTelefon, IFNULL(p.TelMobil, '') AS PatTelMobil, IFNULL(p.EMail, '') AS PatEMail, NULL AS Dat_Ocek
FROM DevNar n
LEFT JOIN TipNarac t ON t.Sifra_Nar = n.Sifra_Nar
LEFT JOIN Komint m ON m.Sifra_Kup = n.Sifra_Kup
LEFT JOIN Patnici p ON p.Sifra_Pat = n.Sifra_Pat
WHERE n.Sifra_oe = @Sifra_OE AND n.Broj_DevN = @Broj_DevN AND n.Sifra_Nar = @Sifra_Nar;
