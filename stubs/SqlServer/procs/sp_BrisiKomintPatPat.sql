-- Stand-in for SQL Server: procedure sp_BrisiKomintPatPat @Sifra_Pat: removes a salesman's clients
-- before they are written again, or on delete (a-komintpat).
DELETE FROM KomintPat WHERE Sifra_Pat = rtrim(@Sifra_Pat);
