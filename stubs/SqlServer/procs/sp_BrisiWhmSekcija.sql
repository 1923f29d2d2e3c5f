-- Stand-in for SQL Server: procedure sp_BrisiWhmSekcija, deletes a section (a renamed or cleared
-- grid row, or the detail editor's delete).
DELETE FROM WhmSekcija WHERE Sifra_Oe = @Sifra_Oe AND Solsalix_ID = @Solsalix_ID;
