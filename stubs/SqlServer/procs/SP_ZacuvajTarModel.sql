-- Stand-in for SQL Server: procedure SP_ZacuvajTarModel @Sifra_TarModel, @Ime_TarModel
-- (BazaTarModel.ParamNov, a-tarmodel): a new model.
INSERT INTO TarModel (Sifra_TarModel, Ime_TarModel) VALUES (@Sifra_TarModel, @Ime_TarModel);
