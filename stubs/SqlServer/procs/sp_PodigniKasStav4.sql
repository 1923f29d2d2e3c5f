-- Stand-in for SQL Server: procedure sp_PodigniKasStav4 @Sifra_Nal, @P_I, @Broj_Dok, @TipBlag
-- (BazaKasStav.Smesti, a-kasa with Konfig kasstavso4kluca D): the cash or bank entry of that kind
-- of cash desk, with its account's DaliKupuv, as sp_PodigniKasStav.
SELECT k.*, k.Sifra_Nal AS sifra_nal, COALESCE(n.DaliKupuv, '') AS DaliKupuv, COALESCE(n.DevZatvDen, 'N') AS DevZatvDen
FROM KasStav k LEFT JOIN Anal n ON n.Kto_Anal = k.Kto_Anal
WHERE k.Sifra_Nal = CAST(@Sifra_Nal AS INTEGER) AND k.P_I = @P_I AND k.Broj_Dok = CAST(@Broj_Dok AS INTEGER)
  AND IFNULL(k.TipBlag, '') = IFNULL(@TipBlag, '');
