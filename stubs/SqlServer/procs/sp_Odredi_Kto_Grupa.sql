-- Stand-in for SQL Server: procedure sp_Odredi_Kto_Grupa (a-azurdok with Konfig daliavtkont 'D',
-- Pos_Kto_Grupa_Dali 'D' and the account prefixes Pos_Kto_Grupa, obrKniz.NajdiNoviKontaOdArt): the suffix
-- the document @Sifra_Oe/@Sifra_Dok/@Broj_Dok's postings on those accounts take: the group (Podgrupi
-- Sifra_Gr, 3 characters) of the articles of its first item; empty when it has none.
SELECT IFNULL((SELECT substr(p.Sifra_Gr, 1, 3) FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID
                   JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
               WHERE d.Sifra_oe = CAST(@Sifra_Oe AS INT) AND d.Sifra_dok = CAST(@Sifra_Dok AS INT) AND d.Broj_dok = CAST(@Broj_Dok AS INT)
               ORDER BY s.RBr LIMIT 1), '') AS Sufix;
