-- Stand-in for SQL Server: procedure sp_BrisiKonfAzurTros (BazaKonfAzurTros.DodatnoBrisi): removes
-- every rule before the set is saved again.
DELETE FROM KonfAzurTros;
