-- Stand-in for SQL Server: procedure SP_PreglDivizii (a-gknal with Konfig divizspec D or T:
-- BazaDivizii.PodigniSiteDivizii, the divisions a posting on an account kept by division is split
-- over in the divisions' dialog): every division of Divizii, by code.
SELECT Sifra_Div, ImeDiv FROM Divizii ORDER BY Sifra_Div;
