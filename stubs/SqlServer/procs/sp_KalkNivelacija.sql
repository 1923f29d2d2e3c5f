-- Stand-in for SQL Server: procedure sp_KalkNivelacija @Sifra_Oe, @Sifra_Dok, @Broj_Dok (a-kalk / a-ispfakt
-- for a document whose type only changes prices, TipDok.SamoNivel 'D', and a-matdok's print of
-- it; IzvEdnost.KalkNivelacija): the price change the document's items (Stavr) make: each article's
-- quantity, the price it was kept at before (MagCena) and the new one (the document price, DokCena,
-- or Cena when that is not given), the change a piece and for the quantity.
SELECT s.RBr, s.Sifra_Art, a.ImeArt, a.EdMera, s.Kolic, s.MagCena AS StaraCena,
       COALESCE(NULLIF(s.DokCena, 0), s.Cena) AS NovaCena,
       COALESCE(NULLIF(s.DokCena, 0), s.Cena) - s.MagCena AS Razlika,
       ROUND(s.Kolic * (COALESCE(NULLIF(s.DokCena, 0), s.Cena) - s.MagCena), 2) AS VrednRazlika
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE d.Sifra_oe = CAST(@Sifra_Oe AS INTEGER) AND d.Sifra_dok = CAST(@Sifra_Dok AS INTEGER) AND d.Broj_dok = CAST(@Broj_Dok AS INTEGER)
ORDER BY s.RBr, s.DokID;
