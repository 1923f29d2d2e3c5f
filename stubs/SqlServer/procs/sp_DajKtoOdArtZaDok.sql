-- Stand-in for SQL Server: procedure sp_DajKtoOdArtZaDok (a-azurdok with Konfig daliavtkont 'D' for a
-- document of group ICN, obrKniz.SmestiVoFinDok: its financial document of type 831 is kept on the
-- account of its articles): @Sifra_kup, the analytic account (6 characters) of the article of document
-- @DokrID's first item (KatArt.Kto_Anal, else its kto).
SELECT IFNULL((SELECT substr(COALESCE(NULLIF(k.Kto_Anal, ''), k.kto, ''), 1, 6) FROM Stavr s JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
               WHERE s.DokrID = @DokrID ORDER BY s.RBr LIMIT 1), '') AS Sifra_kup;
