-- Stand-in for SQL Server: procedure sp_DnevenIzvestaj_MaloprodazbaSUM @Sifra_OE, @Datum_Od,
-- @Datum_Do, @Sifra_Oper, @TwistOrg, @TwistDok (the totals of the retail daily report): what the
-- register took in each payment method over the same receipts, change already taken off.
SELECT p.Sifra_Nac, n.ImeNac, n.Fisc_Nacin, COUNT(DISTINCT r.Broj_Ska) AS Smetki, SUM(p.Iznos) AS Iznos
FROM Dokr d
JOIN KPromet r ON r.Sifra_oe = d.Sifra_oe AND r.Grp_Kasa = d.Sifra_dok AND r.Departm = d.Broj_dok
JOIN KPlkProm p ON p.Sifra_oe = r.Sifra_oe AND p.Grp_Kasa = r.Grp_Kasa AND p.BrKasa = r.BrKasa AND p.Broj_Ska = r.Broj_Ska
LEFT JOIN NacPlak n ON n.Sifra_Nac = p.Sifra_Nac
WHERE (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@Sifra_Oper IS NULL OR r.Sifra_Oper = @Sifra_Oper)
GROUP BY p.Sifra_Nac ORDER BY p.Sifra_Nac;
