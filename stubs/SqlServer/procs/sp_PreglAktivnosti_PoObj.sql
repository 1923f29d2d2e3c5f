-- Stand-in for SQL Server: procedure sp_PreglAktivnosti_PoObj, the activities of the units by client
-- object (a-aktivnosti "Po obj", IzvMater.Aktivnosti): the sales (Prodazba, the value with tax of the
-- stored outgoing material documents, view AnalStavr; BrDok how many) of unit @Sifra_OE or the units
-- listed in @KoiOE between @Datum_Od and @Datum_Do, per client and object (KObj's name), of the
-- clients in the client groups listed in @GrKup (SGrKup) and the article groups listed in @GrArt when
-- given.
SELECT a.Sifra_OE, o.ImeOrg, a.Sifra_Kup, MIN(a.ImeKup) AS ImeKup, a.Sifra_Obj, MIN(b.ImeObj) AS ImeObj,
       SUM(a.Iznos + a.Danok) AS Prodazba, COUNT(DISTINCT a.DokrID) AS BrDok
FROM AnalStavr a
LEFT JOIN OrgEd o ON o.Sifra_OE = a.Sifra_OE
LEFT JOIN KObj b ON b.Sifra_Kup = a.Sifra_Kup AND b.Sifra_Obj = a.Sifra_Obj
WHERE a.Sifra_Art IS NOT NULL AND a.VlIzl = 'I'
  AND (@Sifra_OE IS NULL OR a.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || a.Sifra_OE || ',%')
  AND (@Datum_Od IS NULL OR a.Datum_Dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR a.Datum_Dok <= @Datum_Do)
  AND (@GrArt IS NULL OR instr(@GrArt, a.Sifra_Gr) > 0)
  AND (@GrKup IS NULL OR a.Sifra_Kup IN (SELECT Sifra_Kup FROM SGrKup WHERE instr(@GrKup, Sif_GrKup) > 0))
GROUP BY a.Sifra_OE, a.Sifra_Kup, a.Sifra_Obj
ORDER BY a.Sifra_OE, a.Sifra_Kup, a.Sifra_Obj;
