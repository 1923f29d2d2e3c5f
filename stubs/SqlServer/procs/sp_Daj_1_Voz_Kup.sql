-- Stand-in for SQL Server: procedure sp_Daj_1_Voz_Kup @Sifra_Kup, @Sifra_Art OUTPUT, @KolkuVoz OUTPUT
-- (SrvAvto; a-servis_rn_priem with Konfig autoauto D proposes the client's vehicle for the work
-- order): how many vehicles the client owns (Vozila.Sifra_Kup) and, when it is one, that vehicle.
SELECT CASE WHEN COUNT(*) = 1 THEN MAX(Sifra_Art) ELSE '' END AS Sifra_Art, COUNT(*) AS KolkuVoz
FROM Vozila WHERE Sifra_Kup = @Sifra_Kup;
