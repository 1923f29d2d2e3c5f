-- Stand-in for SQL Server: procedure SP_IzmeniNivoCeniKartKor (BazaNivoCeniKartKor, a-nivocenikartkor): a changed card price level.
UPDATE NivoCeniKartKor SET ImeCeniKartKor = @ImeCeniKartKor WHERE Sifra_CeniKartKor = @Sifra_CeniKartKor;
