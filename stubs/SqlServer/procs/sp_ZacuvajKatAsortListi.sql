-- Stand-in for SQL Server: procedure sp_ZacuvajKatAsortListi (BazaKatAsortListi, a-katlisti): one row of the list.
INSERT INTO KatAsortListi (Broj_ALista, Sifra1, Sifra2, Reden_broj) VALUES (@Broj_ALista, @Sifra1, @Sifra2, @Reden_broj);
