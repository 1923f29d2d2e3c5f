-- Stand-in for SQL Server: procedure sp_AnalPopis_Inventar (a-popA_inventar, report
-- crAnalPopisInv): the points of sale placed with clients (client @Sifra_Kup, kind @TipProdM,
-- representative @Sifra_Pat; NULL for all) against the inventory lists of unit @Sifra_OE dated
-- @Datum_Od..@Datum_Do, numbered @BrojInvP_Od..@BrojInvP_Do: @Popisani 'D' those found on a
-- list, @NePopisani 'D' those not found, @PrikSitePM 'D' all, each with the times found.
-- @SoStavki: always 'D' from its only caller (PodgPopisInventar).
SELECT c.* FROM (
    SELECT m.Sifra_Mest, IFNULL(m.Opis, '') AS Opis, m.Sifra_Kup, IFNULL(k.ImeKup, '') AS ImeKup, m.Sif_TipProdM, m.Sifra_Pat,
           (SELECT COUNT(*) FROM InvPopis i
            WHERE i.Sifra_Mest = m.Sifra_Mest AND IFNULL(i.Popis, 0) > 0
              AND (@Sifra_OE IS NULL OR i.Sifra_Oe = @Sifra_OE)
              AND (@Datum_Od IS NULL OR date(i.Datum_InvP) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(i.Datum_InvP) <= date(@Datum_Do))
              AND (@BrojInvP_Od IS NULL OR i.BrojInvP >= @BrojInvP_Od) AND (@BrojInvP_Do IS NULL OR i.BrojInvP <= @BrojInvP_Do)) AS Popisan
    FROM ProdMest m LEFT JOIN Komint k ON k.Sifra_Kup = m.Sifra_Kup
    WHERE IFNULL(m.Sifra_Kup, '') <> '' AND (@Sifra_Kup IS NULL OR m.Sifra_Kup = @Sifra_Kup)
      AND (@TipProdM IS NULL OR m.Sif_TipProdM = @TipProdM) AND (@Sifra_Pat IS NULL OR m.Sifra_Pat = @Sifra_Pat)
) c
WHERE @PrikSitePM = 'D' OR (@Popisani = 'D' AND c.Popisan > 0) OR (@NePopisani = 'D' AND c.Popisan = 0)
ORDER BY c.Sifra_Kup, c.Sifra_Mest;
