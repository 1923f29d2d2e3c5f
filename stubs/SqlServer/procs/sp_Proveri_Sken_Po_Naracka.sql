-- Stand-in for SQL Server: procedure sp_Proveri_Sken_Po_Naracka @NarID, @Rezultat OUTPUT
-- (UnvNarForm.ProveriSkeniranoPoNaracka: changing an order asks first when warehouse items were
-- already scanned for it): how many warehouse items (MagStavr) carry the order's NarID.
SELECT COUNT(*) AS Rezultat FROM MagStavr WHERE NarID = @NarID;
