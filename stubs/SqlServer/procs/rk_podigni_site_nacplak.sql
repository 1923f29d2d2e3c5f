-- Stand-in for SQL Server: procedure rk_podigni_site_nacplak (MaskProd.PodigniNacPlak). The codes
-- of all payment methods, in code order; the register then reads each one.
SELECT Sifra_Nac FROM NacPlak ORDER BY Sifra_Nac;
