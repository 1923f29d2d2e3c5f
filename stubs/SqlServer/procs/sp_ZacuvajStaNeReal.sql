-- Stand-in for SQL Server: procedure sp_ZacuvajStaNeReal (BazaDokr.ZacuvajNedost: a-matdok and the
-- other document screens saving a document that realises an order by location, Konfig narpolokac,
-- one call per order line left undelivered): stores the line in StaNeReal from @DokrId, @NarId,
-- @Sifra_art, @Kolic_Nar, @Kolic_Real, @Opis, @AktNeakt; returns 0.
INSERT INTO StaNeReal (DokrId, NarId, Sifra_art, Kolic_Nar, Kolic_Real, Opis, AktNeakt)
VALUES (@DokrId, @NarId, @Sifra_art, @Kolic_Nar, @Kolic_Real, @Opis, @AktNeakt);
