-- Stand-in for SQL Server: procedure sp_PregledNaObjekti, the clients' objects (a-pregobj,
-- PodgPrObjekti -> IzvMatic.PregObjekti, layout crPreglObjekti). The stand-in keeps no client objects
-- (as in sp_PregledKomintObj), so each client (Komint) is its own object 0 at its own address. Filters:
-- the code range, the divisions Kdrugo1..5, city, agent, client type letter, region, level and active.
SELECT k.Sifra_Kup, k.ImeKup, 0 AS Sifra_Obj, k.ImeKup AS ImeObj, IFNULL(k.Adresa, '') AS Adresa,
       IFNULL(k.SMesto, '') AS SMesto, IFNULL(k.Telefon, '') AS Telefon, IFNULL(k.Sifra_Pat, '') AS Sifra_Pat
FROM Komint k
WHERE (@Sifra_Kup_Od IS NULL OR k.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR k.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@KDrugo1 IS NULL OR k.Kdrugo1 = @KDrugo1) AND (@KDrugo2 IS NULL OR k.Kdrugo2 = @KDrugo2)
  AND (@KDrugo3 IS NULL OR k.Kdrugo3 = @KDrugo3) AND (@KDrugo4 IS NULL OR k.Kdrugo4 = @KDrugo4)
  AND (@KDrugo5 IS NULL OR k.Kdrugo5 = @KDrugo5)
  AND (@Sifra_Grad IS NULL OR k.Sifra_Grad = @Sifra_Grad) AND (@Sifra_Pat IS NULL OR k.Sifra_Pat = @Sifra_Pat)
  AND (@TipKup IS NULL OR instr(@TipKup, k.TipKup) > 0)
  AND (@Sifra_Reg IS NULL OR k.Sifra_reg = @Sifra_Reg)
  AND (@Sifra_Nivo IS NULL OR k.Sifra_Nivo = @Sifra_Nivo)
  AND (@Aktiven IS NULL OR IFNULL(k.Aktiven, 'D') = @Aktiven)
ORDER BY k.Sifra_Kup;
