-- Stand-in for SQL Server: procedure sp_Kart_Oe (IzvFin.KartOrgEd, PodgKartOrgEd a-kart_orged: the
-- debit/credit card of a unit): the clients' documents of unit @Sifra_OE (or the units @Koi_OE)
-- in the period, view KomintDok, on account @Kto, of the clients @Sifra_Kup_Od to @Sifra_Kup_Do;
-- the outputs @PrethDolzi and @PrethPobar carry the unit's debit and credit before @Datum_Dok_Od,
-- @PrethFakturi its invoices (documents with tax) before it. @VkluciPren 'N' leaves out the
-- transfers between units (documents for Sifra_Za 3).
SELECT d.Sifra_OE AS sifra_oe, d.Sifra_Dok AS sifra_dok, d.ImeDok AS imedok, d.Broj_Dok AS broj_dok, d.BrojDok AS brojdok,
       d.Datum_Dok AS datum_dok, d.Sifra_Kup AS sifra_kup, d.ImeKup AS imekup, d.Kto AS kto, d.Dolzi AS dolzi, d.Pobaruva AS pobaruva,
       p.Dolzi AS PrethDolzi, p.Pobaruva AS PrethPobar, p.Fakturi AS PrethFakturi
FROM KomintDok d,
     (SELECT COALESCE(SUM(Dolzi), 0) AS Dolzi, COALESCE(SUM(Pobaruva), 0) AS Pobaruva,
             COALESCE(SUM(CASE WHEN Danok1 + Danok2 <> 0 THEN Dolzi + Pobaruva ELSE 0 END), 0) AS Fakturi
      FROM KomintDok
      WHERE @Datum_Dok_Od IS NOT NULL AND Datum_Dok < @Datum_Dok_Od
        AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER)) AND (@Kto IS NULL OR Kto = @Kto)
        AND (@Sifra_Kup_Od IS NULL OR Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR Sifra_Kup <= @Sifra_Kup_Do)
        AND (IFNULL(@VkluciPren, 'D') <> 'N' OR IFNULL(Sifra_Za, '') <> '3')) p
WHERE (@Sifra_OE IS NULL OR d.Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@Koi_OE IS NULL OR ',' || replace(@Koi_OE, ' ', '') || ',' LIKE '%,' || d.Sifra_OE || ',%')
  AND (@Datum_Dok_Od IS NULL OR d.Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR d.Datum_Dok <= @Datum_Dok_Do)
  AND (@Kto IS NULL OR d.Kto = @Kto)
  AND (@Sifra_Kup_Od IS NULL OR d.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR d.Sifra_Kup <= @Sifra_Kup_Do)
  AND (IFNULL(@VkluciPren, 'D') <> 'N' OR IFNULL(d.Sifra_Za, '') <> '3')
ORDER BY d.Datum_Dok, d.Sifra_Dok, d.Broj_Dok;
