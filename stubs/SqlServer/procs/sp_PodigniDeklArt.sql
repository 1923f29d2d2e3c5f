-- Stand-in for SQL Server: procedure sp_PodigniDeklArt @Sifra_Art, @Ozn (BazaDeklArt.Podigni, a-devnar
-- with Konfig dalideklart D: the declaration mark typed on an item): the article's declaration
-- with that mark; no row when the article has none.
SELECT Sifra_Art, Ozn, DeklTekst, Sifra_KatPak, ImeArt, Upatstvo, FileTmp FROM DeklArt WHERE Sifra_Art = @Sifra_Art AND Ozn = @Ozn;
