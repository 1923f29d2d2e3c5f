-- Stand-in for SQL Server: procedure sp_KomintSoKolRab @Sifra_Kup (the detail of the clients'
-- general conditions, IzvMater.PrOpstiUsloviKomint): the clients (or the one given) with a
-- contract number or a quantity discount (ObrKomercUsl, a-komercuslkup).
-- @Datum_Od, @Datum_Do, @Sif_Kup_Gen, @Tip_Sif_Art and @Tip_Sif_Kup are never sent to it: they
-- are the master report's (sp_Cenovnici_Istorija); this subreport gets @Sifra_Kup only.
SELECT Sifra_Kup, ImeKup, DogovorBroj, Uces_Kol FROM Komint
WHERE (@Sifra_Kup IS NULL OR Sifra_Kup = @Sifra_Kup) AND (COALESCE(Uces_Kol, 0) <> 0 OR COALESCE(DogovorBroj, '') <> '')
ORDER BY Sifra_Kup;
