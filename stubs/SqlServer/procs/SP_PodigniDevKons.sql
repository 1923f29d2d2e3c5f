-- Stand-in for SQL Server: procedure SP_PodigniDevKons (BazaKonsDok.Smesti: a-konsdok, and the
-- currency calculation and the postings that take a consignment document over): the header of
-- consignment document @Sifra_oe/@Sifra_Dok/@Broj_Kons from DevKons.
SELECT d.* FROM DevKons d WHERE d.Sifra_OE = @Sifra_oe AND d.Sifra_Dok = @Sifra_Dok AND d.Broj_Kons = @Broj_Kons;
