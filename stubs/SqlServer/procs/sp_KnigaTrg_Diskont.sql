-- Stand-in for SQL Server: procedure sp_KnigaTrg_Diskont, the trade book of a discount store
-- (a-trg_kniga_disk, IzvMater.TrgKniga2): the entries (view TrgKnigaStavki, every price change)
-- of unit @Sifra_OE and the units @Koi_Oe_Diskont ("1,4") from @Datum_Od to @Datum_Do, after a
-- row carrying over the book from @Datum_Otv; with @PrikaziSoMarza 'D' the margin of what was
-- given out (its value without tax less its purchase value). The carried totals are the OUTPUT
-- parameters, as sp_KnigaTrg's.
-- @MoraPecFisk (Konfig DiskOeMoraPecFisk N: sales need not be printed on the fiscal printer) is not
-- read: the book lists every sale alike, printed or not.
WITH s AS (
    SELECT * FROM TrgKnigaStavki
    WHERE (Sifra_OE = @Sifra_OE OR ',' || @Koi_Oe_Diskont || ',' LIKE '%,' || Sifra_OE || ',%')
      AND (@Datum_Otv IS NULL OR Datum >= date(@Datum_Otv)) AND (@Datum_Do IS NULL OR Datum <= date(@Datum_Do))),
p AS (SELECT * FROM s WHERE @Datum_Od IS NOT NULL AND Datum < date(@Datum_Od)),
k AS (
    SELECT 0 AS Red, NULL AS Sifra_OE, date(@Datum_Od) AS Datum, NULL AS Sifra_Dok, NULL AS Broj_Dok, 'Prenos' AS Opis,
           IFNULL(SUM(Zadolzuvanje), 0) AS Zadolzuvanje, IFNULL(SUM(VkalkDanok), 0) AS VkalkDanok, IFNULL(SUM(ObvrskaDanok), 0) AS ObvrskaDanok,
           IFNULL(SUM(Razdolzuvanje), 0) AS Razdolzuvanje, IFNULL(SUM(NabVrednost), 0) AS NabVrednost
    FROM p
    UNION ALL
    SELECT 1, Sifra_OE, Datum, Sifra_Dok, Broj_Dok, Opis, Zadolzuvanje, VkalkDanok, ObvrskaDanok, Razdolzuvanje, NabVrednost
    FROM s WHERE @Datum_Od IS NULL OR Datum >= date(@Datum_Od))
SELECT k.Sifra_OE, k.Datum, k.Sifra_Dok, k.Broj_Dok, k.Opis, k.Zadolzuvanje, k.VkalkDanok, k.ObvrskaDanok, k.Razdolzuvanje, k.NabVrednost,
       CASE WHEN @PrikaziSoMarza = 'D' THEN ROUND(k.Razdolzuvanje - k.ObvrskaDanok - k.NabVrednost, 2) ELSE 0 END AS Marza,
       SUM(k.Zadolzuvanje - k.Razdolzuvanje) OVER (ORDER BY k.Red, k.Datum, k.Sifra_OE, k.Sifra_Dok, k.Broj_Dok) AS Saldo,
       (SELECT IFNULL(SUM(Fiskalno), 0) FROM p) AS ProdVredn, (SELECT IFNULL(SUM(VkalkDanok), 0) FROM p) AS VkalkDan,
       (SELECT IFNULL(SUM(ObvrskaDanok), 0) FROM p) AS ObvrskaDan, (SELECT IFNULL(SUM(Razdolzuvanje), 0) FROM p) AS VrednProd,
       (SELECT IFNULL(SUM(NabVrednost), 0) FROM p) AS NabVred
FROM k
ORDER BY k.Red, k.Datum, k.Sifra_OE, k.Sifra_Dok, k.Broj_Dok;
