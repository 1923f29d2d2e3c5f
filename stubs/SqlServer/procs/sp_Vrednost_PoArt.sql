-- Stand-in for SQL Server: procedure sp_Vrednost_PoArt @Sifra_Oe, @Sifra_Dok, @Datum_Od, @Datum_Do,
-- @Greska OUTPUT (MaskDokr.ZemiOrgTipDat, a-matdok with Konfig opc_alt_f4 M: Alt+F4 in a new
-- transfer takes over a unit's documents of a type in a period): per article the quantity and the
-- value (quantity times document price, less the discount) of the stored items (Stavr) of those
-- documents, with the article's name, unit and tax; @Greska 0.
SELECT s.Sifra_Art AS Sifra_art, a.ImeArt, a.EdMera, a.sifra_tar AS Sifra_Tar, IFNULL(t.ProcOsn, 0) AS ProcOsn,
       SUM(s.Kolic) AS Kolic, ROUND(SUM(s.Kolic * s.DokCena * (1 - IFNULL(s.Uces, 0) / 100)), 2) AS Vrednost
FROM Stavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = a.sifra_tar
WHERE s.Sifra_OE = CAST(@Sifra_Oe AS INT) AND CAST(s.Sifra_Dok AS INT) = CAST(@Sifra_Dok AS INT)
  AND date(s.Datum_Dok) BETWEEN date(@Datum_Od) AND date(@Datum_Do)
GROUP BY s.Sifra_Art, a.ImeArt, a.EdMera, a.sifra_tar, t.ProcOsn
ORDER BY s.Sifra_Art;
SELECT 0 AS Greska;
