-- Stand-in for SQL Server: procedure sp_Pregled_IstorijaBlokKom (a-anal_blokkom, IzvMatic.AnalBlokKom):
-- the changes of the buyers' delivery state (IstorijaBlokKom) in a period, of a range of buyers and
-- their divisions, sorted by code (@Podred S), name (A) or date (D).
SELECT h.Sifra_Kup, k.ImeKup, h.Datum, h.Bese, h.MozeIsporaka, h.Avtomatski, k.Aktiven, k.MozeIsporaka AS Sega
FROM IstorijaBlokKom h
JOIN Komint k ON k.Sifra_Kup = h.Sifra_Kup
WHERE (@Datum_Od IS NULL OR date(h.Datum) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(h.Datum) <= date(@Datum_Do))
  AND (@Sifra_Kup_Od IS NULL OR h.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR h.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@KDrugo1 IS NULL OR CAST(k.Kdrugo1 AS INTEGER) = @KDrugo1) AND (@KDrugo2 IS NULL OR CAST(k.Kdrugo2 AS INTEGER) = @KDrugo2)
  AND (@KDrugo3 IS NULL OR CAST(k.Kdrugo3 AS INTEGER) = @KDrugo3) AND (@KDrugo4 IS NULL OR CAST(k.Kdrugo4 AS INTEGER) = @KDrugo4)
  AND (@KDrugo5 IS NULL OR CAST(k.Kdrugo5 AS INTEGER) = @KDrugo5) AND (@Sifra_Grad IS NULL OR CAST(k.Sifra_Grad AS INTEGER) = @Sifra_Grad)
  AND (@Sifra_Reg IS NULL OR CAST(k.Sifra_reg AS INTEGER) = @Sifra_Reg) AND (@Sifra_Tip IS NULL OR CAST(k.Sifra_Tip AS INTEGER) = @Sifra_Tip)
  AND (@TipKup IS NULL OR k.TipKup = @TipKup) AND (@Sifra_Nivo IS NULL OR k.Sifra_Nivo = @Sifra_Nivo)
  AND (@Sifra_Pat IS NULL OR CAST(k.Sifra_Pat AS INTEGER) = @Sifra_Pat) AND (@Aktiven IS NULL OR k.Aktiven = @Aktiven)
  AND (@MozeIsporaka IS NULL OR IFNULL(k.MozeIsporaka, 'D') = @MozeIsporaka)
ORDER BY CASE @Podred WHEN 'A' THEN k.ImeKup WHEN 'D' THEN h.Datum ELSE h.Sifra_Kup END, h.IstID;
