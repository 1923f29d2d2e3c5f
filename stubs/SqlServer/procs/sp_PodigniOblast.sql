-- Stand-in for SQL Server: procedure sp_PodigniOblast @Sifra_Oblast: one area of the articles'
-- hierarchy with the assortment it belongs to and that one's name (a-oblast, BazaOblast).
SELECT o.Sifra_Oblast, o.Ime_Oblast, o.Sifra_Asort, a.Ime_Asort
FROM Oblast o LEFT JOIN Asortiman a ON a.Sifra_Asort = o.Sifra_Asort
WHERE (@Sifra_Oblast IS NULL OR o.Sifra_Oblast = CAST(@Sifra_Oblast AS INTEGER));
