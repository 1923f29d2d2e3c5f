-- Stand-in for SQL Server: procedure fx_DajUserPrivil @NIme_User, @TipPrivil, @ImePrivil and
-- the outputs @PrivilSodrz, @Param1..@Param7, @dParam1..@dParam3. One privilege of a user.
SELECT PrivilSodrz, Param1, Param2, Param3, Param4, Param5, Param6, Param7, dParam1, dParam2, dParam3
FROM Priv_User
WHERE NIme_User = @NIme_User AND TipPrivil = @TipPrivil AND ImePrivil = @ImePrivil;
