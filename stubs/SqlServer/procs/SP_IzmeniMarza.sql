-- Stand-in for SQL Server: procedure SP_IzmeniMarza @sifra_art, @proc_marza (the margin typed on
-- an item of a document or an order: MaskDokrStavki, MaskNarStavki, MaskNarStavMul, MaskNarStavBO,
-- under Konfig MarzaOdMatVoArt other than N): it becomes the article's margin in percent
-- (KatArt.Proc_Marza), which a-katart shows.
UPDATE KatArt SET Proc_Marza = @proc_marza WHERE Sifra_Art = rtrim(@sifra_art);
