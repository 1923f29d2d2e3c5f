-- Stand-in for SQL Server: procedure sp_list_kreditopomena (a-opomenakredit, the Pregled button:
-- IzvEdnost.PregKreditOpomena): every reminder on a loan (KreditOpomena) with its type's name.
SELECT o.Sifra_oe, o.Broj_kredit, o.Broj_Opomena, o.Datum_Opomena, o.Tip_Opomena, t.ImeTipOpomena, o.Kratok_Opis_Opomena, o.OpisOpomena
FROM KreditOpomena o LEFT JOIN KreditTipOpomena t ON t.Tip_Opomena = o.Tip_Opomena
ORDER BY o.Sifra_oe, o.Broj_kredit, o.Broj_Opomena;
