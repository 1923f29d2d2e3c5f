-- Stand-in for SQL Server: procedure sp_DajNaracki (a-obrspremnar, a-preglnar, a-obrotspremnar:
-- ObrStatNar.PopolniGrid): the orders of a unit and type in a period with their buyer, city and
-- value. @Stat_Dok_Nar 'I' gives those not yet sent for preparation (no status), 'N' those sent;
-- without it every order, with its status. @Koi_Spec_Narac_Stat (S/N from Konfig SpremNarSamo) is
-- left alone: the stand-in's orders (Naracki) carry no special-order mark to choose by.
SELECT n.Sifra_oe AS Sifra_Oe, n.Sifra_nar AS Sifra_Nar, n.Broj_nar AS Broj_Nar, n.Datum_nar AS Datum_Nar, n.Sifra_Kup,
       k.ImeKup, '' AS ImeObj, IFNULL(g.ImeGrad, k.SMesto) AS ImeGrad, IFNULL(n.Stat_Dok_Nar, 'I') AS Stat_Dok_Nar,
       IFNULL((SELECT SUM(s.Kolic * s.DokCena) FROM StaNaracki s WHERE s.NarID = n.NarID), n.Toc200) AS Iznos
FROM Naracki n
LEFT JOIN Komint k ON k.Sifra_Kup = n.Sifra_Kup
LEFT JOIN Grad g ON g.Sifra_Grad = k.Sifra_Grad
WHERE (@Sifra_Oe IS NULL OR n.Sifra_oe = CAST(@Sifra_Oe AS INTEGER))
  AND (@Sifra_Nar IS NULL OR n.Sifra_nar = CAST(@Sifra_Nar AS INTEGER))
  AND (@Datum_Od IS NULL OR date(n.Datum_nar) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(n.Datum_nar) <= date(@Datum_Do))
  AND (@Stat_Dok_Nar IS NULL OR IFNULL(n.Stat_Dok_Nar, 'I') = @Stat_Dok_Nar)
ORDER BY n.Sifra_oe, n.Sifra_nar, n.Broj_nar;
