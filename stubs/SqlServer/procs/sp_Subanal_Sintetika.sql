-- Stand-in for SQL Server: procedure sp_Subanal_Sintetika (IzvNal.KompAfdGk, PodgKnigaFakt
-- a-komp_anfin_gk: the financial documents against the general ledger): per journal, the balance
-- the clients' documents (ANFINDOK) on the account @Kto give beside what the journal's postings
-- (GStav, with the amounts of the documents linked to them in AvtVrski) book on it, and the
-- difference; by journal date and type.
SELECT j.Sifra_Nal AS sifra_nal, j.Broj_Nal AS broj_nal, @Kto AS kto,
       COALESCE((SELECT SUM(a.Dolzi - a.Pobaruva) FROM ANFINDOK a WHERE a.Sifra_Nal = j.Sifra_Nal AND a.Broj_Nal = j.Broj_Nal AND a.Kto = @Kto), 0) AS analitika,
       COALESCE((SELECT SUM(g.Dolzi - g.Pobaruva) + SUM(COALESCE((SELECT SUM(v.Dolzi) FROM AvtVrski v WHERE v.GStID = g.GStID), 0))
                 FROM GStav g WHERE g.Sifra_Nal = j.Sifra_Nal AND g.Broj_Nal = j.Broj_Nal AND g.Kto_Anal = @Kto), 0) AS sintetika,
       COALESCE((SELECT SUM(a.Dolzi - a.Pobaruva) FROM ANFINDOK a WHERE a.Sifra_Nal = j.Sifra_Nal AND a.Broj_Nal = j.Broj_Nal AND a.Kto = @Kto), 0)
     - COALESCE((SELECT SUM(g.Dolzi - g.Pobaruva) + SUM(COALESCE((SELECT SUM(v.Dolzi) FROM AvtVrski v WHERE v.GStID = g.GStID), 0))
                 FROM GStav g WHERE g.Sifra_Nal = j.Sifra_Nal AND g.Broj_Nal = j.Broj_Nal AND g.Kto_Anal = @Kto), 0) AS razlika
FROM (SELECT DISTINCT Sifra_Nal, Broj_Nal FROM ANFINDOK WHERE Kto = @Kto
        AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
      UNION
      SELECT DISTINCT Sifra_Nal, Broj_Nal FROM GStav WHERE Kto_Anal = @Kto
        AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)) j
WHERE (@Sifra_Nal IS NULL OR j.Sifra_Nal = CAST(@Sifra_Nal AS INTEGER))
ORDER BY j.Sifra_Nal, j.Broj_Nal;
