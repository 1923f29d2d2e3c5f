-- Stand-in for SQL Server: procedure sp_PodigniNarackiSkrSoID @NarID (the order picked from
-- sp_PreglNarKratokF12's list: MaskNar, MaskNarBO, MaskDevKalk, the label screens, a-naracka_scan):
-- the unit, type and number of the order of that ID.
SELECT Sifra_oe AS Sifra_OE, Sifra_nar AS Sifra_Nar, Broj_nar AS Broj_Nar FROM Naracki WHERE NarID = @NarID;
