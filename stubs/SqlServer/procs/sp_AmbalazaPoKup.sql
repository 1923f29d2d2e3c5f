-- Stand-in for SQL Server: procedure sp_AmbalazaPoKup (a-ambalkartkom_PP, IzvMaterNew.AnalGAmb): the
-- packaging card of the partners: one row a document of the period and packaging (KatAmb, moved under
-- its code as an article) with what went out to the partner (Zadolz) and came back (Razdolz), @KupDob
-- 'D' the suppliers' side, and the partner's balance of that packaging before the period (PrethSaldo).
-- @Sifra_Amb '(m-all)', '000000' (the screen's all) or NULL is every packaging, @Ambalaza and @TipKup quoted lists ('a', 'b').
WITH Dv AS (
    SELECT d.Sifra_oe, d.Sifra_dok, d.Broj_dok, d.Datum_dok, d.Sifra_Kup, k.ImeKup, d.Sifra_Obj, s.Sifra_Art AS Sifra_Amb, a.ImeAmb,
           CASE WHEN (d.VlIzl = 'I') = (IFNULL(@KupDob, 'K') <> 'D') THEN s.Kolic ELSE 0 END AS Zadolz,
           CASE WHEN (d.VlIzl = 'I') = (IFNULL(@KupDob, 'K') <> 'D') THEN 0 ELSE s.Kolic END AS Razdolz
    FROM Stavr s
    JOIN Dokr d ON d.DokrID = s.DokrID
    JOIN KatAmb a ON a.Sifra_Amb = s.Sifra_Art
    LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
    WHERE d.Sifra_Kup IS NOT NULL AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
      AND (@Sifra_Obj IS NULL OR d.Sifra_Obj = @Sifra_Obj)
      AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
      AND (@Koi_OE IS NULL OR d.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Koi_OE))
      AND (@Sifra_Dok IS NULL OR d.Sifra_dok = @Sifra_Dok)
      AND (@Sifra_Amb IS NULL OR @Sifra_Amb IN ('(m-all)', '000000') OR s.Sifra_Art = @Sifra_Amb)
      AND (@Ambalaza IS NULL OR instr(@Ambalaza, '''' || s.Sifra_Art || '''') > 0)
      AND (@Sifra_GAmb IS NULL OR a.Sifra_GAmb = @Sifra_GAmb)
      AND (IFNULL(@Povratna, '') NOT IN ('D', 'N') OR IFNULL(a.Povratna, 'N') = @Povratna)
      AND (@Region IS NULL OR CAST(k.Sifra_reg AS INTEGER) = @Region) AND (@Patnik IS NULL OR CAST(k.Sifra_Pat AS INTEGER) = @Patnik)
      AND (@TipKup IS NULL OR instr(@TipKup, '''' || IFNULL(k.TipKup, '') || '''') > 0)
      AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do)))
SELECT p.Sifra_Kup, p.ImeKup, p.Sifra_Obj, p.Sifra_Amb, p.ImeAmb, p.Sifra_oe AS Sifra_OE, p.Sifra_dok AS Sifra_Dok, p.Broj_dok AS Broj_Dok,
       p.Datum_dok AS Datum_Dok, p.Zadolz, p.Razdolz,
       (SELECT IFNULL(SUM(q.Zadolz - q.Razdolz), 0) FROM Dv q WHERE q.Sifra_Kup = p.Sifra_Kup AND q.Sifra_Amb = p.Sifra_Amb
          AND @Datum_Od IS NOT NULL AND date(q.Datum_dok) < date(@Datum_Od)) AS PrethSaldo
FROM Dv p
WHERE @Datum_Od IS NULL OR date(p.Datum_dok) >= date(@Datum_Od)
ORDER BY p.Sifra_Kup, p.Sifra_Amb, p.Datum_dok, p.Sifra_oe, p.Sifra_dok, p.Broj_dok;
