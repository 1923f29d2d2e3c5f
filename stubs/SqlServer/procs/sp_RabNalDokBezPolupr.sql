-- Stand-in for SQL Server: procedure sp_RabNalDokBezPolupr @Sifra_OERab, @Broj_RabN, @Tip_RabStav,
-- @DajKarakteristiki, @BrRedici OUTPUT (IzvMater.PecRabNal, a subreport of the work order's print:
-- its documents of kind @Tip_RabStav without semi-products, and how many rows they are). The print
-- asks for kind 'X', which none of the program's links of a document to a work order stores (they
-- are T, P, V, I and F: DokRabNal, sp_ZacuvajDokRabNal), so there are no rows and @BrRedici is 0.
SELECT NULL AS Sifra_OERab, NULL AS Broj_RabN, NULL AS Sifra_OE, NULL AS Sifra_Dok, NULL AS Broj_Dok, NULL AS Datum_Dok,
       NULL AS RBr, NULL AS Sifra_Art, NULL AS ImeArt, NULL AS EdMera, NULL AS Kolic, NULL AS DokCena, NULL AS Iznos WHERE 0;
SELECT 0 AS BrRedici;
