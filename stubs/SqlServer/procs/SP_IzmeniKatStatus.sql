-- Stand-in for SQL Server: procedure SP_IzmeniKatStatus, a changed warehouse status (a-katstatus).
UPDATE KatStatus SET ImeKatStatus = @ImeKatStatus, MozeProdazba = @MozeProdazba, Nivo_Cena = @Nivo_Cena
WHERE Sifra_KatStatus = @Sifra_KatStatus;
