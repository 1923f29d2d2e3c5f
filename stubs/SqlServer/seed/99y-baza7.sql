-- Stand-in for SQL Server, seed of baza7 (issue 42, round 4; tests at the end of AnaliziTests,
-- MaterijalTests, MenadzmentTests): unit 7 and its rows.
-- With Konfig konfpregled D the article-turnover analysis (a-analmatdok) opens on the grid for the
-- operator, on the preview for everyone else.
INSERT INTO KadeDefPregl (Operacija, Sifra_Oper, KadeDefPregl) VALUES ('a-analmatdok', 'operator', 'G'), ('a-analmatdok', NULL, 'E');
