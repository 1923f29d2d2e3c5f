-- Stand-in for SQL Server: procedure sp_KnigaTrg_CG, the trade book in Montenegro's form (a-trg_kniga
-- with Konfig drzava CG, IzvMater.TrgKniga, a shop's or a warehouse's report by the unit's kind): the
-- book sp_KnigaTrg keeps, from the same parameters and rows: the entries of unit @Sifra_OE (view
-- TrgKnigaStavki) from @Datum_Od to @Datum_Do with the price changes of the types asked for
-- (@Dali_902, @Dali_903, @Dali_904 'D'), after a first row carrying over what the book holds from its
-- opening @Datum_Otv up to @Datum_Od; the carried totals are also the OUTPUT parameters the report's
-- header shows (@ProdVredn, @VkalkDan, @ObvrskaDan, @VrednProd, @NabVred, @Uplata_Dr).
WITH s AS (
    SELECT * FROM TrgKnigaStavki
    WHERE Sifra_OE = @Sifra_OE AND (@Datum_Otv IS NULL OR Datum >= date(@Datum_Otv)) AND (@Datum_Do IS NULL OR Datum <= date(@Datum_Do))
      AND (Sifra_Razl = '' OR (Sifra_Razl = '902' AND @Dali_902 = 'D') OR (Sifra_Razl = '903' AND @Dali_903 = 'D') OR (Sifra_Razl = '904' AND @Dali_904 = 'D'))),
p AS (SELECT * FROM s WHERE @Datum_Od IS NOT NULL AND Datum < date(@Datum_Od)),
k AS (
    SELECT 0 AS Red, date(@Datum_Od) AS Datum, NULL AS Sifra_Dok, NULL AS Broj_Dok, 'Prenos' AS Opis,
           IFNULL(SUM(Zadolzuvanje), 0) AS Zadolzuvanje, IFNULL(SUM(VkalkDanok), 0) AS VkalkDanok, IFNULL(SUM(ObvrskaDanok), 0) AS ObvrskaDanok,
           IFNULL(SUM(Razdolzuvanje), 0) AS Razdolzuvanje, IFNULL(SUM(NabVrednost), 0) AS NabVrednost
    FROM p
    UNION ALL
    SELECT 1, Datum, Sifra_Dok, Broj_Dok, Opis, Zadolzuvanje, VkalkDanok, ObvrskaDanok, Razdolzuvanje, NabVrednost
    FROM s WHERE @Datum_Od IS NULL OR Datum >= date(@Datum_Od))
SELECT k.Datum, k.Sifra_Dok, k.Broj_Dok, k.Opis, k.Zadolzuvanje, k.VkalkDanok, k.ObvrskaDanok, k.Razdolzuvanje, k.NabVrednost,
       SUM(k.Zadolzuvanje - k.Razdolzuvanje) OVER (ORDER BY k.Red, k.Datum, k.Sifra_Dok, k.Broj_Dok) AS Saldo,
       (SELECT IFNULL(SUM(Fiskalno), 0) FROM p) AS ProdVredn, (SELECT IFNULL(SUM(VkalkDanok), 0) FROM p) AS VkalkDan,
       (SELECT IFNULL(SUM(ObvrskaDanok), 0) FROM p) AS ObvrskaDan, (SELECT IFNULL(SUM(Razdolzuvanje), 0) FROM p) AS VrednProd,
       (SELECT IFNULL(SUM(NabVrednost), 0) FROM p) AS NabVred, (SELECT IFNULL(SUM(Zadolzuvanje), 0) FROM p) AS Uplata_Dr
FROM k
ORDER BY k.Red, k.Datum, k.Sifra_Dok, k.Broj_Dok;
