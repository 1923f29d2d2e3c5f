-- Stand-in for SQL Server: procedure sp_ZacuvajPocNabCeniLanvenex, run after each save of an
-- opening purchase price (BazaPocNabCeni.CistoDodatnoNov) with the unit, article and price: the
-- price is kept on the unit's article's row.
UPDATE PocNabCeni SET NabCena = @NabCena WHERE Sifra_Oe = @Sifra_Oe AND Sifra_Art = @Sifra_art;
