-- Stand-in for SQL Server: procedure sp_BrisiWHMPrivOper @Sifra_Oe_WHM, @Sifra_Oper: the rights of
-- an operator in a warehouse unit, removed before they are written again (a-whm_priv_oper).
DELETE FROM WHMPrivOper WHERE Sifra_Oe_WHM = @Sifra_Oe_WHM AND Sifra_Oper = @Sifra_Oper;
