-- Stand-in for SQL Server: procedure sp_PodigniBrDok, the last number of the material documents of
-- a unit and type (BazaBrDok; the screen proposes the next one). No row when there is none yet.
SELECT Sifra_oe AS Sifra_OE, Sifra_dok AS Sifra_Dok, MAX(Broj_dok) AS Broj_dok
FROM Dokr WHERE Sifra_oe = @Sifra_oe AND Sifra_dok = @Sifra_dok
GROUP BY Sifra_oe, Sifra_dok;
