-- Stand-in for SQL Server: procedure sp_IzmeniTipArtZal (a-tipartzal): a kind of article changed.
UPDATE TipArtZal SET Ime_TipArtZal = @Ime_TipArtZal, ImaNabCena = @ImaNabCena, ImaProdCena = @ImaProdCena, SeVodiZalihaMag = @SeVodiZalihaMag,
    SeVodiZalihaProd = @SeVodiZalihaProd, SeVodiZalihaRez1 = @SeVodiZalihaRez1, SeVodiZalihaRez2 = @SeVodiZalihaRez2
WHERE Sifra_TipArtZal = CAST(@Sifra_TipArtZal AS INTEGER);
