-- Stand-in for SQL Server: procedure sp_IznAkcizaZaKniz (a-azurdok with Konfig daliavtkont 'D', a rule of
-- amount kind "akciza" split by divisions, obrKniz.NajdiIznosPoArt): @IznAkciza of document
-- @Sifra_OE/@Sifra_Dok/@Broj_Dok: its excise, from the import calculations tied to it (DevKalk.Akciza);
-- with @DaliNadom 'D' (Konfig zemjod, farm purchases) the farmers' compensation instead, its items'
-- value at their tax rate (as the payout lists count it).
SELECT ROUND(CASE WHEN @DaliNadom = 'D'
    THEN (SELECT IFNULL(SUM(s.Kolic * s.Cena * IFNULL(s.POsn, 0) / 100.0), 0) FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID
          WHERE d.Sifra_oe = CAST(@Sifra_OE AS INT) AND d.Sifra_dok = CAST(@Sifra_Dok AS INT) AND d.Broj_dok = CAST(@Broj_Dok AS INT))
    ELSE (SELECT IFNULL(SUM(IFNULL(Akciza, 0)), 0) FROM DevKalk
          WHERE Sifra_oe = CAST(@Sifra_OE AS INT) AND Sifra_Dok = CAST(@Sifra_Dok AS INT) AND Broj_dok = CAST(@Broj_Dok AS INT)) END, 2) AS IznAkciza;
