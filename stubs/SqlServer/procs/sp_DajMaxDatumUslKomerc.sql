-- Stand-in for SQL Server: procedure sp_DajMaxDatumUslKomerc @Sifra_Kup, @Sifra_Tip, @Datum OUTPUT
-- (ObrKomercUsl a-komercuslkup, ObrKomercUslTip): the start of a client's latest conditions by
-- date (Usl_Komerc_Per, buyer kind K), or with @Sifra_Kup NULL a sales channel's (kind T);
-- 1900-01-01 when it has none.
SELECT COALESCE(MAX(Datum_Od), '1900-01-01 00:00:00') AS Datum FROM Usl_Komerc_Per
WHERE VlIzl = 'I' AND ((@Sifra_Kup IS NOT NULL AND Tip_Sif_Kup = 'K' AND Sif_Kup_Gen = trim(@Sifra_Kup))
    OR (@Sifra_Kup IS NULL AND Tip_Sif_Kup = 'T' AND Sif_Kup_Gen = trim(@Sifra_Tip)));
