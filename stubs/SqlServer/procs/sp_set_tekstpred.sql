-- Stand-in for SQL Server: procedure sp_set_tekstpred @Sifra_Oe, @Sifra_Dok, @Broj_Dok, @TekstPred,
-- @TekstPred_Bese OUTPUT (UnvForsSer; a-analvoz's vehicle row prints the invoice with the text of the
-- row's document above the items, then puts the old text back): the document's text before the items
-- (Dokr.TekstPred) becomes @TekstPred; @TekstPred_Bese is what it was.
SELECT COALESCE(TekstPred, '') AS TekstPred_Bese FROM Dokr
WHERE Sifra_oe = @Sifra_Oe AND Sifra_dok = @Sifra_Dok AND Broj_dok = @Broj_Dok;
UPDATE Dokr SET TekstPred = @TekstPred
WHERE Sifra_oe = @Sifra_Oe AND Sifra_dok = @Sifra_Dok AND Broj_dok = @Broj_Dok;
