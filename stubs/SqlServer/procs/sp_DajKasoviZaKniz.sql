-- Stand-in for SQL Server: procedure sp_DajKasoviZaKniz @Sifra_Nal, @Broj_Nal, @KnizBlagPoStavki, the
-- entries of cash or bank statement @Sifra_Nal/@Broj_Nal to post into the general ledger
-- (ObrKnizBlag.AzurBlag, a-knzblag): each entry (@KnizBlagPoStavki D or S) or their sums per unit,
-- account, currency and division; money in on Dolzi, out on Pobaruva, as the statement keeps them;
-- with the base account's currency and client flags (Kto_Osn_DaliDev, Kto_Osn_DaliKup).
SELECT k.Sifra_OE, k.Kto_Anal, IFNULL(k.KojaVal, '') AS KojaVal, IFNULL(k.Sifra_Div, '') AS Sifra_Div,
       SUM(k.Dolzi) AS Dolzi, SUM(k.Pobaruva) AS Pobaruva, SUM(k.Dev_Dolzi) AS Dev_Dolzi, SUM(k.Dev_Pobar) AS Dev_Pobar,
       CASE WHEN @KnizBlagPoStavki IN ('D', 'S') THEN MIN(k.Opis) ELSE '' END AS Opis, IFNULL(k.Kto_Osnovica, '') AS Kto_Osnovica,
       '' AS Kto_Blag, SUM(k.Danok1) AS Danok1, SUM(k.Danok2) AS Danok2,
       IFNULL(MIN(a.DaliDev), 'N') AS Kto_Osn_DaliDev, IFNULL(MIN(a.DaliKupuv), 'N') AS Kto_Osn_DaliKup
FROM KasStav k LEFT JOIN Anal a ON a.Kto_Anal = k.Kto_Osnovica
WHERE k.Sifra_Nal = @Sifra_Nal AND k.Broj_Nal = @Broj_Nal
GROUP BY CASE WHEN @KnizBlagPoStavki IN ('D', 'S') THEN k.KStaID ELSE 0 END, k.Sifra_OE, k.Kto_Anal, IFNULL(k.KojaVal, ''), IFNULL(k.Sifra_Div, ''), IFNULL(k.Kto_Osnovica, '')
ORDER BY MIN(k.KStaID);
