-- Stand-in for SQL Server: procedure sp_PregledKomint, the clients list (a-pregkomint, PodgPregKomint
-- "PREG" -> IzvMatic.PregKomint): per client (Komint) its code, name, address, city, phone, tax
-- number and sales agent. Filters: the code range, the divisions Kdrugo1..7 (@Podelba1..7; @KFPodN
-- 'D' keeps the clients outside that division instead), city, agent, client type letter (@TipKup) and
-- type (@Sifra_Tip), price, region, level, active and may-deliver flags; @SoPromet 'D' keeps the
-- clients with a document since @Promet_Datum_Od. @Podred 'S' orders by code, otherwise by name.
-- @PovekeBanki (the site's PovekeSmetki: clients with several bank accounts) changes nothing: the
-- list shows no bank account.
SELECT k.Sifra_Kup, k.ImeKup, IFNULL(k.Adresa, '') AS Adresa, IFNULL(k.SMesto, '') AS SMesto,
       IFNULL(k.Telefon, '') AS Telefon, IFNULL(k.Danocen, '') AS Danocen, IFNULL(k.Sifra_Pat, '') AS Sifra_Pat,
       IFNULL(k.Aktiven, 'D') AS Aktiven
FROM Komint k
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
  AND (IFNULL(@SoPromet, 'N') <> 'D' OR EXISTS (SELECT 1 FROM Dokr d WHERE d.Sifra_Kup = k.Sifra_Kup
       AND (@Promet_Datum_Od IS NULL OR d.Datum_dok >= date(@Promet_Datum_Od))))
ORDER BY CASE WHEN @Podred = 'S' THEN k.Sifra_Kup ELSE k.ImeKup END, k.Sifra_Kup;
