-- Stand-in for SQL Server: procedure sp_PreglScanListi (a-magstavr with Konfig whm, "Od scan
-- lista": MaskMagStavr.cmdOdScanLista, the pick-list frmMatic "ScanLista"): the hand scanners' lists
-- of unit @Sifra_OE of type @Tip_Lista (1 out, 2 in) not yet taken into a document, or all of them
-- with @PrevzListi 'S': number (picked), unit (the list's unit for what follows), date, and the
-- document it was taken into.
SELECT l.Broj_Lista, l.Sifra_Oe, l.Datum_Lista, COALESCE(d.Sifra_dok || '/' || d.Broj_dok, '') AS Dokument
FROM ScanLista l LEFT JOIN Dokr d ON d.DokrID = l.DokrID
WHERE l.Sifra_Oe = @Sifra_OE AND l.Tip_Lista = @Tip_Lista AND (@PrevzListi = 'S' OR l.DokrID IS NULL)
ORDER BY l.Broj_Lista;
