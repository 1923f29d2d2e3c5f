-- Stand-in for SQL Server: procedure sp_DajZalihaZaLaden @Koi_Art_Proizv, @Sifra_Oe_Zal, @Datum_Do
-- (MaskZapPrerab.PoMapArtPredlDokPotr.vb cmdPoMapArt_Click: a-zprerab's button "Predlozi", shown with Konfig MapArtPrerab D):
-- the stock of unit @Sifra_Oe_Zal up to @Datum_Do (Stavr, incoming less outgoing) of the materials that
-- the recipes (Sostav) of the produced articles @Koi_Art_Proizv ("A1, A2") are made of, with the
-- article's name, unit, tariff and its rate, and weight (KatArt.tezina).
SELECT k.Sifra_Art AS Sifra_Art, k.ImeArt AS ImeArt, k.EdMera AS EdMera, k.Sifra_Tar AS Sifra_Tar,
    IFNULL(t.ProcOsn, 0) AS ProcOsn, z.Kolic AS Kolic, IFNULL(k.tezina, 0) AS Tezina
FROM (SELECT s.Sifra_Art AS Sifra_Art, SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) AS Kolic
      FROM Stavr s
      WHERE s.Sifra_OE = @Sifra_Oe_Zal AND date(s.Datum_Dok) <= date(@Datum_Do)
        AND s.Sifra_Art IN (SELECT c.Sifra_Sur FROM Sostav c
                            WHERE instr(', ' || @Koi_Art_Proizv || ',', ', ' || c.Sifra_Art || ',') > 0)
      GROUP BY s.Sifra_Art) z
JOIN KatArt k ON k.Sifra_Art = z.Sifra_Art
LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar
ORDER BY k.Sifra_Art;
