-- Stand-in for SQL Server: procedure sp_RandemanPoSostavKontr, the yield by recipe (a-rand_GR): the
-- finished articles received ('V') into the units of plant @KoiOEPogon (SGrOrg) in the period, whose
-- item's control number names a stored recipe (plain, or after a control-number prefix such as KK>),
-- one row a product, recipe and material: the quantity made, the material's quantity a batch of
-- Za_Kolku takes, its share of the batch's materials in %, and what the quantity made took of it.
-- Filters (a null one lets everything through): articles (@KoiArt, a list such as '003001', '003002'),
-- recipe (@KontrSer), client and object, unit, document type and number range.
SELECT p.Sifra_Art, a.ImeArt, p.KontrSer, p.Kolic, s.Sifra_Sur, k.ImeArt AS ImeSur, k.EdMera AS EdMeraSur,
    s.Ima_Kolic, s.Za_Kolku,
    ROUND(s.Ima_Kolic * 100.0 / (SELECT SUM(x.Ima_Kolic) FROM SostavKontr x WHERE x.Sifra_Art = s.Sifra_Art AND x.KontrSer = s.KontrSer), 2) AS Udel,
    ROUND(p.Kolic * s.Ima_Kolic / s.Za_Kolku, 4) AS Potrebno
FROM (SELECT st.Sifra_Art, CASE WHEN substr(st.KontrSer, 3, 1) = '>' THEN substr(st.KontrSer, 4) ELSE st.KontrSer END AS KontrSer,
          SUM(st.Kolic) AS Kolic
      FROM Stavr st JOIN Dokr d ON d.DokrID = st.DokrID
      WHERE st.VlIzl = 'V' AND d.Sifra_oe IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @KoiOEPogon)
        AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
        AND (@KoiArt IS NULL OR ',' || REPLACE(REPLACE(@KoiArt, '''', ''), ' ', '') || ',' LIKE '%,' || st.Sifra_Art || ',%')
        AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup) AND (@Sifra_Obj IS NULL OR d.Sifra_Obj = @Sifra_Obj)
        AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE) AND (@Sifra_Dok IS NULL OR d.Sifra_dok = @Sifra_Dok)
        AND (@Broj_Dok_Od IS NULL OR d.Broj_dok >= @Broj_Dok_Od) AND (@Broj_Dok_Do IS NULL OR d.Broj_dok <= @Broj_Dok_Do)
      GROUP BY 1, 2) p
    JOIN SostavKontr s ON s.Sifra_Art = p.Sifra_Art AND s.KontrSer = p.KontrSer
    LEFT JOIN KatArt a ON a.Sifra_Art = p.Sifra_Art LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Sur
WHERE @KontrSer IS NULL OR p.KontrSer = @KontrSer
ORDER BY p.Sifra_Art, p.KontrSer, s.rowid;
