-- Stand-in for SQL Server: procedure SP_IzmeniTarModel @Sifra_TarModel, @Ime_TarModel
-- (BazaTarModel.ParamIzm, a-tarmodel): the new name of the model of that code.
UPDATE TarModel SET Ime_TarModel = @Ime_TarModel WHERE Sifra_TarModel = @Sifra_TarModel;
