-- Stand-in for SQL Server: procedure sp_List_Naracki (the material document's take-over from the
-- scanner with Konfig scan_dokbr 'D', MaskDokr.PrevzOdScanpal's PickListNar, order types "951"): the
-- orders whose type is in @Sifra_Nar_List ("(951)" or "(81,82)") and that are not yet realised in full
-- (Realiziran other than 'D'), with the client's name, newest first.
SELECT n.Sifra_oe AS Sifra_Oe, n.Sifra_nar AS Sifra_Nar, n.Broj_nar AS Broj_Nar, n.Datum_nar AS Datum_Nar, n.Identif_Br,
       n.Sifra_Kup, IFNULL(k.ImeKup, '') AS Imekup
FROM Naracki n LEFT JOIN Komint k ON k.Sifra_Kup = n.Sifra_Kup
WHERE ',' || replace(replace(replace(@Sifra_Nar_List, '(', ''), ')', ''), ' ', '') || ',' LIKE '%,' || n.Sifra_nar || ',%'
  AND IFNULL(n.Realiziran, 'N') <> 'D'
ORDER BY n.Datum_nar DESC, n.Sifra_oe, n.Sifra_nar, n.Broj_nar;
