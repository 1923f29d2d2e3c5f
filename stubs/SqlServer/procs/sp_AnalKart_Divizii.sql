-- Stand-in for SQL Server: procedure sp_AnalKart_Divizii (IzvNal.AnalKartKto by divisions,
-- a-kartanal / a-kartsint "Po divizii" with Konfig divizspec D or T): the lines of sp_AnalKart (the
-- ledger's lines on the account, view GKStav, under the same filters) with their division's name,
-- by division, the running balance per division. The cost centres sent (@Sifra_TrosM,
-- @Sifra_TrosV, @Sifra_4Tros) filter nothing: the ledger's lines keep none.
SELECT s.Sifra_Nal AS Sifra_Nal, s.Broj_Nal AS Broj_Nal, s.Datum_Nal AS Datum_Nal, s.Datum_Dok AS Datum_Dok, s.RbrNalog AS RbrNalog,
       s.Kto_Anal AS Kto_Anal, COALESCE(n.ImeAnal, '') AS ImeAnal, s.Kto_Sint AS Kto_Sint, s.Sifra_OE AS Sifra_OE,
       COALESCE(o.ImeOrg, '') AS ImeOrg, s.Opis AS Opis, s.Opis2 AS Opis2, COALESCE(s.Sifra_Kup, '') AS Sifra_Kup,
       COALESCE(k.ImeKup, '') AS ImeKup, s.Sifra_Dok AS Sifra_Dok, s.Broj_Dok AS Broj_Dok, s.Sifra_Div AS Sifra_Div, COALESCE(v.ImeDiv, '') AS ImeDiv,
       s.Dolzi AS Dolzi, s.Pobaruva AS Pobaruva, s.KojaVal AS KojaVal, s.Dev_Dolzi AS Dev_Dolzi, s.Dev_Pobaruva AS Dev_Pobaruva,
       SUM(s.Dolzi - s.Pobaruva) OVER (PARTITION BY s.Sifra_Div ORDER BY s.Sifra_Div, s.Datum_Nal, s.Sifra_Nal, s.Broj_Nal, s.RbrNalog, s.GStID, s.Datum_Dok, s.Broj_Dok
                                       ROWS UNBOUNDED PRECEDING) AS Saldo
FROM GKStav s
LEFT JOIN Anal n ON n.Kto_Anal = s.Kto_Anal
LEFT JOIN OrgEd o ON o.Sifra_OE = s.Sifra_OE
LEFT JOIN Komint k ON k.Sifra_Kup = s.Sifra_Kup
LEFT JOIN Divizii v ON CAST(v.Sifra_Div AS TEXT) = s.Sifra_Div
WHERE (@Kto_Anal IS NULL OR s.Kto_Anal = @Kto_Anal) AND (@Kto_Sint IS NULL OR s.Kto_Sint = @Kto_Sint)
  AND (@Datum_Nal_Od IS NULL OR s.Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR s.Datum_Nal <= @Datum_Nal_Do)
  AND (@Datum_Dok_Od IS NULL OR s.Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR s.Datum_Dok <= @Datum_Dok_Do)
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@KoiOE IS NULL OR s.Sifra_OE IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @KoiOE))
  AND (@Sifra_Nal IS NULL OR s.Sifra_Nal = CAST(@Sifra_Nal AS INTEGER))
  AND (@KojaVal IS NULL OR s.KojaVal = @KojaVal)
  AND (@Sifra_Div IS NULL OR s.Sifra_Div = CAST(@Sifra_Div AS TEXT))
ORDER BY s.Sifra_Div, s.Datum_Nal, s.Sifra_Nal, s.Broj_Nal, s.RbrNalog, s.GStID, s.Datum_Dok, s.Broj_Dok;
