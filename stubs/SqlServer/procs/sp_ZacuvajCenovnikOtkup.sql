-- Stand-in for SQL Server: procedure sp_ZacuvajCenovnikOtkup, one row of a purchase price list
-- (a-cenovnikotkup, BazaCenovnikOtkup.DodatnoNov): a fat level and its price, a protein level and its.
INSERT INTO CenovnikOtkup (Sifra_Art, Vazi_Od, Vrednost1, Cena, Vrednost2, Cena2, DanCena)
VALUES (@Sifra_Art, date(@Vazi_Od), @Vrednost1, @Cena, @Vrednost2, @Cena2, @DanCena);
