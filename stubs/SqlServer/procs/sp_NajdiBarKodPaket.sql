-- Stand-in for SQL Server: procedure sp_NajdiBarKodPaket @Sifra_Art, OUTPUT @Nom, @ZaKolic
-- (BazaArtikl.DajBarKodIKolicPaket; the GS1-128 mark of a lot line, BazaMagStavr.OdLotVoSpecOzn, under
-- the firm mask GS1_128 with Konfig TrebaZaKolicVoAbarKod D): the barcode and quantity of the article's
-- package (ABarPak), the one holding the most; none: both left unset.
SELECT Nom, ZaKolic FROM ABarPak WHERE Sifra_Art = @Sifra_Art ORDER BY ZaKolic DESC LIMIT 1;
