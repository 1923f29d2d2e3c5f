-- Stand-in for SQL Server: procedure sp_PromeniEdnaCenaKatArt @Sifra_art, @NovaCena, @KojaCena
-- (UnvMater.SmeniCenaVoKatArt; a-devkalk, an import calculation saved with Konfig
-- VrziNekojaCGrupa / vrzi_magc_priem): one price of the article in KatArt, @KojaCena 1 the
-- wholesale price (DogCena), 2 the retail price (MalCena), 3 the cash price (GotCena), any other
-- (CenaOsn) the base price (Cena); the date of the price is today.
UPDATE KatArt SET
    DogCena = CASE WHEN @KojaCena = '1' THEN CAST(@NovaCena AS REAL) ELSE DogCena END,
    MalCena = CASE WHEN @KojaCena = '2' THEN CAST(@NovaCena AS REAL) ELSE MalCena END,
    GotCena = CASE WHEN @KojaCena = '3' THEN CAST(@NovaCena AS REAL) ELSE GotCena END,
    Cena = CASE WHEN @KojaCena IN ('1', '2', '3') THEN Cena ELSE CAST(@NovaCena AS REAL) END,
    Datum_Cena = datetime('now', 'localtime')
WHERE Sifra_Art = @Sifra_art;
