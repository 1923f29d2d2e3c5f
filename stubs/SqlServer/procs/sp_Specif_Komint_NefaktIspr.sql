-- Stand-in for SQL Server: procedure sp_Specif_Komint_NefaktIspr (IzvFin.SpecKomint, a-specifkup with
-- "Nefakturirani ispratnici", a box shown with Konfig KojaFirma VELLAZO; always on the screen): per
-- buyer the debit, credit and balance of its documents (view KomintDok, as sp_Specif_Komint) without
-- the delivery notes not yet invoiced, and beside them those delivery notes: the documents of the
-- types a unit gathers into collective invoices (KonfAccr) that no collective invoice holds yet
-- (DokrZbSta), their count and value, and the balance with them. By side, document and posting
-- date, client code and name range, unit (@Sifra_OE, or the units of group @Koi_OE, SGrOrg), accounts
-- (@KoiKta, or the account @Kto), sales rep (@Sifra_Pat, or the group @KoiPat, SGrPat), the client's
-- towns @Koi_Gradovi and regions @Koi_Regioni, balance range; @SaldoRazlNula D keeps the clients
-- whose balance is not zero.
WITH Dok AS (
    SELECT k.*, CASE WHEN k.Izvor = 'M'
                      AND EXISTS (SELECT 1 FROM KonfAccr a WHERE a.Sifra_OE = k.Sifra_OE AND a.Sifra_Dok = k.Sifra_Dok)
                      AND NOT EXISTS (SELECT 1 FROM DokrZbSta z WHERE z.DokrID = k.DokID) THEN 1 ELSE 0 END AS Nefakt
    FROM KomintDok k LEFT JOIN Komint m ON m.Sifra_Kup = k.Sifra_Kup
    WHERE (@Sifra_Za IS NULL OR k.Sifra_Za = CAST(@Sifra_Za AS TEXT))
      AND (@Datum_Dok_Od IS NULL OR k.Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR k.Datum_Dok <= @Datum_Dok_Do)
      AND (@Datum_Nal_Od IS NULL OR k.Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR k.Datum_Nal <= @Datum_Nal_Do)
      AND (@Sifra_Kup_Od IS NULL OR k.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR k.Sifra_Kup <= @Sifra_Kup_Do)
      AND (@Ime_Kup_Od IS NULL OR k.ImeKup >= @Ime_Kup_Od) AND (@Ime_Kup_Do IS NULL OR k.ImeKup <= @Ime_Kup_Do)
      AND (@Sifra_OE IS NULL OR k.Sifra_OE = CAST(@Sifra_OE AS INTEGER))
      AND (@KoiKta IS NULL OR k.Izvor = 'M' OR ',' || replace(replace(@KoiKta, '''', ''), ' ', '') || ',' LIKE '%,' || k.Kto || ',%')
      AND (@Sifra_Pat IS NULL OR k.Sifra_Pat = CAST(@Sifra_Pat AS TEXT))
      AND (@Koi_OE IS NULL OR k.Sifra_OE IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Koi_OE))
      AND (@KoiPat IS NULL OR CAST(k.Sifra_Pat AS INT) IN (SELECT CAST(g.Sifra_Pat AS INT) FROM SGrPat g WHERE g.Sif_GrPat = @KoiPat))
      AND (@Kto IS NULL OR k.Izvor = 'M' OR k.Kto = @Kto)
      AND (@Koi_Gradovi IS NULL OR instr(',' || replace(replace(@Koi_Gradovi, '''', ''), ' ', '') || ',', ',' || m.Sifra_Grad || ',') > 0)
      AND (@Koi_Regioni IS NULL OR instr(',' || replace(replace(@Koi_Regioni, '''', ''), ' ', '') || ',', ',' || m.Sifra_reg || ',') > 0)
)
SELECT * FROM (
    SELECT Sifra_Kup AS sifra_kup, MAX(ImeKup) AS imekup,
           SUM(CASE WHEN Nefakt = 0 THEN Dolzi ELSE 0 END) AS dolzi, SUM(CASE WHEN Nefakt = 0 THEN Pobaruva ELSE 0 END) AS pobaruva,
           SUM(CASE WHEN Nefakt = 0 THEN Dolzi - Pobaruva ELSE 0 END) AS saldo,
           SUM(Nefakt) AS br_ispr, SUM(CASE WHEN Nefakt = 1 THEN Dolzi - Pobaruva ELSE 0 END) AS nefakt_ispr,
           SUM(Dolzi - Pobaruva) AS vkupno
    FROM Dok
    GROUP BY Sifra_Kup)
WHERE (@Saldo_Od IS NULL OR saldo >= @Saldo_Od) AND (@Saldo_Do IS NULL OR saldo <= @Saldo_Do)
  AND (COALESCE(@SaldoRazlNula, 'N') <> 'D' OR saldo <> 0)
ORDER BY sifra_kup;
