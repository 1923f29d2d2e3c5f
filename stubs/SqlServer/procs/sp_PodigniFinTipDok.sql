-- Stand-in for SQL Server: procedure sp_PodigniFinTipDok, the financial document types (not
-- material ones) for the report screens' check lists (OpstChkListBox.PopolLstOdProcedura: code,
-- name, then every column of TipDok).
SELECT Sifra_dok AS Sifra, ImeDok AS Ime, * FROM TipDok WHERE IFNULL(DaliMater, 'N') <> 'D' ORDER BY Sifra_dok;
