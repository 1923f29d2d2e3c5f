-- Stand-in for SQL Server: procedure sp_cen_kombiniran @Sifra_Kup [, @Sifra_Kup_Do], @KojaPodel
-- and the optional filters of sp_cen_kom_izveden (IzvEdnost.CenKomintKombiniran, a-cen-komint-pregled):
-- the client's prices combined from the discounts of a-cenkompodgr, the client's own row for the
-- article's subgroup (B) or group (C) (CenPoPodgr with the client's code as TipKup) before its
-- client type's (a-cenpodgr: P subgroup, B brand); each article's base price as Konfig osn_cen_kom names it (M retail, G ready, else
-- wholesale) less those discounts.
WITH b AS (
    SELECT a.Sifra_Art, a.ImeArt, a.EdMera, a.Sifra_Podg, c.Sifra_Kup, c.ImeKup, c.TipKup,
           CASE rtrim(IFNULL((SELECT osn_cen_kom FROM Konfig), '')) WHEN 'M' THEN a.malcena WHEN 'G' THEN a.gotcena ELSE a.dogcena END AS Osn_Cena,
           COALESCE((SELECT x.Uces FROM CenPoPodgr x WHERE x.TipKup = c.Sifra_Kup AND ((x.Tip_Podelba = 'B' AND x.Sifra_Podelba = a.Sifra_Podg)
                         OR (x.Tip_Podelba = 'C' AND x.Sifra_Podelba = g.Sifra_Gr))),
                    (SELECT x.Uces FROM CenPoPodgr x WHERE x.TipKup = c.TipKup AND ((x.Tip_Podelba = 'P' AND x.Sifra_Podelba = a.Sifra_Podg)
                         OR (x.Tip_Podelba = 'B' AND x.Sifra_Podelba = CAST(a.sifra_drg AS TEXT)))), 0) AS Uces
    FROM Komint c JOIN KatArt a LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.Sifra_Podg
    WHERE (@Sifra_Kup IS NULL OR c.Sifra_Kup >= @Sifra_Kup) AND c.Sifra_Kup <= IFNULL(@Sifra_Kup_Do, @Sifra_Kup)
      AND (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)
      AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
      AND (@Lokacija IS NULL OR a.lokacija = @Lokacija) AND (@Sifra_Tar IS NULL OR a.sifra_tar = @Sifra_Tar)
      AND (@Sifra_Brand IS NULL OR a.sifra_drg = @Sifra_Brand) AND (@Kto IS NULL OR a.kto = @Kto)
)
SELECT b.*, ROUND(Osn_Cena * (1 - Uces / 100.0), 4) AS Cena FROM b ORDER BY Sifra_Kup, Sifra_Art;
