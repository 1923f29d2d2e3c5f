-- Stand-in for SQL Server: procedure sp_ProvRazlSkenArtPoNar @NarID (UnvNarForm.ProveriRazlikiSoSkeniraniArtikalPoNaracka;
-- saving an order in a-profak / a-nar_prod, MaskNar): the articles the warehouse scanned for order @NarID
-- (MagStavr.NarID), each once; the screen refuses the save when one of them is no longer among the
-- order's items ("m-izbrisanskenart").
SELECT DISTINCT Sifra_Art FROM MagStavr WHERE NarID = @NarID AND Sifra_Art IS NOT NULL;
