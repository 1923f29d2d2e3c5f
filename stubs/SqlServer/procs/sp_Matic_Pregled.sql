-- Stand-in for SQL Server: procedure sp_Matic_Pregled, the rows of the code table named by
-- @Tabela (code and name columns as the table has them). Holds OrgEd, TipDok and TipNal, the
-- types of periodic price lists (TipPerCenovnik), the divisions of clients and articles (view
-- MaticPregled_Podelbi, seed/93-servis.sql) as code and name
-- in the first two columns (which every reader takes, as text); any other table gives no rows.
SELECT CAST(Sifra AS TEXT) AS Sifra_oe, Ime AS Imeorg, NULL AS Sifra_dok, NULL AS Imedok, NULL AS Sifra_nal, NULL AS Imenal FROM MaticPregled_Podelbi WHERE lower(Tabela) = lower(rtrim(@Tabela))
UNION ALL SELECT Sifra_oe, Imeorg, NULL, NULL, NULL, NULL FROM OrgEd WHERE rtrim(@Tabela) = 'OrgEd'
UNION ALL SELECT NULL, NULL, Sifra_dok, Imedok, NULL, NULL FROM TipDok WHERE rtrim(@Tabela) = 'TipDok'
UNION ALL SELECT NULL, NULL, NULL, NULL, Sifra_nal, Imenal FROM TipNal WHERE rtrim(@Tabela) = 'TipNal'
UNION ALL SELECT Sifra_TipC, ImeTipC, NULL, NULL, NULL, NULL FROM TipPerCenovnik WHERE rtrim(@Tabela) = 'TipPerCenovnik';
