-- Stand-in for SQL Server: procedure sp_PodigniSostavPelveLin @Sifra_Art, @Sifra_Boja (a-sostav-t,
-- BazaPelveLinSostav.ParamPodigni): the bill of material of article @Sifra_Art in colour @Sifra_Boja,
-- one row (its key and the colour's name) when SostavPelveLin holds any material for it, else none.
SELECT s.Sifra_Art, s.Sifra_Boja, b.ImeBoja
FROM SostavPelveLin s LEFT JOIN Boja b ON b.Sifra_Boja = s.Sifra_Boja
WHERE s.Sifra_Art = @Sifra_Art AND s.Sifra_Boja = @Sifra_Boja
GROUP BY s.Sifra_Art, s.Sifra_Boja, b.ImeBoja;
