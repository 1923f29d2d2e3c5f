-- Stand-in for SQL Server: procedure sp_BrisiKnigaTrg @InterenBr (BazaKnigaTrg): deletes an entry of the trade book.
DELETE FROM KnigaTrg WHERE InterenBr = @InterenBr;
