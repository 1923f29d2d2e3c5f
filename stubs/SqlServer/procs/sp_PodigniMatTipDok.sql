-- Stand-in for SQL Server: procedure sp_PodigniMatTipDok, the material document types for the
-- report screens' check lists (OpstChkListBox.PopolLstOdProcedura: code, name, then every column
-- of TipDok, as the lists keep only the types whose Sifra_Za, TipDok ... has the screen's value).
SELECT Sifra_dok AS Sifra, ImeDok AS Ime, * FROM TipDok WHERE DaliMater = 'D' ORDER BY Sifra_dok;
