-- Stand-in for SQL Server: procedure SP_ZacuvajDrugo7: a new seventh mark of articles (a-podel_art7, BazaDrugoX list 7: a formula; its characteristics go to TipKarakt).
INSERT INTO Drugo7 (Sifra_7, Ime_7, FormulaP) VALUES (@Sifra, @Ime, @FormulaP);
