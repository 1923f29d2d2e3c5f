-- Stand-in for SQL Server: procedure sp_BrisiDevStavKons (BazaKonsDok.DodBrs, a-konsdok): the items
-- of consignment document @DevKonsID removed from DevStavKons, before a change stores them anew or
-- the document is deleted.
DELETE FROM DevStavKons WHERE EXISTS (SELECT 1 FROM DevKons d WHERE d.DevkonsID = @DevKonsID
    AND d.Sifra_OE = DevStavKons.Sifra_Oe AND d.Sifra_Dok = DevStavKons.Sifra_Dok AND d.Broj_Kons = DevStavKons.Broj_Kons);
