-- Stand-in for SQL Server: procedure sp_Naracki_ZaDatum (a-naracka_scan with "by order date" ticked,
-- PodgNarackaScanPal.IzvrsiPrikaz): the orders dated @Datum_Nar of unit @Sifra_Oe, type @Sifra_Nar and
-- numbers @Broj_Nar_Od to @Broj_Nar_Do (each NULL: any); with @KF_Lokacija 'D' and a @Lokacija only
-- those with an item in that location (StaNaracki.Lokacija). One row an order, by unit, type, number.
SELECT n.Sifra_oe AS Sifra_Oe, n.Sifra_nar AS Sifra_Nar, n.Broj_nar AS Broj_Nar, n.Datum_nar AS Datum_Nar, n.Sifra_Kup
FROM Naracki n
WHERE date(n.Datum_nar) = date(@Datum_Nar)
  AND (@Sifra_Oe IS NULL OR n.Sifra_oe = @Sifra_Oe) AND (@Sifra_Nar IS NULL OR n.Sifra_nar = @Sifra_Nar)
  AND (@Broj_Nar_Od IS NULL OR n.Broj_nar >= @Broj_Nar_Od) AND (@Broj_Nar_Do IS NULL OR n.Broj_nar <= @Broj_Nar_Do)
  AND (IFNULL(@KF_Lokacija, 'N') <> 'D' OR @Lokacija IS NULL
       OR EXISTS (SELECT 1 FROM StaNaracki s WHERE s.NarID = n.NarID AND s.Lokacija = @Lokacija))
ORDER BY n.Sifra_oe, n.Sifra_nar, n.Broj_nar;
