-- Stand-in for SQL Server: procedure SP_ZacuvajNivoCeniKartKor (BazaNivoCeniKartKor, a-nivocenikartkor): a new card price level.
INSERT INTO NivoCeniKartKor (Sifra_CeniKartKor, ImeCeniKartKor) VALUES (@Sifra_CeniKartKor, @ImeCeniKartKor);
