-- Stand-in for SQL Server: procedure sp_BrisiKomintPat @Sifra_Kup, @Sifra_Obj: the salesmen given
-- a client (@Sifra_Obj NULL, BazaKomint) or one of its objects (BazaKObj) go, before a change writes
-- them again (sp_ZacuvajKomintPat) and with the client or object (a-komint, a-kobjekt).
DELETE FROM KomintPat WHERE Sifra_Kup = rtrim(@Sifra_Kup)
  AND ((Sifra_Obj IS NULL AND @Sifra_Obj IS NULL) OR Sifra_Obj = @Sifra_Obj);
