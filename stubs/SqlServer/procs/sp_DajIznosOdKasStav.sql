-- Stand-in for SQL Server: procedure sp_DajIznosOdKasStav (a-azurdok with Konfig daliavtkont 'D', a rule of
-- amount kind "blagajna" split by divisions, obrKniz.NajdiIznosOdKasStav): the cash book items (KasStav) of
-- the cash books of type @Sifra_Nal dated @Datum_Nal (Nalozi) of unit @Sifra_OE on account @Kto_Anal not
-- yet posted (Proknizen not 'D'), one row each with its KStaID; @Iznos their total on side @DP ('D' debit,
-- else credit).
SELECT k.KStaID, k.Sifra_Nal, k.Broj_Nal, k.Dolzi, k.Pobaruva,
       (SELECT IFNULL(SUM(CASE WHEN @DP = 'D' THEN x.Dolzi ELSE x.Pobaruva END), 0) FROM KasStav x JOIN Nalozi m ON m.Sifra_Nal = x.Sifra_Nal AND m.Broj_Nal = x.Broj_Nal
        WHERE x.Sifra_Nal = CAST(@Sifra_Nal AS INT) AND date(m.Datum_Nal) = date(@Datum_Nal) AND x.Kto_Anal = @Kto_Anal
          AND (x.Sifra_OE = CAST(@Sifra_OE AS INT) OR x.Sifra_OE IS NULL) AND IFNULL(x.Proknizen, '') <> 'D') AS Iznos
FROM KasStav k JOIN Nalozi n ON n.Sifra_Nal = k.Sifra_Nal AND n.Broj_Nal = k.Broj_Nal
WHERE k.Sifra_Nal = CAST(@Sifra_Nal AS INT) AND date(n.Datum_Nal) = date(@Datum_Nal) AND k.Kto_Anal = @Kto_Anal
  AND (k.Sifra_OE = CAST(@Sifra_OE AS INT) OR k.Sifra_OE IS NULL) AND IFNULL(k.Proknizen, '') <> 'D'
ORDER BY k.KStaID;
