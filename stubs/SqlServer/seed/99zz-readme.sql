-- Stand-in for SQL Server: seed of the README's examples. sp_Konfig with an empty field name: SQL
-- Server refuses a column named by an empty name with its error 1038; inserting here raises it
-- (SQLite raises errors only in triggers, as sp_password_Odbieno does).
CREATE TABLE sp_Konfig_Odbieno (Pole NVARCHAR(128));
CREATE TRIGGER sp_Konfig_Odbieno_Greska BEFORE INSERT ON sp_Konfig_Odbieno
BEGIN SELECT RAISE(ABORT, 'An object or column name is missing or empty. For SELECT INTO statements, verify each column has a name. For other statements, look for empty alias names. Aliases defined as "" or [] are not allowed. Change the alias to a valid name.'); END;
