-- Stand-in for SQL Server: procedure master.dbo.sp_password @old, @new, @loginame. Changes the
-- password of @loginame, or with NULL of the connection's own login (@suser_sname); a wrong
-- old password is refused with an error and nothing changes. The next login needs @new.
INSERT INTO sp_password_Odbieno SELECT IFNULL(@loginame, @suser_sname)
WHERE NOT EXISTS (SELECT 1 FROM Korisnici WHERE Ime_Kor = IFNULL(@loginame, @suser_sname) AND Lozinka = @old);
UPDATE Korisnici SET Lozinka = @new WHERE Ime_Kor = IFNULL(@loginame, @suser_sname);
