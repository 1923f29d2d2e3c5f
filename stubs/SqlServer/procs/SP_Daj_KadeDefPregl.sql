-- Stand-in for SQL Server: procedure SP_Daj_KadeDefPregl @Operacija, @Sifra_Oper, OUTPUT @KadeDefPregl
-- (BazaTenok.vb BazaTenokKonfPregled.KadeDefPregl; every report screen, PodgOpst.PregledKadeFlex, with
-- Konfig konfpregled D): the output the screen @Operacija (its menu code) opens on for the operator,
-- from KadeDefPregl: the operator's own row first, else the row for every operator (NULL when none).
SELECT (SELECT k.KadeDefPregl FROM KadeDefPregl k WHERE k.Operacija = @Operacija
    AND (k.Sifra_Oper = @Sifra_Oper OR k.Sifra_Oper IS NULL) ORDER BY k.Sifra_Oper IS NULL LIMIT 1) AS KadeDefPregl;
