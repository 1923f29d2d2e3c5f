-- Stand-in for SQL Server: procedure sp_PodigniOznaka @Sifra_Art, @Ozn (BazaDeklArt.PodigniDodatno,
-- a-devnar with Konfig dalideklart D): the marking elements of the article's declaration, in the
-- order stored.
SELECT Ozn_Elem FROM Oznaka WHERE Sifra_Art = @Sifra_Art AND Ozn = @Ozn ORDER BY rowid;
