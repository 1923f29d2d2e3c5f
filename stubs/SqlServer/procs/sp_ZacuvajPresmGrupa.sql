-- Stand-in for SQL Server: procedure sp_ZacuvajPresmGrupa, one group for calculation of a client
-- (a-presm_grupi, BazaPresmGrupi.CistoDodatnoNov).
INSERT INTO PresmGrupa (Sifra_Kup, Broj_PresmGrupa, Ime_PresmGrupa) VALUES (@Sifra_Kup, @Broj_PresmGrupa, @Ime_PresmGrupa);
