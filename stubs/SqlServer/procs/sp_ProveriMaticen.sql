-- Stand-in for SQL Server: procedure sp_ProveriMaticen @MatBr, @Sifra_Kor, @Postoi OUTPUT.
-- "PSM" when a card holder has this personal number and code, "PM" when the number is under
-- another code, otherwise empty (not registered).
SELECT CASE WHEN EXISTS (SELECT 1 FROM KartKor WHERE LK = @MatBr AND Sifra_Kor = @Sifra_Kor) THEN 'PSM'
            WHEN EXISTS (SELECT 1 FROM KartKor WHERE LK = @MatBr) THEN 'PM'
            ELSE '' END AS Postoi;
