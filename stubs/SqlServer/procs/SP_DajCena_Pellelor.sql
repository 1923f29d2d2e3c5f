-- Stand-in for SQL Server: procedure SP_DajCena_Pellelor (the document items of steel sold by piece and
-- kilogram with Konfig konv_zelezo 'D', rtnZelez.CeniDaj: MaskDokrStavki, MaskDevKalk): the article
-- @Sifra_Art's prices and weights from the catalogue: wholesale (DogCena as GolCena) and retail price,
-- kilograms a piece (Tezina as KgrKomRealno), centimetres a piece (KolkuDrg), kilograms a metre as
-- weighed (Tezina over the piece's metres) and by the catalogue (Koef as KgrMetKatart), the tolerance
-- in % (ProcAlk), the price a kilogram (GotCena) and the fixed price a piece (SpeCena as DogCenaFix).
SELECT Sifra_Art, DogCena AS GolCena, MalCena, Tezina AS KgrKomRealno,
       CASE WHEN IFNULL(KolkuDrg, 0) <> 0 THEN ROUND(Tezina * 100.0 / KolkuDrg, 4) ELSE 0 END AS KgrMet,
       Koef AS KgrMetKatart, ProcAlk, KolkuDrg, GotCena, IFNULL(SpeCena, 0) AS DogCenaFix
FROM KatArt WHERE Sifra_Art = @Sifra_Art;
