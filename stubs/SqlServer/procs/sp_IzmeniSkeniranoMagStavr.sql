-- Stand-in for SQL Server: procedure sp_IzmeniSkeniranoMagStavr @NarID_OD_Koja, @NarID_VO_Koja
-- (UnvNarForm.PrefliSkeniranoVoNaracka; a-podelnar): the warehouse items scanned for the original
-- order (MagStavr.NarID) of the articles the new sub-order holds (StaNaracki) now belong to it.
UPDATE MagStavr SET NarID = @NarID_VO_Koja
WHERE NarID = @NarID_OD_Koja
  AND Sifra_Art IN (SELECT Sifra_art FROM StaNaracki WHERE NarID = @NarID_VO_Koja);
