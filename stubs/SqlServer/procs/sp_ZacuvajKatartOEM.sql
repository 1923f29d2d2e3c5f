-- Stand-in for SQL Server: procedure sp_ZacuvajKatartOEM @Sifra_Art, @OEMBroj, @OpisOEM, @RbrOEM
-- (BazaArtikl, a-katart with Konfig oemdali D: each number of the OEM grid): stores it at its place.
INSERT INTO KatartOEM (Sifra_Art, OEMBroj, OpisOEM, RbrOEM) VALUES (@Sifra_Art, @OEMBroj, @OpisOEM, @RbrOEM);
