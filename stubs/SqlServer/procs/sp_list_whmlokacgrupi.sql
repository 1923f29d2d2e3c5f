-- Stand-in for SQL Server: procedure sp_list_whmlokacgrupi (a-whmlokacgrupi, the Pregled button:
-- IzvEdnost.PregWhmLokacGrupi): the warehouse locations each group of articles goes to
-- (WhmLokacGrupi), by unit, group (with its name) and priority.
SELECT w.Sifra_Oe, w.Sifra_Gr, g.Ime_Gr, w.Lokac_ID, w.Prioritet
FROM WhmLokacGrupi w LEFT JOIN Grupi g ON g.Sifra_Gr = w.Sifra_Gr
ORDER BY w.Sifra_Oe, w.Sifra_Gr, w.Prioritet, w.Lokac_ID;
