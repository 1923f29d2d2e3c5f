-- Stand-in for SQL Server: procedure sp_DajRazlFinZaAzur @Sifra_oe, @Datum_Od, @Datum_Do [, @PoArtKto],
-- the financial-difference items not posted yet (no journal) of the unit (all units when NULL)
-- dated in the period, for ObrKnizRazlFin (a-obr-kniz-razl-fin): a write-down (I) as a negative
-- amount, the document's items together, with the article's account (Kto_Anal).
-- @PoArtKto (D: by the article's account) is always D from this screen, and every row carries the
-- article's account.
SELECT r.Sifra_oe AS Sifra_OE, r.Broj_RazlFin, r.Datum_Dok, IFNULL(r.POsn, 0) AS Posn,
       CASE WHEN r.VlIzl = 'I' THEN -r.Iznos_Razl ELSE r.Iznos_Razl END AS Iznos_Razl, k.kto AS Kto_Anal
FROM RazlFin r LEFT JOIN KatArt k ON k.Sifra_Art = r.Sifra_Art
WHERE (@Sifra_oe IS NULL OR r.Sifra_oe = @Sifra_oe) AND IFNULL(r.Broj_nal, 0) = 0
  AND r.Datum_Dok >= date(@Datum_Od) AND r.Datum_Dok < date(@Datum_Do, '+1 day')
ORDER BY r.Sifra_oe, r.Broj_RazlFin, r.rowid;
