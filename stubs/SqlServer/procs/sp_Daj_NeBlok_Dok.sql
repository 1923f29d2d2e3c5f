-- Stand-in for SQL Server: procedure sp_Daj_NeBlok_Dok (a-raskn-norm, obrRasknNorm): the documents
-- not yet blocked (Dokr.Blokiran) of unit @Sifra_oe and type @Sifra_dok, numbers @BrDokOd..@BrDokDo,
-- dated @Datum_Od..@Datum_Do (NULL: any), whose type may be broken down by norms (TipDok
-- MozeRasknKaf 'D'), with the types of the issues to make of them (Sifra_Dok_Raskn, for negative
-- quantities Sifra_Dok_RasknNeg); @Sifra_nal is not kept here.
SELECT d.DokrID, d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Imadodatna AS ImaDodatna, d.Sifra_Prim,
    d.Datum_dok AS Datum_Dok, COALESCE(t.Sifra_Dok_Raskn, '') AS Sifra_Dok_Raskn, COALESCE(t.Sifra_Dok_RasknNeg, '') AS Sifra_Dok_RasknNeg
FROM Dokr d JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok
WHERE COALESCE(d.Blokiran, '') <> 'D' AND t.MozeRasknKaf = 'D'
  AND (@Sifra_oe IS NULL OR d.Sifra_oe = @Sifra_oe) AND (@Sifra_dok IS NULL OR d.Sifra_dok = @Sifra_dok)
  AND (@BrDokOd IS NULL OR d.Broj_dok >= @BrDokOd) AND (@BrDokDo IS NULL OR d.Broj_dok <= @BrDokDo)
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
ORDER BY d.Sifra_oe, d.Sifra_dok, d.Broj_dok;
