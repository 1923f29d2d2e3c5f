-- Stand-in for SQL Server: procedure SP_ZacuvajAkcijaPromo, a new promotion (a-vnes_akciipromo,
-- BazaAkciiPromo.ParamNov); its articles follow through sp_ZacuvajAkcijaPromoSta.
INSERT INTO AkciiPromo (Ozn_Akcija, Opis_Akcija, Aktivna, Datum_Poc, Datum_Kr, Sif_GrPat, Sifra_Podelba)
VALUES (rtrim(@Ozn_Akcija), @Opis_Akcija, @Aktivna, @Datum_Poc, @Datum_Kr, @Sif_GrPat, @Sifra_Podelba);
