-- Stand-in for SQL Server: procedure sp_PodigniKnigaTrg @InterenBr (BazaKnigaTrg): the stored entry of the trade book.
SELECT * FROM KnigaTrg WHERE InterenBr = @InterenBr;
