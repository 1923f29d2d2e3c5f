-- Stand-in for SQL Server: procedure SP_ZapisiPrevoznik @Sifra_Oe, @Sifra_Dok, @Broj_Dok, @Opis,
-- @Sifra_Prev, @Smena (BazaDokr.PostaviPrevoznik, a-zb-mark-prev): puts the carrier (NULL takes it
-- off) and the description on a stored document; the delivery (@Smena) is kept in Ispratnica when
-- given. Returns 1 when no such document is stored.
UPDATE Dokr SET Sifra_Prev = @Sifra_Prev, Opis = @Opis, Ispratnica = IFNULL(@Smena, Ispratnica)
WHERE Sifra_oe = CAST(@Sifra_Oe AS INTEGER) AND Sifra_dok = CAST(@Sifra_Dok AS INTEGER) AND Broj_dok = CAST(@Broj_Dok AS INTEGER);
SELECT CASE WHEN changes() > 0 THEN 0 ELSE 1 END AS RETURN_VALUE;
