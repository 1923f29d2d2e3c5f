-- Stand-in for SQL Server: procedure sp_PreglRabNalozi (a-potr_norm with "Vrednosna specifikacija",
-- IzvProizvodstvo.PotrosPoNorm): the work orders of unit @Sifra_OE_Tros with what they made and
-- used, per order, product and material: the products their receipts took in (DokRabNal 'P', unit
-- @Sifra_OE_Pvo, types listed in @Sifra_Dok_Pvo) times the product's bill of material (Sostav, for
-- Za_Kolku) give what was due (PoNormativ); what the requisitions tied to the order ('T', types
-- listed in @Sifra_Dok_Tros) issued is what was used (Potroseno), valued at the issue's purchase
-- price (NabCena) when @NabCenaOdSur is 'D', else at its document price (Cena); CenaPoEd is the
-- materials' value per unit made. @DatumKade 'R' takes the orders opened between @Datum_Od and
-- @Datum_Do, 'D' the receipts dated then. Filters: order numbers, product, its group and subgroup.
WITH Pvo AS (
    SELECT r.RabNalID, r.Sifra_oeRab, r.Broj_RabN, r.Datum_Otv, s.Sifra_Art, SUM(s.Kolic) AS Kolic
    FROM DokRabNal l JOIN RabNal r ON r.RabNalID = l.RabNalID JOIN Dokr d ON d.DokrID = l.DokrID JOIN Stavr s ON s.DokrID = d.DokrID
        LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.Sifra_Podg
    WHERE l.Tip_RabStav = 'P' AND (@Sifra_OE_Tros IS NULL OR r.Sifra_oeRab = @Sifra_OE_Tros) AND (@Sifra_OE_Pvo IS NULL OR d.Sifra_oe = @Sifra_OE_Pvo)
      AND (@Sifra_Dok_Pvo IS NULL OR instr(',' || replace(@Sifra_Dok_Pvo, ' ', '') || ',', ',' || d.Sifra_dok || ',') > 0)
      AND (@Datum_Od IS NULL OR date(CASE WHEN @DatumKade = 'R' THEN r.Datum_Otv ELSE d.Datum_dok END) >= date(@Datum_Od))
      AND (@Datum_Do IS NULL OR date(CASE WHEN @DatumKade = 'R' THEN r.Datum_Otv ELSE d.Datum_dok END) <= date(@Datum_Do))
      AND (@BrojRabN_Od IS NULL OR r.Broj_RabN >= @BrojRabN_Od) AND (@BrojRabN_Do IS NULL OR r.Broj_RabN <= @BrojRabN_Do)
      AND (@Sifra_Art IS NULL OR s.Sifra_Art = @Sifra_Art) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
      AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr)
    GROUP BY r.RabNalID, s.Sifra_Art),
Norm AS (
    SELECT p.*, n.Sifra_Sur, p.Kolic * n.Ima_Kolic / COALESCE(NULLIF(n.Za_Kolku, 0), 1) AS PoNormativ
    FROM Pvo p JOIN Sostav n ON n.Sifra_Art = p.Sifra_Art),
Tros AS (
    SELECT n.*, COALESCE(SUM(t.Kolic), 0) AS Potroseno,
        COALESCE(SUM(t.Kolic * CASE WHEN @NabCenaOdSur = 'D' THEN t.NabCena ELSE t.Cena END), 0) AS Vrednost
    FROM Norm n LEFT JOIN (DokRabNal l JOIN Dokr d ON d.DokrID = l.DokrID AND l.Tip_RabStav = 'T'
            AND (@Sifra_Dok_Tros IS NULL OR instr(',' || replace(@Sifra_Dok_Tros, ' ', '') || ',', ',' || d.Sifra_dok || ',') > 0)
        JOIN Stavr t ON t.DokrID = d.DokrID) ON l.RabNalID = n.RabNalID AND t.Sifra_Art = n.Sifra_Sur
    GROUP BY n.RabNalID, n.Sifra_Art, n.Sifra_Sur)
SELECT x.Sifra_oeRab, x.Broj_RabN, x.Datum_Otv, x.Sifra_Art, a.ImeArt, x.Kolic AS Proizvedeno, x.Sifra_Sur,
    k.ImeArt AS ImeSur, k.EdMera, ROUND(x.PoNormativ, 4) AS PoNormativ, x.Potroseno,
    ROUND(x.Potroseno - x.PoNormativ, 4) AS Razlika, ROUND(x.Vrednost, 2) AS Vrednost,
    ROUND(x.Vrednost / NULLIF(x.Kolic, 0), 4) AS CenaPoEd
FROM Tros x LEFT JOIN KatArt a ON a.Sifra_Art = x.Sifra_Art LEFT JOIN KatArt k ON k.Sifra_Art = x.Sifra_Sur
ORDER BY x.Sifra_oeRab, x.Broj_RabN, x.Sifra_Art, x.Sifra_Sur;
