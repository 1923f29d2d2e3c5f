-- Stand-in for SQL Server: procedure SP_ZacuvajWHMPrivOper @Sifra_Oe_WHM, @Sifra_Oper,
-- @ImePrivilWHM, @Moze_Vlez, @Opc_Spec1, @Opc_Spec2: one right of an operator in a warehouse unit
-- (a-whm_priv_oper, one call per grid row).
INSERT OR REPLACE INTO WHMPrivOper (Sifra_Oe_WHM, Sifra_Oper, ImePrivilWHM, Moze_Vlez, Opc_Spec1, Opc_Spec2)
VALUES (@Sifra_Oe_WHM, @Sifra_Oper, @ImePrivilWHM, @Moze_Vlez, @Opc_Spec1, @Opc_Spec2);
