-- Stand-in for SQL Server: procedure rk_Podatoci_Za_Prenos_EdenArt (a-promcen with "APT5" ticked,
-- ObrPromCena.SmeniCenaVoAPT5): the data of article @Sifra_artN for the registers of unit @Sifra_oe put
-- ready for the register service (PodatociZaPrenos, one row per unit and article, replaced): its name,
-- unit of measure, tariff and current price (KatArt), and when it was prepared.
INSERT OR REPLACE INTO PodatociZaPrenos (Sifra_OE, Sifra_Art, ImeArt, EdMera, Sifra_Tar, Cena, Datum)
SELECT CAST(@Sifra_oe AS INT), Sifra_Art, ImeArt, EdMera, Sifra_Tar, Cena, datetime('now', 'localtime')
FROM KatArt WHERE Sifra_Art = @Sifra_artN;
