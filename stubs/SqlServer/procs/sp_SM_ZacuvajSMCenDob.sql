-- Stand-in for SQL Server: procedure sp_SM_ZacuvajSMCenDob, a new price list of a supplier
-- (a-sm-cendob, BazaTenokSMCenDob.ZacuvajCenGlava): its new id in @SMCenDobID.
INSERT INTO SMCenDob (Sifra_Kup, SMCenDob_Ime, Vazi_Od, Vazi_Do, Rok_Plak, TipRedAkc, Aktiven)
VALUES (@Sifra_Kup, @SMCenDob_Ime, @Vazi_Od, @Vazi_Do, @Rok_Plak, @TipRedAkc, @Aktiven);
SELECT last_insert_rowid() AS SMCenDobID;
