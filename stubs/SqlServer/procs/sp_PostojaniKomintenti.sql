-- Stand-in for SQL Server: procedure sp_PostojaniKomintenti (a-pregkomint with "Kl sekoj mes",
-- PodgPregKomint -> IzvMatic.PregKomint): the clients (Komint) who took goods (documents Dokr with
-- VlIzl I) in every month from @Mesec_Od to @Mesec_Do of the current year, with how many documents
-- and their value (Toc200); the salesman is the client's own (Komint.Sifra_Pat), or with
-- @Patnik_OdKomintPat 'N' the salesman of the documents. Filters as sp_PregledKomint: the code range,
-- the divisions Kdrugo1..7 (@Podelba1..7; @KFPodN 'D' the clients outside that division), city, agent,
-- client type letter and type, price, region, level, active and may-deliver flags.
WITH D AS (
    SELECT d.Sifra_Kup, CAST(strftime('%m', d.Datum_dok) AS INTEGER) AS Mes, d.Sifra_Pat, d.Toc200
    FROM Dokr d
    WHERE d.VlIzl = 'I' AND strftime('%Y', d.Datum_dok) = strftime('%Y', 'now')
      AND CAST(strftime('%m', d.Datum_dok) AS INTEGER) BETWEEN COALESCE(@Mesec_Od, 1) AND COALESCE(@Mesec_Do, 12))
SELECT k.Sifra_Kup, k.ImeKup, IFNULL(k.SMesto, '') AS SMesto,
       CASE WHEN IFNULL(@Patnik_OdKomintPat, 'D') = 'N' THEN MAX(D.Sifra_Pat) ELSE k.Sifra_Pat END AS Sifra_Pat,
       COUNT(DISTINCT D.Mes) AS BrMeseci, COUNT(*) AS BrDok, ROUND(SUM(IFNULL(D.Toc200, 0)), 2) AS Iznos
FROM Komint k
JOIN D ON D.Sifra_Kup = k.Sifra_Kup
WHERE (@Komint_Od IS NULL OR k.Sifra_Kup >= @Komint_Od) AND (@Komint_Do IS NULL OR k.Sifra_Kup <= @Komint_Do)
  AND (@Podelba1 IS NULL OR (IFNULL(@KFPod1, 'N') = 'D') <> (k.Kdrugo1 = @Podelba1))
  AND (@Podelba2 IS NULL OR (IFNULL(@KFPod2, 'N') = 'D') <> (k.Kdrugo2 = @Podelba2))
  AND (@Podelba3 IS NULL OR (IFNULL(@KFPod3, 'N') = 'D') <> (k.Kdrugo3 = @Podelba3))
  AND (@Podelba4 IS NULL OR (IFNULL(@KFPod4, 'N') = 'D') <> (k.Kdrugo4 = @Podelba4))
  AND (@Podelba5 IS NULL OR (IFNULL(@KFPod5, 'N') = 'D') <> (k.Kdrugo5 = @Podelba5))
  AND (@Podelba6 IS NULL OR (IFNULL(@KFPod6, 'N') = 'D') <> (k.Kdrugo6 = @Podelba6))
  AND (@Podelba7 IS NULL OR (IFNULL(@KFPod7, 'N') = 'D') <> (k.Kdrugo7 = @Podelba7))
  AND (@Grad IS NULL OR k.Sifra_Grad = @Grad) AND (@Patnik IS NULL OR k.Sifra_Pat = @Patnik)
  AND (@TipKup IS NULL OR instr(@TipKup, k.TipKup) > 0) AND (@Sifra_Tip IS NULL OR k.Sifra_Tip = @Sifra_Tip)
  AND (@KojaCena IS NULL OR k.KojaCena = @KojaCena) AND (@Sifra_Reg IS NULL OR k.Sifra_reg = @Sifra_Reg)
  AND (@Sifra_Nivo IS NULL OR k.Sifra_Nivo = @Sifra_Nivo)
  AND (@Aktiven IS NULL OR IFNULL(k.Aktiven, 'D') = @Aktiven)
  AND (@MozeIsporaka IS NULL OR IFNULL(k.MozeIsporaka, 'D') = @MozeIsporaka)
GROUP BY k.Sifra_Kup
HAVING COUNT(DISTINCT D.Mes) = COALESCE(@Mesec_Do, 12) - COALESCE(@Mesec_Od, 1) + 1
ORDER BY k.Sifra_Kup;
