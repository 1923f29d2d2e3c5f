-- Stand-in for SQL Server: procedure sp_PodigniKomintPat @Sifra_Kup, @Sifra_Obj: the salesmen given
-- a client (@Sifra_Obj NULL, BazaKomint) or one of its objects (BazaKObj), in the order given.
SELECT Sifra_Pat FROM KomintPat WHERE Sifra_Kup = rtrim(@Sifra_Kup)
  AND ((Sifra_Obj IS NULL AND @Sifra_Obj IS NULL) OR Sifra_Obj = @Sifra_Obj)
ORDER BY rowid;
