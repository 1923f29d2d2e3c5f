-- Stand-in for SQL Server: procedure sp_VnesFaktOdUplati @Sifra_Dok, @Datum_Od, @Datum_Do, @Broj_Od,
-- @Broj_Do, @Sifra_Kup, @Sifra_Dok_Fakt (ObrVnesFaktOdUplati.CistoSprovedi; reached from a-kasa with
-- Konfig fakt_od_kasa_AM D, a receipt from a client just saved): every payment (ANFINDOK of type
-- @Sifra_Dok dated @Datum_Od to @Datum_Do, numbers @Broj_Od to @Broj_Do and client @Sifra_Kup, each NULL:
-- any) with a client and an amount whose cash-book entry is not yet marked posted (KasStav.Proknizen,
-- which sp_OznProknizenKasStav sets once its invoice is made) gets one invoice of type @Sifra_Dok_Fakt
-- in the payment's unit: the next number, the payment's client and date, one line of the payment's
-- amount described as the payment. One row an invoice: Sifra_OE, Sifra_Dok, Broj_Dok.
DROP TABLE IF EXISTS temp.FaktOdUplati;
CREATE TEMP TABLE FaktOdUplati AS
SELECT a.AnID, a.Sifra_OE, a.Sifra_Kup, a.Datum_Dok, abs(a.Pobaruva - a.Dolzi) AS Iznos,
    COALESCE(NULLIF(a.Opis, ''), a.BrojDok) AS Opis,
    (SELECT IFNULL(MAX(d.Broj_dok), 0) FROM Dokr d WHERE d.Sifra_oe = a.Sifra_OE AND d.Sifra_dok = CAST(@Sifra_Dok_Fakt AS INTEGER))
        + ROW_NUMBER() OVER (PARTITION BY a.Sifra_OE ORDER BY a.Datum_Dok, a.Broj_Dok, a.AnID) AS Broj
FROM ANFINDOK a
WHERE a.Sifra_Dok = CAST(@Sifra_Dok AS INTEGER)
  AND date(a.Datum_Dok) BETWEEN date(@Datum_Od) AND date(@Datum_Do)
  AND (@Broj_Od IS NULL OR a.Broj_Dok >= @Broj_Od) AND (@Broj_Do IS NULL OR a.Broj_Dok <= @Broj_Do)
  AND (@Sifra_Kup IS NULL OR a.Sifra_Kup = @Sifra_Kup)
  AND IFNULL(a.Sifra_Kup, '') <> '' AND a.Pobaruva - a.Dolzi <> 0
  AND NOT EXISTS (SELECT 1 FROM KasStav k WHERE k.AnID = a.AnID AND k.Proknizen = 'D');
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Opis, DanDokCena, Pec_Fisc)
SELECT f.Sifra_OE, CAST(@Sifra_Dok_Fakt AS INTEGER), f.Broj, IFNULL(t.Vl_Izl, 'I'), IFNULL(t.Sifra_Za, '1'), f.Sifra_Kup, f.Datum_Dok,
    f.Opis, 'D', 0
FROM temp.FaktOdUplati f LEFT JOIN TipDok t ON t.Sifra_dok = CAST(@Sifra_Dok_Fakt AS INTEGER);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Kup, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena,
    POsn, Uces, DanDokCena, ImeMat)
SELECT d.DokrID, f.Sifra_OE, d.Sifra_dok, f.Broj, 1, f.Datum_Dok, f.Sifra_Kup, d.VlIzl, 1, f.Iznos, f.Iznos, 0, 0, 0, 0, 'D', f.Opis
FROM temp.FaktOdUplati f JOIN Dokr d ON d.Sifra_oe = f.Sifra_OE AND d.Sifra_dok = CAST(@Sifra_Dok_Fakt AS INTEGER) AND d.Broj_dok = f.Broj;
SELECT Sifra_OE, CAST(@Sifra_Dok_Fakt AS INTEGER) AS Sifra_Dok, Broj AS Broj_Dok FROM temp.FaktOdUplati ORDER BY Sifra_OE, Broj;
