-- Stand-in for SQL Server: procedure sp_PregledNaObjekti, the clients' objects (a-pregobj,
-- PodgPrObjekti -> IzvMatic.PregObjekti, layout crPreglObjekti): each trading object of a client
-- (KObj) with its name, address, phone and sales agent; a client with no objects of its own shows
-- once as its object 0 at its own address. Filters: the code range, the divisions Kdrugo1..5, city,
-- agent, client type letter, region, level and active, on the object's own value where it has one,
-- otherwise the client's.
SELECT k.Sifra_Kup, k.ImeKup, IFNULL(o.Sifra_Obj, 0) AS Sifra_Obj, IFNULL(o.ImeObj, k.ImeKup) AS ImeObj,
       IFNULL(IFNULL(o.Adresa, k.Adresa), '') AS Adresa, IFNULL(IFNULL(o.SMesto, k.SMesto), '') AS SMesto,
       IFNULL(IFNULL(o.Telefon, k.Telefon), '') AS Telefon, IFNULL(IFNULL(o.Sifra_pat, k.Sifra_Pat), '') AS Sifra_Pat
FROM Komint k LEFT JOIN KObj o ON o.Sifra_Kup = k.Sifra_Kup
WHERE (@Sifra_Kup_Od IS NULL OR k.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR k.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@KDrugo1 IS NULL OR IFNULL(o.KDrugo1, k.Kdrugo1) = @KDrugo1) AND (@KDrugo2 IS NULL OR IFNULL(o.KDrugo2, k.Kdrugo2) = @KDrugo2)
  AND (@KDrugo3 IS NULL OR IFNULL(o.KDrugo3, k.Kdrugo3) = @KDrugo3) AND (@KDrugo4 IS NULL OR IFNULL(o.KDrugo4, k.Kdrugo4) = @KDrugo4)
  AND (@KDrugo5 IS NULL OR IFNULL(o.KDrugo5, k.Kdrugo5) = @KDrugo5)
  AND (@Sifra_Grad IS NULL OR IFNULL(o.Sifra_Grad, k.Sifra_Grad) = @Sifra_Grad)
  AND (@Sifra_Pat IS NULL OR IFNULL(o.Sifra_pat, k.Sifra_Pat) = @Sifra_Pat)
  AND (@TipKup IS NULL OR instr(@TipKup, IFNULL(o.TipKup, k.TipKup)) > 0)
  AND (@Sifra_Reg IS NULL OR IFNULL(o.Sifra_reg, k.Sifra_reg) = @Sifra_Reg)
  AND (@Sifra_Nivo IS NULL OR IFNULL(o.Sifra_nivo, k.Sifra_Nivo) = @Sifra_Nivo)
  AND (@Aktiven IS NULL OR IFNULL(IFNULL(o.Aktiven, k.Aktiven), 'D') = @Aktiven)
ORDER BY k.Sifra_Kup, IFNULL(o.Sifra_Obj, 0);
