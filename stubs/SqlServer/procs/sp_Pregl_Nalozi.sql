-- Stand-in for SQL Server: procedure sp_Pregl_Nalozi @Datum_Od, @Datum_Do, @Sifra_Nal,
-- @SamoNesloz, @Zatvoreni (IzvNal.PregledNalozi, the journal list a-pregl_nalozi): the journals
-- with their debit and credit totals (plain postings and the client documents of the summary
-- postings) and number of postings; @SamoNesloz D only those that do not balance, @Zatvoreni D
-- the posted ones, N the open ones.
SELECT * FROM (
    SELECT n.Sifra_Nal, n.Broj_Nal, n.Datum_Nal, COALESCE(t.Imenal, '') AS ImeNal, n.Sts_Kniz,
           (SELECT COUNT(*) FROM GStav g WHERE g.Sifra_Nal = n.Sifra_Nal AND g.Broj_Nal = n.Broj_Nal) AS BrStavki,
           COALESCE((SELECT SUM(g.Dolzi) FROM GStav g WHERE g.Sifra_Nal = n.Sifra_Nal AND g.Broj_Nal = n.Broj_Nal), 0)
             + COALESCE((SELECT SUM(v.Dolzi) FROM AvtVrski v JOIN GStav g ON g.GStID = v.GStID WHERE g.Sifra_Nal = n.Sifra_Nal AND g.Broj_Nal = n.Broj_Nal), 0) AS Dolzi,
           COALESCE((SELECT SUM(g.Pobaruva) FROM GStav g WHERE g.Sifra_Nal = n.Sifra_Nal AND g.Broj_Nal = n.Broj_Nal), 0)
             + COALESCE((SELECT SUM(v.Pobaruva) FROM AvtVrski v JOIN GStav g ON g.GStID = v.GStID WHERE g.Sifra_Nal = n.Sifra_Nal AND g.Broj_Nal = n.Broj_Nal), 0) AS Pobaruva
    FROM Nalozi n LEFT JOIN TipNal t ON CAST(t.Sifra_nal AS INTEGER) = n.Sifra_Nal
    WHERE (@Sifra_Nal IS NULL OR n.Sifra_Nal = CAST(@Sifra_Nal AS INTEGER))
      AND (@Datum_Od IS NULL OR n.Datum_Nal >= @Datum_Od) AND (@Datum_Do IS NULL OR n.Datum_Nal <= @Datum_Do)
      AND (@Zatvoreni IS NULL OR (@Zatvoreni = 'D') = (n.Sts_Kniz = 'D')))
WHERE COALESCE(@SamoNesloz, 'N') <> 'D' OR Dolzi <> Pobaruva
ORDER BY Sifra_Nal, Broj_Nal;
