-- Stand-in for SQL Server: procedure sp_PotrosokPoNormativReceptura (a-potr_norm in a site whose
-- materials are issued by control number, Konfig KontrSer_PotrSur 'D'; IzvProizvodstvo.PotrosPoNorm):
-- the use of materials by norm against the actual use, per work order of unit @Sifra_OE_Tros, product
-- and material, as sp_PotrosokPoNormativ computes it (receipts 'P' of unit @Sifra_OE_Pvo and types
-- @Sifra_Dok_Pvo times the product's recipe, Sostav; requisitions 'T' of types @Sifra_Dok_Tros), with
-- the control numbers the requisitions issued the material under (KontrSer, joined by commas).
WITH Pvo AS (
    SELECT r.RabNalID, r.Sifra_oeRab, r.Broj_RabN, s.Sifra_Art, SUM(s.Kolic) AS Kolic
    FROM DokRabNal l JOIN RabNal r ON r.RabNalID = l.RabNalID JOIN Dokr d ON d.DokrID = l.DokrID JOIN Stavr s ON s.DokrID = d.DokrID
        LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.Sifra_Podg
    WHERE l.Tip_RabStav = 'P' AND (@Sifra_OE_Tros IS NULL OR r.Sifra_oeRab = @Sifra_OE_Tros) AND (@Sifra_OE_Pvo IS NULL OR d.Sifra_oe = @Sifra_OE_Pvo)
      AND (@Sifra_Dok_Pvo IS NULL OR instr(',' || replace(@Sifra_Dok_Pvo, ' ', '') || ',', ',' || d.Sifra_dok || ',') > 0)
      AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
      AND (@BrojRabN_Od IS NULL OR r.Broj_RabN >= @BrojRabN_Od) AND (@BrojRabN_Do IS NULL OR r.Broj_RabN <= @BrojRabN_Do)
      AND (@Sifra_Art IS NULL OR s.Sifra_Art = @Sifra_Art) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
      AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr)
    GROUP BY r.RabNalID, s.Sifra_Art),
Norm AS (
    SELECT p.RabNalID, p.Sifra_oeRab, p.Broj_RabN, p.Sifra_Art, p.Kolic AS Proizvedeno, n.Sifra_Sur,
        p.Kolic * n.Ima_Kolic / COALESCE(NULLIF(n.Za_Kolku, 0), 1) AS PoNormativ
    FROM Pvo p JOIN Sostav n ON n.Sifra_Art = p.Sifra_Art)
SELECT x.*, ROUND(x.Potroseno - x.PoNormativ, 4) AS Razlika FROM (
SELECT n.Sifra_oeRab, n.Broj_RabN, n.Sifra_Art, a.ImeArt, n.Proizvedeno, n.Sifra_Sur, k.ImeArt AS ImeSur, k.EdMera,
    (SELECT group_concat(DISTINCT t.KontrSer) FROM DokRabNal l JOIN Dokr d ON d.DokrID = l.DokrID JOIN Stavr t ON t.DokrID = d.DokrID
        WHERE l.RabNalID = n.RabNalID AND l.Tip_RabStav = 'T' AND t.Sifra_Art = n.Sifra_Sur AND COALESCE(t.KontrSer, '') <> '') AS KontrSer,
    ROUND(n.PoNormativ, 4) AS PoNormativ,
    COALESCE((SELECT SUM(t.Kolic) FROM DokRabNal l JOIN Dokr d ON d.DokrID = l.DokrID JOIN Stavr t ON t.DokrID = d.DokrID
        WHERE l.RabNalID = n.RabNalID AND l.Tip_RabStav = 'T' AND t.Sifra_Art = n.Sifra_Sur
          AND (@Sifra_Dok_Tros IS NULL OR instr(',' || replace(@Sifra_Dok_Tros, ' ', '') || ',', ',' || d.Sifra_dok || ',') > 0)), 0) AS Potroseno
FROM Norm n LEFT JOIN KatArt a ON a.Sifra_Art = n.Sifra_Art LEFT JOIN KatArt k ON k.Sifra_Art = n.Sifra_Sur) x
ORDER BY x.Sifra_oeRab, x.Broj_RabN, x.Sifra_Art, x.Sifra_Sur;
