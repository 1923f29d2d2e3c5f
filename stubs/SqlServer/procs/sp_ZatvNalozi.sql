-- Stand-in for SQL Server: procedure sp_ZatvNalozi (ObrZatvNalog, a-zatvnal): closes (@Sts_Kniz
-- D) the journals of type @Sifra_Nal numbered @Broj_Nal .. @Broj_NalDo (one when no end) dated
-- @Datum_Od .. @Datum_Do (any date when NULL: ObrKnizBlag) whose postings balance (GStav, with the
-- amounts of the client documents linked to them in AvtVrski, as sp_Pregl_Nalozi adds them), with
-- their postings, or reopens them (N); when closing, answers the journals left open because they
-- do not balance.
UPDATE GStav SET Sts_Kniz = @Sts_Kniz
WHERE Sifra_Nal = CAST(@Sifra_Nal AS INTEGER) AND EXISTS (
    SELECT 1 FROM Nalozi n WHERE n.Sifra_Nal = GStav.Sifra_Nal AND n.Broj_Nal = GStav.Broj_Nal
      AND n.Broj_Nal BETWEEN COALESCE(@Broj_Nal, 0) AND COALESCE(@Broj_NalDo, @Broj_Nal, 2147483647)
      AND (@Datum_Od IS NULL OR date(n.Datum_Nal) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(n.Datum_Nal) <= date(@Datum_Do))
      AND (@Sts_Kniz <> 'D' OR ROUND(COALESCE((SELECT SUM(g.Dolzi - g.Pobaruva) FROM GStav g WHERE g.Sifra_Nal = n.Sifra_Nal AND g.Broj_Nal = n.Broj_Nal), 0)
                                   + COALESCE((SELECT SUM(v.Dolzi - v.Pobaruva) FROM AvtVrski v JOIN GStav g ON g.GStID = v.GStID
                                               WHERE g.Sifra_Nal = n.Sifra_Nal AND g.Broj_Nal = n.Broj_Nal), 0), 2) = 0));
UPDATE Nalozi SET Sts_Kniz = @Sts_Kniz
WHERE Sifra_Nal = CAST(@Sifra_Nal AS INTEGER)
  AND Broj_Nal BETWEEN COALESCE(@Broj_Nal, 0) AND COALESCE(@Broj_NalDo, @Broj_Nal, 2147483647)
  AND (@Datum_Od IS NULL OR date(Datum_Nal) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(Datum_Nal) <= date(@Datum_Do))
  AND (@Sts_Kniz <> 'D' OR ROUND(COALESCE((SELECT SUM(g.Dolzi - g.Pobaruva) FROM GStav g WHERE g.Sifra_Nal = Nalozi.Sifra_Nal AND g.Broj_Nal = Nalozi.Broj_Nal), 0)
                               + COALESCE((SELECT SUM(v.Dolzi - v.Pobaruva) FROM AvtVrski v JOIN GStav g ON g.GStID = v.GStID
                                           WHERE g.Sifra_Nal = Nalozi.Sifra_Nal AND g.Broj_Nal = Nalozi.Broj_Nal), 0), 2) = 0);
SELECT n.Sifra_Nal, n.Broj_Nal
FROM Nalozi n
WHERE @Sts_Kniz = 'D' AND n.Sifra_Nal = CAST(@Sifra_Nal AS INTEGER)
  AND n.Broj_Nal BETWEEN COALESCE(@Broj_Nal, 0) AND COALESCE(@Broj_NalDo, @Broj_Nal, 2147483647)
  AND (@Datum_Od IS NULL OR date(n.Datum_Nal) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(n.Datum_Nal) <= date(@Datum_Do))
  AND COALESCE(n.Sts_Kniz, 'N') <> 'D'
ORDER BY n.Broj_Nal;
