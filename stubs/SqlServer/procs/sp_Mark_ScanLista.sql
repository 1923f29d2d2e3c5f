-- Stand-in for SQL Server: procedure sp_Mark_ScanLista (a-magstavr with Konfig whm, a document
-- saved after "Od scan lista": MaskMagStavr.VrziVoScanLista): scan list @Sifra_OE / @Tip_Lista /
-- @Broj_Lista is marked as taken into the document @DokrID.
UPDATE ScanLista SET DokrID = @DokrID WHERE Sifra_Oe = @Sifra_OE AND Tip_Lista = @Tip_Lista AND Broj_Lista = @Broj_Lista;
