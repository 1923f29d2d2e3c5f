-- Stand-in for SQL Server: procedure sp_PodigniWHMPrivOper @Sifra_Oe_WHM, @Sifra_Oper
-- (a-whm_priv_oper, BazaWHMPrivOper): every warehouse right (WHMPrivil) with what the operator has
-- been given of it in the warehouse unit; a right not yet given shows empty.
SELECT @Sifra_Oe_WHM AS Sifra_Oe_WHM, @Sifra_Oper AS Sifra_Oper, p.ImePrivilWHM,
       COALESCE(o.Moze_Vlez, '') AS Moze_Vlez, COALESCE(o.Opc_Spec1, '') AS Opc_Spec1, COALESCE(o.Opc_Spec2, '') AS Opc_Spec2
FROM WHMPrivil p LEFT JOIN WHMPrivOper o
  ON o.ImePrivilWHM = p.ImePrivilWHM AND o.Sifra_Oe_WHM = @Sifra_Oe_WHM AND o.Sifra_Oper = @Sifra_Oper
ORDER BY p.ImePrivilWHM;
