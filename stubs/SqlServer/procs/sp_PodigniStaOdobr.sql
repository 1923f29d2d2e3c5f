-- Stand-in for SQL Server: procedure sp_PodigniStaOdobr, a financial approval's items with their
-- invoices' unit, type, number, date, term and what is paid of them (BazaFinDok.SmestiStavkiOdobr).
SELECT s.AnID_Fak, s.POsn, s.Proc_Odobr, s.Iznos_Fra, f.Sifra_OE, f.Sifra_Dok, f.Broj_Dok, f.Datum_Dok, f.Rok,
       f.Plateno_Dolzi, s.AnID_Upl
FROM StaOdobr s JOIN FinDok f ON f.AnID = s.AnID_Fak
WHERE s.AnID_Odob = @AnID_Odob
ORDER BY s.rowid;
