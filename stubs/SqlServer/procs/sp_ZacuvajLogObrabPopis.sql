-- Stand-in for SQL Server: procedure sp_ZacuvajLogObrabPopis, one row of the log of the processing of
-- a stock count (ObrKnizPopis.ZapisiLog: a-rpopis), with the time it was processed.
INSERT INTO LogObrabPopis (IDPopis, Sifra_OE, Datum_Popis, Korisnik, Datum_Zaliha, KojaCena)
VALUES (@IDPopis, @Sifra_OE, @Datum_Popis, @Korisnik, @Datum_Zaliha, @KojaCena);
