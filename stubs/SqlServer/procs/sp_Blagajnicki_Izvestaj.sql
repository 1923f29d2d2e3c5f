-- Stand-in for SQL Server: procedure sp_Blagajnicki_Izvestaj (IzvFin.ZbKasovPregl, a-zb_kaspregl):
-- the summary cash review of statement @Br_Nal_Prik of journal type @Sifra_Nal (of date @Datum_Nal
-- when no number is given), by unit, group of units (@Koi_Oe) and account: received and paid out per
-- account; output @Broj_Nalog, the statement's number.
SELECT k.Kto_Anal AS kto_anal, IFNULL(a.ImeAnal, '') AS imeanal, SUM(k.Dolzi) AS primeno, SUM(k.Pobaruva) AS isplateno,
       COUNT(*) AS broj, k.Broj_Nal AS Broj_Nalog
FROM KasStav k LEFT JOIN Anal a ON a.Kto_Anal = k.Kto_Anal
WHERE k.Sifra_Nal = @Sifra_Nal
  AND ((@Br_Nal_Prik IS NOT NULL AND k.Broj_Nal = @Br_Nal_Prik)
       OR (@Br_Nal_Prik IS NULL AND k.Broj_Nal = (SELECT n.Broj_Nal FROM Nalozi n WHERE n.Sifra_Nal = @Sifra_Nal AND date(n.Datum_Nal) = date(@Datum_Nal) LIMIT 1)))
  AND (@Sifra_Oe IS NULL OR k.Sifra_OE = @Sifra_Oe)
  AND (@Koi_Oe IS NULL OR k.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Koi_Oe))
  AND (@Kto_Anal IS NULL OR k.Kto_Anal = @Kto_Anal)
GROUP BY k.Kto_Anal, k.Broj_Nal
ORDER BY k.Kto_Anal;
