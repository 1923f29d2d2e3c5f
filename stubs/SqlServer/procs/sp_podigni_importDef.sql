-- Stand-in for SQL Server: procedure sp_podigni_importDef (ObrImpTxtKalk: the import of the document
-- screens' "Importiraj" button, Konfig Import_Dok / import_nar 'D'): with @VratiSheet 'D' the sheet ranges
-- of import @ImeImp in their order (column sheet, one row each); otherwise the fields of its definition
-- (ImportDefPole) for sheet range @Sheet (all of them without it) in their order, each with the sheet-wide
-- settings of ImportDef (header lines, blank rows that end the sheet, the field that must be filled,
-- tab-delimited, the command that returns the rows).
SELECT d.Sheet AS sheet, p.ImePole, p.RbrPole, p.TipPole, p.PocIndex, p.KrIndex, p.FormatDatum, p.FormatDec,
       d.NaslovLinii_Skokni, d.PrazniLinii_E_Kraj, d.Pole_Neprazno, d.DaliTabDel, d.VratiSoKomanda
FROM ImportDef d LEFT JOIN ImportDefPole p ON p.ImeImp = d.ImeImp AND p.Sheet = d.Sheet AND IFNULL(@VratiSheet, 'N') <> 'D'
WHERE d.ImeImp = @ImeImp AND (@Sheet IS NULL OR d.Sheet = @Sheet) AND (@VratiSheet = 'D' OR p.Rbr IS NOT NULL)
ORDER BY d.Rbr, p.Rbr;
