-- Stand-in for SQL Server: procedure sp_DajKolicUslCena @Datum_Dok, @Rok, @Sifra_Art, @Sifra_Kup,
-- @ZaKolic, @CenaVrati OUTPUT (UnvRabat.DajKolicUslCena; a-matdok saving an outgoing document with
-- Konfig kolicuslceni D whose payment term is at most kolicuslcenirok days): the price of
-- @Sifra_Art for the document's total quantity @ZaKolic on the document's date (KolicUslCeni, the
-- client's own rows before those for all, the highest quantity step reached); 0 when none.
-- @Rok (the document's payment term) is the caller's condition for asking at all, which it has
-- already applied (Konfig kolicuslcenirok).
SELECT COALESCE((SELECT Cena FROM KolicUslCeni
                 WHERE Sifra_Art = @Sifra_Art AND (Sifra_Kup IS NULL OR Sifra_Kup = @Sifra_Kup)
                   AND OdKolic <= CAST(@ZaKolic AS REAL)
                   AND (Datum_Od IS NULL OR date(Datum_Od) <= date(@Datum_Dok))
                   AND (Datum_Do IS NULL OR date(Datum_Do) >= date(@Datum_Dok))
                 ORDER BY CASE WHEN Sifra_Kup IS NULL THEN 1 ELSE 0 END, OdKolic DESC LIMIT 1), 0) AS CenaVrati;
