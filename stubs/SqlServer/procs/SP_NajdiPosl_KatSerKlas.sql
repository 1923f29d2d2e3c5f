-- Stand-in for SQL Server: procedure SP_NajdiPosl_KatSerKlas @Sifra_Art, @PoslKontrSer OUTPUT
-- (BazaKatSerKlas.NajdiInicBrojac, a-matdok with Konfig matdoksoserbr D: the next serial numbers
-- of a receipt follow it): the article's highest serial number, NULL for an article with none.
SELECT MAX(KontrSer) AS PoslKontrSer FROM KatSerKlas WHERE Sifra_Art = @Sifra_Art;
