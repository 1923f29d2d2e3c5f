-- Stand-in for SQL Server: procedure sp_PreglCenovnikOtkup (a-preglcenovnikotkup): the purchase
-- price lists in force on @Vazi_Od (per article the latest start on or before it), of one article
-- or all (@Sifra_Art NULL); @Tip only picks the printed layout.
SELECT c.Sifra_Art, a.ImeArt, c.Vazi_Od, c.Vrednost1, c.Cena, c.Vrednost2, c.Cena2, c.DanCena
FROM CenovnikOtkup c LEFT JOIN KatArt a ON a.Sifra_Art = c.Sifra_Art
WHERE (@Sifra_Art IS NULL OR c.Sifra_Art = @Sifra_Art)
  AND c.Vazi_Od = (SELECT MAX(x.Vazi_Od) FROM CenovnikOtkup x WHERE x.Sifra_Art = c.Sifra_Art AND x.Vazi_Od <= date(@Vazi_Od))
ORDER BY c.Sifra_Art, c.Vrednost1, c.Vrednost2;
