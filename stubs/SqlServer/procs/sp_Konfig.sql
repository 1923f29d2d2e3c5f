-- Stand-in for SQL Server: procedure sp_Konfig @Pole, @DataType, @Golemina, @Vrednost, @Akcija
-- (ObrKonfigIzm, a-konfigizm): with @Akcija 'D', sets the program setting @Pole (a column of
-- Konfig) to @Vrednost, which the screen quotes ('...') when it is not a whole number. A setting
-- Konfig has no column for is refused (SQLite cannot add a column only when it is missing), an
-- empty name with SQL Server's error for a name missing or empty (sp_Konfig_Odbieno, seed/99zz-readme.sql).
-- @DataType and @Golemina (the type and size SQL Server would give a new column) mean nothing
-- here: Konfig's columns are untyped.
INSERT INTO sp_Konfig_Odbieno SELECT @Pole WHERE trim(IFNULL(@Pole, '')) = '';
UPDATE Konfig SET [{@Pole}] = CASE WHEN @Vrednost LIKE '''%''' THEN substr(@Vrednost, 2, length(@Vrednost) - 2) ELSE @Vrednost END
WHERE @Akcija = 'D';
