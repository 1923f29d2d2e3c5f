-- Stand-in for SQL Server: procedure SP_DajRabat_Kup_Podel @Sifra_Kup, @Sifra_art, @KojaPodel,
-- @uces OUTPUT, @uces2 OUTPUT, @uces3 OUTPUT (MaskDokrStavki.VidiRabatKomPoPodgrSpec, a-matdok with
-- Konfig cenkompodgr_spec D and cenkompodgr_kojapodel 1 or 2: an invoice item's discount): the
-- client's own discounts (CenPoPodgr with the client's code as TipKup, a-cenkompodgr) for the
-- article's division (kind A: Drugo1 or Drugo2 as @KojaPodel names, else Drugo7), else for its
-- subgroup (kind B), else for its group (kind C); none gives 0.
SELECT IFNULL(MAX(p.Uces), 0) AS uces, IFNULL(MAX(p.Uces2), 0) AS uces2, IFNULL(MAX(p.Uces3), 0) AS uces3
FROM (SELECT p.* FROM CenPoPodgr p JOIN KatArt a ON a.Sifra_Art = rtrim(@Sifra_art) LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.sifra_podg
      WHERE p.TipKup = rtrim(@Sifra_Kup)
        AND ((p.Tip_Podelba = 'A' AND ltrim(p.Sifra_Podelba, '0') = ltrim(CAST(CASE rtrim(IFNULL(@KojaPodel, '')) WHEN '1' THEN a.Drugo1 WHEN '2' THEN a.Drugo2 ELSE a.Drugo7 END AS TEXT), '0'))
          OR (p.Tip_Podelba = 'B' AND p.Sifra_Podelba = a.sifra_podg)
          OR (p.Tip_Podelba = 'C' AND p.Sifra_Podelba = g.Sifra_Gr))
      ORDER BY p.Tip_Podelba LIMIT 1) p;
