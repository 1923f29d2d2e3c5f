-- Stand-in for SQL Server: procedure sp_SubAnalKart_PovekeBazi (IzvNal.AnalKartKto "So
-- subanalitika", a-kartanal / a-kartsint with parallel companies ticked, @ParalenliBazi the ticked
-- databases separated by commas): the lines of sp_SubAnalKart (view GKStav on the account by
-- client, @Sifra_Kup one only, dates, unit or units @KoiOE, journal type and division; each client's
-- running balance, per client by @Podred B number, N posting date, D document date) of this
-- database, wtrg, and of the databases listed, each with its database's name (ImeBaza). The
-- stand-in keeps one database: a listed database adds lines only when it names wtrg.
-- Named here as they change nothing: @KojaVal comes empty (a-kartanal's "So subanalitika" and the
-- currency exclude each other, and the currency is cleared); @Sifra_TrosM, @Sifra_TrosV, @Sifra_4Tros
-- are sent only by division, which calls sp_SubAnalKart_Divizii instead; @Tek_Godina, the year of
-- the database, picks nothing in the stand-in's one database.
SELECT s.ImeBaza AS ImeBaza, s.Sifra_Nal AS Sifra_Nal, s.Broj_Nal AS Broj_Nal, s.Datum_Nal AS Datum_Nal, s.Datum_Dok AS Datum_Dok, s.RbrNalog AS RbrNalog,
       s.Kto_Anal AS Kto_Anal, COALESCE(n.ImeAnal, '') AS ImeAnal, s.Kto_Sint AS Kto_Sint, s.Sifra_OE AS Sifra_OE,
       COALESCE(o.ImeOrg, '') AS ImeOrg, s.Opis AS Opis, s.Opis2 AS Opis2, COALESCE(s.Sifra_Kup, '') AS Sifra_Kup,
       COALESCE(k.ImeKup, '') AS ImeKup, s.Sifra_Dok AS Sifra_Dok, s.Broj_Dok AS Broj_Dok, s.Sifra_Div AS Sifra_Div,
       s.Dolzi AS Dolzi, s.Pobaruva AS Pobaruva, s.KojaVal AS KojaVal, s.Dev_Dolzi AS Dev_Dolzi, s.Dev_Pobaruva AS Dev_Pobaruva,
       SUM(s.Dolzi - s.Pobaruva) OVER (PARTITION BY COALESCE(s.Sifra_Kup, '') ORDER BY s.Datum_Nal, s.Sifra_Nal, s.Broj_Nal, s.RbrNalog, s.GStID, s.Datum_Dok, s.Broj_Dok
                                       ROWS UNBOUNDED PRECEDING) AS Saldo
FROM (SELECT g.*, 'wtrg' AS ImeBaza FROM GKStav g
      UNION ALL SELECT g.*, 'wtrg' FROM GKStav g
      WHERE ',' || replace(replace(lower(@ParalenliBazi), '''', ''), ' ', '') || ',' LIKE '%,wtrg,%') s
LEFT JOIN Anal n ON n.Kto_Anal = s.Kto_Anal
LEFT JOIN OrgEd o ON o.Sifra_OE = s.Sifra_OE
LEFT JOIN Komint k ON k.Sifra_Kup = s.Sifra_Kup
WHERE (@Kto_Anal IS NULL OR s.Kto_Anal = @Kto_Anal) AND (@Kto_Sint IS NULL OR s.Kto_Sint = @Kto_Sint)
  AND (@Datum_Nal_Od IS NULL OR s.Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR s.Datum_Nal <= @Datum_Nal_Do)
  AND (@Datum_Dok_Od IS NULL OR s.Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR s.Datum_Dok <= @Datum_Dok_Do)
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@KoiOE IS NULL OR s.Sifra_OE IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @KoiOE))
  AND (@Sifra_Nal IS NULL OR s.Sifra_Nal = CAST(@Sifra_Nal AS INTEGER))
  AND (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup)
  AND (@Sifra_Div IS NULL OR s.Sifra_Div = CAST(@Sifra_Div AS TEXT))
ORDER BY COALESCE(s.Sifra_Kup, ''), CASE WHEN @Podred = 'B' THEN s.Broj_Dok END, CASE WHEN @Podred = 'N' THEN s.Datum_Nal ELSE s.Datum_Dok END,
         s.Sifra_Nal, s.Broj_Nal, s.RbrNalog, s.GStID;
