-- Stand-in for SQL Server: procedure sp_KnigaTrg, the trade book of unit @Sifra_OE (a-trg_kniga,
-- IzvMater.TrgKniga): its entries (view TrgKnigaStavki) from @Datum_Od to @Datum_Do, the price
-- changes of the types asked for (@Dali_902, @Dali_903, @Dali_904 'D'), after a first row carrying
-- over what the book holds from its opening @Datum_Otv up to @Datum_Od. The carried totals are
-- also the OUTPUT parameters the report's header shows: @ProdVredn the fiscal sales, @VkalkDan and
-- @ObvrskaDan the tax taken in and given out, @VrednProd the value given out, @NabVred its
-- purchase value and @Uplata_Dr the value taken in.
-- Not read: @PrenStornoVlez (the screen's "p-pren_svlez", ticked unless cleared), @PecFisc_PoDatPec
-- (Konfig KnTrg_PecFisc), @RazlCeniSamoTKdok ("m-samotrgkniga": price changes only of documents
-- kept for the trade book) and @PoNabCenaStavr (Konfig TrgKniga_PoNabCenaStavr): the view's entries
-- carry no cancellation, fiscal print day or trade-book mark to choose by, and their purchase value
-- is already the items'. @Iskluci_Sifri_Prim (Konfig iskluci_sifri_prim) is a firm's list the
-- program passes on without telling what its codes are.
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
