-- Stand-in for SQL Server: procedure sp_Matic_Pregled, the rows of the code table named by
-- @Tabela (code and name columns as the table has them). Holds OrgEd, TipDok and TipNal, the
-- types of periodic price lists (TipPerCenovnik), the divisions of clients and articles (view
-- MaticPregled_Podelbi, seed/93-servis.sql) as code and name
-- in the first two columns (which every reader takes, as text); the document types also as
-- Sifra_dok and Imedok, with AnalKupDob (OpstChkListBox keeps the types whose AnalKupDob is D);
-- other code tables as below.
-- Any other code table (a-pdrugimat's lists: Nivo, Grad, Klas, Sint, KrsLista, TipNarac, KatAmb ...)
-- answers its stored rows through its lookup view lkp_<T> (code and name in the first two columns);
-- a table without one gets an empty lkp_<T> first, so it gives no rows and no error.
-- KreditStatus by @Opc_Param_Int (a-specifkredit, a-pregledkredit, a-kreditskaladatum): 1 the
-- open statuses (list "Status", DaliZatvoren not D), 2 the closed ones (list "Zatv", D), else all.
-- @Opc_Param_Int 5 (the client screens' list of salesmen) has no column to choose by in the
-- stand-in's tables: the whole list is given.
CREATE VIEW IF NOT EXISTS [lkp_{@Tabela}] AS SELECT NULL AS Sifra, NULL AS Ime, NULL AS Ime2 WHERE 0;
SELECT CAST(Sifra AS TEXT) AS Sifra_oe, Ime AS Imeorg, NULL AS Sifra_dok, NULL AS Imedok, NULL AS Sifra_nal, NULL AS Imenal, NULL AS AnalKupDob FROM MaticPregled_Podelbi WHERE lower(Tabela) = lower(rtrim(@Tabela))
UNION ALL SELECT CAST(Sifra AS TEXT), Ime, NULL, NULL, NULL, NULL, NULL FROM [lkp_{@Tabela}] WHERE lower(rtrim(@Tabela)) NOT IN ('orged', 'tipdok', 'tipnal', 'tippercenovnik', 'kreditstatus') AND NOT EXISTS (SELECT 1 FROM MaticPregled_Podelbi WHERE lower(Tabela) = lower(rtrim(@Tabela)))
UNION ALL SELECT CAST(Status_Kredit AS TEXT), ImeStatusKredit, NULL, NULL, NULL, NULL, NULL FROM KreditStatus WHERE lower(rtrim(@Tabela)) = 'kreditstatus'
  AND CASE CAST(@Opc_Param_Int AS INTEGER) WHEN 1 THEN IFNULL(DaliZatvoren, 'N') <> 'D' WHEN 2 THEN DaliZatvoren = 'D' ELSE 1 END
UNION ALL SELECT Sifra_oe, Imeorg, NULL, NULL, NULL, NULL, NULL FROM OrgEd WHERE rtrim(@Tabela) = 'OrgEd'
UNION ALL SELECT Sifra_dok, Imedok, Sifra_dok, Imedok, NULL, NULL, AnalKupDob FROM TipDok WHERE rtrim(@Tabela) = 'TipDok'
UNION ALL SELECT NULL, NULL, NULL, NULL, Sifra_nal, Imenal, NULL FROM TipNal WHERE rtrim(@Tabela) = 'TipNal'
UNION ALL SELECT Sifra_TipC, ImeTipC, NULL, NULL, NULL, NULL, NULL FROM TipPerCenovnik WHERE rtrim(@Tabela) = 'TipPerCenovnik';
