-- Stand-in for SQL Server: procedure sp_PoslProdCenaZaKup @Sifra_Kup, @Sifra_Oe, @Sifra_Art,
-- @VratiCenaSoDan, @VlIzl (UnvMater.NajdiPoslProdCenaZaKup; a-matdok's items with Konfig
-- spec_grp_cen_kom P: a sale proposes the client's last price, a receipt the supplier's; the
-- orders' items): the price (DokCena) and discount (Uces) of the latest item of article @Sifra_Art
-- on a document of client @Sifra_Kup in direction @VlIzl (I sale, V receipt), in unit @Sifra_Oe or
-- any; the price with tax when @VratiCenaSoDan is D, without otherwise (by the item's POsn).
SELECT CASE WHEN @VratiCenaSoDan = 'D' AND COALESCE(s.DanDokCena, 'N') <> 'D' THEN ROUND(s.DokCena * (1 + s.POsn / 100.0), 4)
            WHEN COALESCE(@VratiCenaSoDan, 'N') <> 'D' AND s.DanDokCena = 'D' THEN ROUND(s.DokCena / (1 + s.POsn / 100.0), 4)
            ELSE s.DokCena END AS DokCena,
       s.Uces AS Uces
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
WHERE d.Sifra_Kup = @Sifra_Kup AND s.Sifra_Art = @Sifra_Art AND s.VlIzl = @VlIzl
  AND (@Sifra_Oe IS NULL OR d.Sifra_oe = CAST(@Sifra_Oe AS INTEGER))
ORDER BY s.Datum_Dok DESC, s.DokrID DESC
LIMIT 1;
