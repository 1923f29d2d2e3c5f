-- Stand-in for SQL Server: procedure sp_DajTipDokZaAzur @Sifra_dok, the document types that are
-- posted into a journal (a journal type set), one or all (NULL), with their account (KoeKto) and
-- how they are posted (obrKniz.OdrSifNal).
-- @KoiSifri ('902,903,904') comes only from ObrKnizRazlC, which no menu code opens
-- (MeniAktSite.KnizRazlCeni is never called).
SELECT Sifra_dok, CAST(Sifra_Nal AS INTEGER) AS Sifra_Nal, KoeKto, AnalKupDob, Sif_GrDok, Dev, Vl_Izl, ImaDanok, Dali_Accru,
       Kom_i_Prim AS kom_I_Prim, Sifra_Za, DaliMater
FROM TipDok
WHERE IFNULL(Sifra_Nal, 0) <> 0 AND (@Sifra_dok IS NULL OR Sifra_dok = CAST(@Sifra_dok AS INTEGER))
ORDER BY Sifra_dok;
