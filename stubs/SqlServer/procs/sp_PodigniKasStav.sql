-- Stand-in for SQL Server: procedure sp_PodigniKasStav @Sifra_Nal, @P_I, @Broj_Dok
-- (BazaKasStav.Smesti): the cash or bank entry with its account's DaliKupuv.
SELECT k.*, k.Sifra_Nal AS sifra_nal, COALESCE(n.DaliKupuv, '') AS DaliKupuv, COALESCE(n.DevZatvDen, 'N') AS DevZatvDen
FROM KasStav k LEFT JOIN Anal n ON n.Kto_Anal = k.Kto_Anal
WHERE k.Sifra_Nal = CAST(@Sifra_Nal AS INTEGER) AND k.P_I = @P_I AND k.Broj_Dok = CAST(@Broj_Dok AS INTEGER);
