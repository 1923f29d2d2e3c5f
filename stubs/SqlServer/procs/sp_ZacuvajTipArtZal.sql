-- Stand-in for SQL Server: procedure sp_ZacuvajTipArtZal (a-tipartzal): a new kind of article.
INSERT INTO TipArtZal (Sifra_TipArtZal, Ime_TipArtZal, ImaNabCena, ImaProdCena, SeVodiZalihaMag, SeVodiZalihaProd, SeVodiZalihaRez1, SeVodiZalihaRez2)
VALUES (CAST(@Sifra_TipArtZal AS INTEGER), @Ime_TipArtZal, @ImaNabCena, @ImaProdCena, @SeVodiZalihaMag, @SeVodiZalihaProd, @SeVodiZalihaRez1, @SeVodiZalihaRez2);
