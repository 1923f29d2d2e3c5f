-- Stand-in for SQL Server: procedure sp_vm_zatv_komis @Sifra_Oe, @Sifra_Nar, @Broj_Nar, @Moze OUTPUT,
-- @OpisGrs OUTPUT (UnvDokNarVrski.Zatv_Komisioniranje; a-matdok with Konfig dm5 D, a delivery note of
-- type 4 of unit 101 realising a consignment order of type 26 of the receiving unit): the
-- consignment order is closed (Naracki.Realiziran D); @Moze 'D', or 'N' with the reason when there is
-- no such order.
UPDATE Naracki SET Realiziran = 'D', Realiz_Na = datetime('now', 'localtime')
WHERE Sifra_oe = CAST(@Sifra_Oe AS INTEGER) AND Sifra_nar = CAST(@Sifra_Nar AS INTEGER) AND Broj_nar = CAST(@Broj_Nar AS INTEGER);
SELECT CASE WHEN changes() > 0 THEN 'D' ELSE 'N' END AS Moze,
       CASE WHEN changes() > 0 THEN '' ELSE 'Nema naracka ' || @Sifra_Oe || '/' || @Sifra_Nar || '/' || @Broj_Nar END AS OpisGrs;
