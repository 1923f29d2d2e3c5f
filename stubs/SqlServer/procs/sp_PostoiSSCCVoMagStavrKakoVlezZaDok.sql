-- Stand-in for SQL Server: procedure sp_PostoiSSCCVoMagStavrKakoVlezZaDok @SSCC_Oznaka, @DokrID
-- (a-magstavr with Konfig dalisscc D, a receipt's row SSCC typed: MaskMagStavr.txtSSCC_Izlez; the work
-- orders' receipts, MaskDokRabNal.txtSSCC_Izlez): whether the pallet already came in. From the
-- warehouse items (MagStavr, issues, VlIzl I, counted out) carrying the mark: @KolicSost its
-- stock, @KolicPreth its quantity on document @DokrID, and @Sifra_OE, @Sifra_Dok, @Broj_Dok the first
-- other document that took it in (NULL when none).
SELECT (SELECT IFNULL(SUM(CASE WHEN VlIzl = 'I' THEN -Kolic ELSE Kolic END), 0) FROM MagStavr WHERE SSCC_Oznaka = @SSCC_Oznaka) AS KolicSost,
    (SELECT IFNULL(SUM(Kolic), 0) FROM MagStavr WHERE SSCC_Oznaka = @SSCC_Oznaka AND DokrID = @DokrID) AS KolicPreth,
    d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok
FROM (SELECT 1) x
LEFT JOIN Dokr d ON d.DokrID = (SELECT MIN(m.DokrID) FROM MagStavr m WHERE m.SSCC_Oznaka = @SSCC_Oznaka
    AND m.VlIzl = 'V' AND m.Kolic > 0 AND (@DokrID IS NULL OR m.DokrID <> @DokrID));
