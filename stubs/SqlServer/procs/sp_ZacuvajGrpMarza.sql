-- Stand-in for SQL Server: procedure sp_ZacuvajGrpMarza (BazaGrpMarza.DodatnoNov): a margin group's
-- margin in one group of organizational units, with the group's name.
INSERT OR REPLACE INTO GrpMarza (Grupa_Marza, Ime_GrM, Sif_GrOrg, Proc_Marza) VALUES (@Grupa_Marza, @Ime_GrM, rtrim(@Sif_GrOrg), @Proc_Marza);
