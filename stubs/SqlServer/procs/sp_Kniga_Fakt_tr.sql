-- Stand-in for SQL Server: procedure sp_Kniga_Fakt_tr (IzvNal.KngFkt, PodgKnigaFakt a-knfakt
-- "Trosok" with Konfig drzava MK or unset, shown on the screen): the book of costs, the suppliers'
-- documents (Sifra_Za 2) in the cost journal types (Konfig listtipnaltros, the journal type codes
-- the option ticks, separated by commas; without them the book is empty): the clients' material
-- (Dokr) and financial (ANFINDOK) documents with tax (view KomintDok), as sp_Kniga_Fakt lists them,
-- by document and journal date, journal type and number, unit and account; the base is the amount
-- less its tax. Konfig Dokr_Vo_KnigaDDV (@Dok_Od_Dokr) N leaves the material documents out.
-- Not read: @Sifra_Za, always 1 from its only caller (the cost option is one of the book's
-- radio buttons, so the book goes as an output book) while the costs are the suppliers' (2);
-- @Dok_Od_KasStav and @DaliPrenIzlez (cash entries' documents and the carried outputs of the
-- VAT books), which the stand-in's cost book does not split off. @KojaKnigaFakt goes only to
-- the BH and KS books.
SELECT d.Sifra_OE AS sifra_oe, d.Sifra_Dok AS sifra_dok, d.ImeDok AS imedok, d.Broj_Dok AS broj_dok, d.BrojDok AS brojdok,
       d.Datum_Dok AS datum_dok, d.Sifra_Kup AS sifra_kup, d.ImeKup AS imekup, d.Kto AS kto,
       d.Dolzi + d.Pobaruva AS iznos, d.Dolzi + d.Pobaruva - d.Danok1 - d.Danok2 AS osnovica, d.Danok1 AS danok1, d.Danok2 AS danok2,
       d.Sifra_Nal AS sifra_nal, d.Broj_Nal AS broj_nal
FROM KomintDok d LEFT JOIN TipNal t ON t.Sifra_Nal = d.Sifra_Nal
WHERE d.Sifra_Za = '2' AND (d.Izvor = 'M' OR d.Danok1 + d.Danok2 <> 0) AND (d.Izvor <> 'M' OR COALESCE(@Dok_Od_Dokr, 'D') <> 'N')
  AND (@Datum_Dok_Od IS NULL OR d.Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR d.Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR d.Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR d.Datum_Nal <= @Datum_Nal_Do)
  AND (@Sifra_Nal IS NULL OR d.Sifra_Nal = CAST(@Sifra_Nal AS INTEGER)) AND (@Broj_Nal IS NULL OR d.Broj_Nal = CAST(@Broj_Nal AS INTEGER))
  AND (@Sifra_OE IS NULL OR d.Sifra_OE = CAST(@Sifra_OE AS INTEGER)) AND (@Kto IS NULL OR d.Kto = @Kto)
  AND ',' || replace(IFNULL((SELECT listtipnaltros FROM Konfig LIMIT 1), ''), ' ', '') || ',' LIKE '%,' || d.Sifra_Nal || ',%'
ORDER BY d.Datum_Dok, d.Sifra_OE, d.Sifra_Dok, d.Broj_Dok;
