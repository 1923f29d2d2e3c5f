-- Stand-in for SQL Server: procedure sp_VratiLokacii (a-naracka_scan with "po lokacija" ticked,
-- PodgNarackaScanPal.IzvrsiPrikaz, Konfig PecNaracPoLok D ticks it; and an order screen's print,
-- MaskNar.PecatiTekObjekt, with Konfig PecNaracPoLok D, which sends no location): the locations of the items
-- (StaNaracki.Lokacija) of order @Sifra_OE/@Sifra_Nar/@Broj_Nar, one row a location, so the order is
-- printed once per location; with @KF_Lokacija 'D' and a @Lokacija only that location (as
-- sp_Naracki_ZaDatum).
SELECT DISTINCT IFNULL(s.Lokacija, '') AS Lokacija
FROM Naracki n JOIN StaNaracki s ON s.NarID = n.NarID
WHERE n.Sifra_oe = CAST(@Sifra_OE AS INTEGER) AND n.Sifra_nar = CAST(@Sifra_Nar AS INTEGER)
  AND n.Broj_nar = CAST(@Broj_Nar AS INTEGER)
  AND (IFNULL(@KF_Lokacija, 'N') <> 'D' OR @Lokacija IS NULL OR s.Lokacija = @Lokacija)
ORDER BY 1;
