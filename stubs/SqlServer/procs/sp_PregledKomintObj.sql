-- Stand-in for SQL Server: procedure sp_PregledKomintObj, the clients for labels (PecEtik: customer
-- labels, a-etik_komint): per client (Komint) each of its trading objects (KObj) with its code, name
-- and sales agent (the object's own, else the client's; @PatSamoOdObj 'D': only the object's), a
-- client without objects once as object 0. Filters: the code range, the divisions Kdrugo1..5
-- (@Podelba1..5), city, agent, client type letter (@TipKup) and type (@Sifra_Tip), price, region,
-- level, active and may-deliver flags; @AktivenObj the objects' active flag; @SoPromet 'D' keeps the
-- clients with a document since @Promet_Datum_Od. @Podred 'S' orders by code, otherwise by name.
SELECT k.Sifra_Kup, k.ImeKup, IFNULL(o.Sifra_Obj, 0) AS Sifra_Obj, IFNULL(o.ImeObj, '') AS ImeObj,
       CASE WHEN IFNULL(@PatSamoOdObj, 'N') = 'D' THEN IFNULL(o.Sifra_pat, '') ELSE IFNULL(o.Sifra_pat, IFNULL(k.Sifra_Pat, '')) END AS Sifra_Pat,
       IFNULL(o.Adresa, k.Adresa) AS Adresa, IFNULL(o.SMesto, k.SMesto) AS SMesto
FROM Komint k LEFT JOIN KObj o ON o.Sifra_Kup = k.Sifra_Kup
WHERE (@Komint_Od IS NULL OR k.Sifra_Kup >= @Komint_Od) AND (@Komint_Do IS NULL OR k.Sifra_Kup <= @Komint_Do)
  AND (@Podelba1 IS NULL OR k.Kdrugo1 = @Podelba1) AND (@Podelba2 IS NULL OR k.Kdrugo2 = @Podelba2)
  AND (@Podelba3 IS NULL OR k.Kdrugo3 = @Podelba3) AND (@Podelba4 IS NULL OR k.Kdrugo4 = @Podelba4)
  AND (@Podelba5 IS NULL OR k.Kdrugo5 = @Podelba5)
  AND (@Grad IS NULL OR k.Sifra_Grad = @Grad) AND (@Patnik IS NULL OR k.Sifra_Pat = @Patnik)
  AND (@TipKup IS NULL OR instr(@TipKup, k.TipKup) > 0) AND (@Sifra_Tip IS NULL OR k.Sifra_Tip = @Sifra_Tip)
  AND (@KojaCena IS NULL OR k.KojaCena = @KojaCena) AND (@Sifra_Reg IS NULL OR k.Sifra_reg = @Sifra_Reg)
  AND (@Sifra_Nivo IS NULL OR k.Sifra_Nivo = @Sifra_Nivo)
  AND (@Aktiven IS NULL OR IFNULL(k.Aktiven, 'D') = @Aktiven)
  AND (@AktivenObj IS NULL OR o.Sifra_Kup IS NULL OR IFNULL(o.Aktiven, 'D') = @AktivenObj)
  AND (@MozeIsporaka IS NULL OR IFNULL(k.MozeIsporaka, 'D') = @MozeIsporaka)
  AND (IFNULL(@SoPromet, 'N') <> 'D' OR EXISTS (SELECT 1 FROM Dokr d WHERE d.Sifra_Kup = k.Sifra_Kup
       AND (@Promet_Datum_Od IS NULL OR d.Datum_dok >= date(@Promet_Datum_Od))))
ORDER BY CASE WHEN @Podred = 'S' THEN k.Sifra_Kup ELSE k.ImeKup END, k.Sifra_Kup, o.Sifra_Obj;
