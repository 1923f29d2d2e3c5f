-- Stand-in for SQL Server: procedure sp_OtvAzurFinRazl @Sifra_oe, @Sif_GrOrg, @Datum_Od, @Datum_Do:
-- the posted financial differences of the unit (or of the units of the group) dated in the period
-- opened again (ObrKnizRazlFin's "open" button): their journal lines (described unit/number) taken
-- out of the journal and the posted mark cleared, so that they can be posted anew.
DELETE FROM GStav WHERE EXISTS (SELECT 1 FROM RazlFin r
    WHERE IFNULL(r.Broj_nal, 0) <> 0 AND r.Sifra_nal = GStav.Sifra_Nal AND r.Broj_nal = GStav.Broj_Nal
      AND GStav.Opis = r.Sifra_oe || '/' || r.Broj_RazlFin
      AND (@Sifra_oe IS NULL OR r.Sifra_oe = @Sifra_oe)
      AND (@Sif_GrOrg IS NULL OR r.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Sif_GrOrg))
      AND r.Datum_Dok >= date(@Datum_Od) AND r.Datum_Dok < date(@Datum_Do, '+1 day'));
UPDATE RazlFin SET Sifra_nal = NULL, Broj_nal = NULL
WHERE IFNULL(Broj_nal, 0) <> 0 AND (@Sifra_oe IS NULL OR Sifra_oe = @Sifra_oe)
  AND (@Sif_GrOrg IS NULL OR Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Sif_GrOrg))
  AND Datum_Dok >= date(@Datum_Od) AND Datum_Dok < date(@Datum_Do, '+1 day');
