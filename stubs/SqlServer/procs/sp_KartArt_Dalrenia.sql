-- Stand-in for SQL Server: procedure sp_KartArt_Dalrenia (IzvMater.KartArtikalDALRENIA: a-matdok's
-- item menu "Kartica" (MaskDokrStavki.PrikKartica) with Konfig CijaFakt JLK; report
-- crPregSostojbaDatum): the items (Stavr) of article @Sifra_Art in unit @Sifra_oe or the units of
-- group @KoiOe (SGrOrg) dated @Datum_dok_od to @Datum_Dok_Do, each with its document's client, its
-- input (Vlez) or output (Izlez), price and the stock running from the items before the period on.
SELECT Datum_Dok, Sifra_OE, Sifra_Dok, Broj_Dok, Sifra_Kup, ImeKup, VlIzl, Vlez, Izlez, Cena, Sifra_Art, ImeArt, EdMera,
       Pocetna + SUM(Vlez - Izlez) OVER (ORDER BY Datum_Dok, Sifra_OE, Sifra_Dok, Broj_Dok, RBr ROWS UNBOUNDED PRECEDING) AS Zaliha
FROM (
  SELECT s.Datum_Dok, s.Sifra_OE, s.Sifra_Dok, s.Broj_Dok, s.RBr, d.Sifra_Kup, k.ImeKup, s.VlIzl,
         CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE 0 END AS Vlez,
         CASE WHEN s.VlIzl = 'I' THEN s.Kolic ELSE 0 END AS Izlez,
         COALESCE(NULLIF(s.DokCena, 0), s.Cena) AS Cena, s.Sifra_Art, a.ImeArt, a.EdMera,
         (SELECT IFNULL(SUM(CASE WHEN p.VlIzl = 'V' THEN p.Kolic WHEN p.VlIzl = 'I' THEN -p.Kolic ELSE 0 END), 0) FROM Stavr p
          WHERE p.Sifra_Art = @Sifra_Art AND @Datum_dok_od IS NOT NULL AND date(p.Datum_Dok) < date(@Datum_dok_od)
            AND (@Sifra_oe IS NULL OR p.Sifra_OE = CAST(@Sifra_oe AS INTEGER))
            AND (@KoiOe IS NULL OR p.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOe))) AS Pocetna
  FROM Stavr s
  JOIN Dokr d ON d.DokrID = s.DokrID
  JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
  LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
  WHERE s.Sifra_Art = @Sifra_Art
    AND (@Sifra_oe IS NULL OR s.Sifra_OE = CAST(@Sifra_oe AS INTEGER))
    AND (@KoiOe IS NULL OR s.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOe))
    AND (@Datum_dok_od IS NULL OR date(s.Datum_Dok) >= date(@Datum_dok_od))
    AND (@Datum_Dok_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Dok_Do))
)
ORDER BY Datum_Dok, Sifra_OE, Sifra_Dok, Broj_Dok, RBr;
