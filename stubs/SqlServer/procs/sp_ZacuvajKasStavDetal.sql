-- Stand-in for SQL Server: procedure sp_ZacuvajKasStavDetal (BazaKasStav.DodZac): one line of the
-- entry's split over accounts.
INSERT INTO KasStavDetal (KStaID, Rbr, Kto_Anal, Iznos, Opis) VALUES (@KStaID, @Rbr, @Kto_Anal, @Iznos, @Opis);
