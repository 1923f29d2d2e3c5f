-- Stand-in for SQL Server: procedure sp_PodigniFaziProcesNositel @Sifra_Oe, @Delov_God, @Sifra_Div,
-- @Sifra_Oper (BazaPlanRabPoOper/BazaRabPoOperReal.ProveriProcesFazaNositel: the production process
-- a division and operation carry, and its current, last, first and highest phase). The stand-in
-- links no division or operation to a process (ProizProces and its phases stand alone), so none
-- carries one.
SELECT NULL AS Sifra_PProces, NULL AS TekFaza, NULL AS PoslFaza, NULL AS MinFaza, NULL AS MaxFaza WHERE 0;
