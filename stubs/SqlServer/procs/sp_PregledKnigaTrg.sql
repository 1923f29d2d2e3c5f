-- Stand-in for SQL Server: procedure sp_PregledKnigaTrg, the analytics of the trade book's entries
-- typed by hand (a-anal_knigatrg, IzvMaterijaliPPPCB.AnalKnigaTrg): the KnigaTrg rows of unit
-- @Sifra_OE (every unit when not given) dated @Datum_Od to @Datum_Do, internal numbers
-- @InterenBr_Od to @InterenBr_Do, with the unit's name.
SELECT k.*, o.ImeOrg
FROM KnigaTrg k LEFT JOIN OrgEd o ON o.Sifra_OE = k.Sifra_OE
WHERE (@Sifra_OE IS NULL OR k.Sifra_OE = @Sifra_OE)
  AND (@Datum_Od IS NULL OR k.Datum_Dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR k.Datum_Dok < date(@Datum_Do, '+1 day'))
  AND (@InterenBr_Od IS NULL OR k.InterenBr >= @InterenBr_Od) AND (@InterenBr_Do IS NULL OR k.InterenBr <= @InterenBr_Do)
ORDER BY k.Sifra_OE, k.Datum_Dok, k.InterenBr;
