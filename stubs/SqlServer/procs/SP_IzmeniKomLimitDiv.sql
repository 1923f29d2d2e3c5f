-- Stand-in for SQL Server: procedure SP_IzmeniKomLimitDiv, the header save of a client's division
-- limits (BazaKomLimitDiv): the client has no columns of its own here, the rows are saved one by
-- one (SP_ZacuvajKomlimitDiv).
SELECT 0 AS RETURN_VALUE;
