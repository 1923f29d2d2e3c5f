-- Stand-in for SQL Server: procedure SP_PodigniStaDokrOdobr (BazaDokrOdobr.PodigniVoPodKlasaDodatno,
-- a-stadokrodobr): the article lines of approval @Sifra_Oe/@Sifra_Dok/@Broj_Dok (StaDokrOdobr) with
-- the article's name, unit and VAT rate.
SELECT s.ZadolzDali, s.NacinPresm, s.DanNacinPresm, s.ImaDanok, s.Rbr, s.Sifra_Art, s.ImeMat, s.Kolic, s.BaznaCena, s.ProcOz,
       s.EdOdobrNeto, s.OdobrNeto, s.POsn, a.sifra_tar AS Sifra_Tar, s.OdobrBruto, a.imeart AS imeart, a.Edmera AS edmera,
       IFNULL(t.ProcOsn, 0) AS POsnOdArt
FROM StaDokrOdobr s LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = a.sifra_tar
WHERE s.Sifra_Oe = @Sifra_Oe AND s.Sifra_Dok = @Sifra_Dok AND s.Broj_Dok = @Broj_Dok
ORDER BY s.Rbr;
