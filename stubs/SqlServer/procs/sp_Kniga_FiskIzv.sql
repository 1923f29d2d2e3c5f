-- Stand-in for SQL Server: procedure sp_Kniga_FiskIzv (IzvFin.DnFiskIzv, PodgKnigaFakt a-dfi: the
-- daily financial report of a unit): per day, the unit's material documents (Dokr) of each type
-- with their count, amount, tax and base, by document date, document and journal type; the outputs
-- @ImePret and @SMesto carry the unit's name and place (OrgEd), @EDB is left empty.
-- Left alone: @PoKojDatum ('F': by the fiscal receipt's date; Dokr keeps no such date).
SELECT date(d.Datum_dok) AS datum, d.Sifra_dok AS sifra_dok, COALESCE(t.ImeDok, '') AS imedok, COUNT(*) AS broj_dok,
       SUM(d.Toc200) AS iznos, SUM(COALESCE(d.Danok1, 0) + COALESCE(d.Danok2, 0)) AS danok,
       SUM(d.Toc200) - SUM(COALESCE(d.Danok1, 0) + COALESCE(d.Danok2, 0)) AS osnovica,
       COALESCE(o.ImeOrg, '') AS ImePret, COALESCE(o.OrgGrad, '') AS SMesto, '' AS EDB
FROM Dokr d LEFT JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok LEFT JOIN OrgEd o ON o.Sifra_OE = d.Sifra_oe
WHERE (@Sifra_OE IS NULL OR d.Sifra_oe = CAST(@Sifra_OE AS INTEGER))
  AND (@Koi_OE IS NULL OR ',' || replace(@Koi_OE, ' ', '') || ',' LIKE '%,' || d.Sifra_oe || ',%')
  AND (@Datum_Dok_Od IS NULL OR datetime(d.Datum_dok) >= datetime(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR datetime(d.Datum_dok) <= datetime(@Datum_Dok_Do))
  AND (@Sifra_Dok IS NULL OR d.Sifra_dok = CAST(@Sifra_Dok AS INTEGER)) AND (@Sifra_Nal IS NULL OR d.Sifra_nal = CAST(@Sifra_Nal AS INTEGER))
GROUP BY date(d.Datum_dok), d.Sifra_dok, t.ImeDok, o.ImeOrg, o.OrgGrad
ORDER BY date(d.Datum_dok), d.Sifra_dok;
