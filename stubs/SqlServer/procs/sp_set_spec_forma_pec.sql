-- Stand-in for SQL Server: procedure sp_set_spec_forma_pec @Sifra_Oe, @Sifra_Dok, @Broj_Dok,
-- @Spec_Forma_Pec (UnvForsSer; a-analvoz's vehicle row prints the invoice on the vehicle form V or the
-- plain one, then sets it back): the document's print form (Dokr.Spec_Forma_Pec).
UPDATE Dokr SET Spec_Forma_Pec = @Spec_Forma_Pec
WHERE Sifra_oe = @Sifra_Oe AND Sifra_dok = @Sifra_Dok AND Broj_dok = @Broj_Dok;
