-- Stand-in for SQL Server: procedure SP_ZacuvajKatStatus, a new warehouse status (a-katstatus).
INSERT INTO KatStatus (Sifra_KatStatus, ImeKatStatus, MozeProdazba, Nivo_Cena)
VALUES (@Sifra_KatStatus, @ImeKatStatus, @MozeProdazba, @Nivo_Cena);
