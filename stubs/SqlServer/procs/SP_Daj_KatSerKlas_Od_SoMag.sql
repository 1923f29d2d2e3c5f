-- Stand-in for SQL Server: procedure SP_Daj_KatSerKlas_Od_SoMag @Sifra_Oe, @Sifra_Oe_Dod, @Sifra_Art,
-- @Kolku (BazaKatSerKlas.PodigniSerBrOdZaliha, a-matdok with Konfig matdoksoserbr D: an issue
-- proposes the serial numbers in stock; the serial numbers' dialog lists them): the article's
-- serial numbers still in the unit's stock (and the second unit's, when sent), from the warehouse
-- items of the documents (MagStavr SpecOzn, received less issued), lowest first, at most @Kolku.
SELECT k.KontrSer, a.ImeArt, k.KontrSerExt, k.AltKontrSer, k.GodProiz, k.Opis, k.Sifra_3, d.Ime_3, k.Masa_Kgr, k.Sila_KW
FROM KatSerKlas k
JOIN (SELECT SpecOzn FROM MagStavr WHERE Sifra_Art = @Sifra_Art AND (Sifra_Oe = @Sifra_Oe OR Sifra_Oe = @Sifra_Oe_Dod)
      GROUP BY SpecOzn HAVING SUM(CASE WHEN VlIzl = 'I' THEN -Kolic ELSE Kolic END) > 0) z ON z.SpecOzn = k.KontrSer
LEFT JOIN KatArt a ON a.Sifra_Art = k.Sifra_Art
LEFT JOIN Drugo3 d ON d.Sifra_3 = k.Sifra_3
WHERE k.Sifra_Art = @Sifra_Art
ORDER BY k.KontrSer
LIMIT @Kolku;
