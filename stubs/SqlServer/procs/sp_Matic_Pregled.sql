-- Stand-in for SQL Server: procedure sp_Matic_Pregled, the rows of the code table named by
-- @Tabela (code and name columns as the table has them). Holds OrgEd, TipDok and TipNal; any
-- other table gives no rows.
SELECT Sifra_oe, Imeorg, NULL AS Sifra_dok, NULL AS Imedok, NULL AS Sifra_nal, NULL AS Imenal FROM OrgEd WHERE rtrim(@Tabela) = 'OrgEd'
UNION ALL SELECT NULL, NULL, Sifra_dok, Imedok, NULL, NULL FROM TipDok WHERE rtrim(@Tabela) = 'TipDok'
UNION ALL SELECT NULL, NULL, NULL, NULL, Sifra_nal, Imenal FROM TipNal WHERE rtrim(@Tabela) = 'TipNal';
