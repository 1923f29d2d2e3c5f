-- Stand-in for SQL Server: procedure sp_cen_kup_podel [@Sifra_Kup] [, @Sifra_Kup_Do], @KojaPodel and
-- optional @Sifra_Podg (IzvEdnost.CenKomintKombiniran "C", a-cenkompodgr-site): the commercial
-- conditions of the clients in the range, each discount they have: their own (a-cenkompodgr,
-- CenPoPodgr with the client's code as TipKup, Izvor K: A category, B subgroup, C group) and those
-- of their client type (a-cenpodgr, Izvor T: P subgroup, B brand) not overridden by their own.
-- @Kto, @Sifra_Art_Od/Do, @Sifra_Gr, @Lokacija, @Sifra_Tar, @Sifra_Brand, @Sifra_ZBrand: the caller sends
-- them only when filled, and a-cenkompodgr-site (PodgCenPoKomint "C") shows none of those fields.
WITH u AS (
    SELECT c.Sifra_Kup, c.ImeKup, c.TipKup, 'K' AS Izvor, x.Tip_Podelba, x.Sifra_Podelba, x.Uces, x.Uces2
    FROM Komint c JOIN CenPoPodgr x ON x.TipKup = c.Sifra_Kup
    UNION ALL
    SELECT c.Sifra_Kup, c.ImeKup, c.TipKup, 'T', x.Tip_Podelba, x.Sifra_Podelba, x.Uces, x.Uces2
    FROM Komint c JOIN CenPoPodgr x ON x.TipKup = c.TipKup AND IFNULL(c.TipKup, '') <> ''
    WHERE NOT EXISTS (SELECT 1 FROM CenPoPodgr o WHERE o.TipKup = c.Sifra_Kup AND x.Tip_Podelba = 'P' AND o.Tip_Podelba = 'B' AND o.Sifra_Podelba = x.Sifra_Podelba)
)
SELECT u.*, CASE WHEN (u.Izvor = 'T' AND u.Tip_Podelba = 'P') OR (u.Izvor = 'K' AND u.Tip_Podelba = 'B')
                    THEN (SELECT Ime_Podg FROM Podgrupi WHERE Sifra_Podg = u.Sifra_Podelba)
                 WHEN u.Izvor = 'K' AND u.Tip_Podelba = 'C' THEN (SELECT Ime_Gr FROM Grupi WHERE Sifra_Gr = u.Sifra_Podelba)
                 WHEN u.Izvor = 'T' AND u.Tip_Podelba = 'B' THEN (SELECT Ime FROM lkp_DrgPodel WHERE CAST(Sifra AS TEXT) = u.Sifra_Podelba)
                 ELSE (SELECT Ime FROM lkp_Drugo7 WHERE CAST(Sifra AS TEXT) = u.Sifra_Podelba) END AS ImePodelba
FROM u
WHERE (@Sifra_Kup IS NULL OR u.Sifra_Kup >= @Sifra_Kup) AND (IFNULL(@Sifra_Kup_Do, @Sifra_Kup) IS NULL OR u.Sifra_Kup <= IFNULL(@Sifra_Kup_Do, @Sifra_Kup))
  AND (@Sifra_Podg IS NULL OR (u.Tip_Podelba = CASE u.Izvor WHEN 'K' THEN 'B' ELSE 'P' END AND u.Sifra_Podelba = @Sifra_Podg))
ORDER BY u.Sifra_Kup, u.Izvor, u.Tip_Podelba, u.Sifra_Podelba;
