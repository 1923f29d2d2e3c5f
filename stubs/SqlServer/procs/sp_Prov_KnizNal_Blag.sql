-- Stand-in for SQL Server: procedure sp_Prov_KnizNal_Blag (IzvFin.ProvKnizNalBlag, a-prov_knz_nal_blag):
-- the check of the cash and bank statements posted into the general ledger: per statement of type
-- @Sifra_Nal (numbers, dates and unit as given) that has entries, the money in and out that the
-- statement holds against what its journal posted on the type's cash account (Kto_Blag), and the
-- difference; with @DaliNeslozeni 'D' only the statements that do not agree. Named only: @KnizBlagPoStavki
-- (the settings KnizBlagPoStavki/KasStavDetal: the cash book posted item by item or summed), which
-- changes no statement's totals that the check compares.
SELECT * FROM (
    SELECT n.Sifra_Nal, n.Broj_Nal, n.Datum_Nal, t.Kto_Blag,
           (SELECT IFNULL(SUM(k.Dolzi), 0) FROM KasStav k WHERE k.Sifra_Nal = n.Sifra_Nal AND k.Broj_Nal = n.Broj_Nal
              AND (@Sifra_OE IS NULL OR k.Sifra_OE = @Sifra_OE)) AS Blag_Dolzi,
           (SELECT IFNULL(SUM(k.Pobaruva), 0) FROM KasStav k WHERE k.Sifra_Nal = n.Sifra_Nal AND k.Broj_Nal = n.Broj_Nal
              AND (@Sifra_OE IS NULL OR k.Sifra_OE = @Sifra_OE)) AS Blag_Pobaruva,
           (SELECT IFNULL(SUM(g.Dolzi), 0) FROM GStav g WHERE g.Sifra_Nal = n.Sifra_Nal AND g.Broj_Nal = n.Broj_Nal AND g.Kto_Anal = t.Kto_Blag) AS Glk_Dolzi,
           (SELECT IFNULL(SUM(g.Pobaruva), 0) FROM GStav g WHERE g.Sifra_Nal = n.Sifra_Nal AND g.Broj_Nal = n.Broj_Nal AND g.Kto_Anal = t.Kto_Blag) AS Glk_Pobaruva
    FROM Nalozi n JOIN TipNal t ON t.Sifra_Nal = n.Sifra_Nal
    WHERE (@Sifra_Nal IS NULL OR n.Sifra_Nal = @Sifra_Nal) AND IFNULL(t.Kto_Blag, '') <> ''
      AND (@Broj_NalOd IS NULL OR n.Broj_Nal >= @Broj_NalOd) AND (@Broj_NalDo IS NULL OR n.Broj_Nal <= @Broj_NalDo)
      AND (@Datum_Nal_Od IS NULL OR n.Datum_Nal >= date(@Datum_Nal_Od)) AND (@Datum_Nal_Do IS NULL OR n.Datum_Nal < date(@Datum_Nal_Do, '+1 day'))
      AND EXISTS (SELECT 1 FROM KasStav k WHERE k.Sifra_Nal = n.Sifra_Nal AND k.Broj_Nal = n.Broj_Nal)
) s
WHERE IFNULL(@DaliNeslozeni, 'N') <> 'D' OR Blag_Dolzi <> Glk_Dolzi OR Blag_Pobaruva <> Glk_Pobaruva
ORDER BY Sifra_Nal, Broj_Nal;
