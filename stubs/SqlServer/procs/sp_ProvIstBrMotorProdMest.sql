-- Stand-in for SQL Server: procedure sp_ProvIstBrMotorProdMest, another point of sale with the same
-- serial number (BazaProdMest.ProveriBrMotor): its code, or NULL.
SELECT (SELECT Sifra_Mest FROM ProdMest WHERE BrMotor = @BrMotor AND Sifra_Mest <> COALESCE(@Sifra_MestProv, '')
        ORDER BY Sifra_Mest LIMIT 1) AS Sifra_Mest;
