-- Stand-in for SQL Server: procedure sp_Blokiraj_Komint @Sifra_Kup_Od, @Sifra_Kup_Do (a-blok-kom-avt,
-- ObrBlokKom): the buyers of the range not set by hand for good (N, F) are blocked for now (B) when
-- they have an open debt past its due date or above their debt limit (FinDok), otherwise may take
-- deliveries (D); each change goes into IstorijaBlokKom.
CREATE TEMP TABLE IF NOT EXISTS tmpBlok (Sifra_Kup NVARCHAR(10), Bese NVARCHAR(1), Novo NVARCHAR(1));
DELETE FROM tmpBlok;
INSERT INTO tmpBlok (Sifra_Kup, Bese, Novo)
SELECT k.Sifra_Kup, IFNULL(k.MozeIsporaka, ''),
       CASE WHEN EXISTS (SELECT 1 FROM FinDok f WHERE f.Sifra_Kup = k.Sifra_Kup AND f.Dolzi <> 0 AND f.Otvoreno > 0 AND f.Datum_Dosp < date('now', 'localtime'))
              OR (IFNULL(k.Limit_Dolzi, 0) > 0 AND (SELECT IFNULL(SUM(CASE WHEN f.Dolzi <> 0 THEN f.Otvoreno ELSE -f.Otvoreno END), 0)
                                                   FROM FinDok f WHERE f.Sifra_Kup = k.Sifra_Kup) > k.Limit_Dolzi)
            THEN 'B' ELSE 'D' END
FROM Komint k
WHERE (@Sifra_Kup_Od IS NULL OR k.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR k.Sifra_Kup <= @Sifra_Kup_Do)
  AND IFNULL(k.MozeIsporaka, '') NOT IN ('N', 'F');
INSERT INTO IstorijaBlokKom (Sifra_Kup, Datum, Bese, MozeIsporaka, Avtomatski)
SELECT Sifra_Kup, datetime('now', 'localtime'), Bese, Novo, 'D' FROM tmpBlok WHERE Novo <> Bese;
UPDATE Komint SET MozeIsporaka = (SELECT Novo FROM tmpBlok t WHERE t.Sifra_Kup = Komint.Sifra_Kup)
WHERE Sifra_Kup IN (SELECT Sifra_Kup FROM tmpBlok);
