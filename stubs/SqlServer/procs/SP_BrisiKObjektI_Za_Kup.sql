-- Stand-in for SQL Server: procedure SP_BrisiKObjektI_Za_Kup (BazaKObj.BrisiObjektiZaKom; a-komint's delete with Konfig dm5 D): deletes every object (KObj) of client @Sifra_Kup before the client goes.
DELETE FROM KObj WHERE rtrim(Sifra_Kup) = rtrim(@Sifra_Kup);
