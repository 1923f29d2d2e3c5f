-- Stand-in for SQL Server: procedure sp_DajFakturi (a-obrzatvfri, a-preglfri, a-obrotvfri:
-- ObrStatFra.PopolniGrid): the documents of a unit and type in a period with their buyer, city,
-- value and carrier. @Dokr_Stat 'R' gives those still open for delivery (no status), 'K' the
-- closed ones; @Sifra_Reg the buyers' region; @Sifra_Prev one carrier's; @Raspredeleni 'D' only with
-- a carrier, 'N' without.
SELECT d.Sifra_oe AS Sifra_Oe, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok, d.Sifra_Kup,
       k.ImeKup, '' AS ImeObj, IFNULL(g.ImeGrad, k.SMesto) AS ImeGrad, d.Toc200 AS Iznos, d.Sifra_Prev, p.ImePrev,
       IFNULL(d.Dokr_Stat, 'R') AS Dokr_Stat
FROM Dokr d
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
LEFT JOIN Grad g ON g.Sifra_Grad = k.Sifra_Grad
LEFT JOIN Prevoznik p ON p.Sifra_Prev = d.Sifra_Prev
WHERE (@Sifra_Oe IS NULL OR d.Sifra_oe = CAST(@Sifra_Oe AS INTEGER))
  AND (@Sifra_Dok IS NULL OR d.Sifra_dok = CAST(@Sifra_Dok AS INTEGER))
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@Dokr_Stat IS NULL OR IFNULL(d.Dokr_Stat, 'R') = @Dokr_Stat)
  AND (@Sifra_Reg IS NULL OR k.Sifra_reg = @Sifra_Reg)
  AND (@Sifra_Prev IS NULL OR d.Sifra_Prev = @Sifra_Prev)
  AND (@Raspredeleni IS NULL OR (@Raspredeleni = 'D' AND IFNULL(d.Sifra_Prev, '') <> '') OR (@Raspredeleni = 'N' AND IFNULL(d.Sifra_Prev, '') = ''))
ORDER BY d.Sifra_oe, d.Sifra_dok, d.Broj_dok;
