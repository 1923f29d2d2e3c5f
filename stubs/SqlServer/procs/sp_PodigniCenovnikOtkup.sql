-- Stand-in for SQL Server: procedure sp_PodigniCenovnikOtkup, the rows of one purchase price list
-- (a-cenovnikotkup, BazaCenovnikOtkup) by article and start date; none when it is new.
SELECT Sifra_Art, Vazi_Od, Vrednost1, Cena, Vrednost2, Cena2, DanCena FROM CenovnikOtkup
WHERE Sifra_Art = @Sifra_Art AND Vazi_Od = date(@Vazi_Od) ORDER BY Vrednost1, Vrednost2;
