-- Stand-in for SQL Server: procedure sp_PodigniStaDokrOdobr_Zadolz (IzvMater.OdobZadolPoArt,
-- a-pec_odobzadol_poart): the print of approval @Sifra_OE/@Sifra_Dok/@Broj_Dok by article, one row a
-- line (StaDokrOdobr) with the article and the client; then its output parameters: the way of
-- computing, tax or not, the net and gross totals of the lines, the client and the header's texts
-- after and before (Dokr).
SELECT s.Rbr, s.Sifra_Art, IFNULL(s.ImeMat, a.imeart) AS ImeArt, a.Edmera AS EdMera, s.Kolic, s.BaznaCena, s.ProcOz,
       s.EdOdobrNeto, s.OdobrNeto, s.POsn, s.OdobrBruto, d.Sifra_Kup, k.ImeKup, d.Datum_dok AS Datum_Dok, d.Opis
FROM StaDokrOdobr s JOIN Dokr d ON d.Sifra_oe = s.Sifra_Oe AND d.Sifra_dok = s.Sifra_Dok AND d.Broj_dok = s.Broj_Dok
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE s.Sifra_Oe = @Sifra_OE AND s.Sifra_Dok = @Sifra_Dok AND s.Broj_Dok = @Broj_Dok
ORDER BY s.Rbr;
SELECT MAX(s.NacinPresm) AS NacinPresm, MAX(s.ImaDanok) AS ImaDanok, SUM(s.OdobrNeto) AS OdobrNeto, SUM(s.OdobrBruto) AS OdobrBruto,
       MAX(d.Sifra_Kup) AS Sifra_Kup, IFNULL(MAX(d.TekstPosle), '') AS TekstPosle, IFNULL(MAX(d.TekstPred), '') AS TekstPred
FROM StaDokrOdobr s JOIN Dokr d ON d.Sifra_oe = s.Sifra_Oe AND d.Sifra_dok = s.Sifra_Dok AND d.Broj_dok = s.Broj_Dok
WHERE s.Sifra_Oe = @Sifra_OE AND s.Sifra_Dok = @Sifra_Dok AND s.Broj_Dok = @Broj_Dok;
