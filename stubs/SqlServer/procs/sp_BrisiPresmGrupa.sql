-- Stand-in for SQL Server: procedure sp_BrisiPresmGrupa, all groups for calculation of a client
-- before they are saved again or deleted (a-presm_grupi, BazaPresmGrupi.DodBrs).
DELETE FROM PresmGrupa WHERE Sifra_Kup = @Sifra_Kup;
SELECT 0 AS RETURN_VALUE;
