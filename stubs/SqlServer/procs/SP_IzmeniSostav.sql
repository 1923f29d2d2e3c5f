-- Stand-in for SQL Server: procedure SP_IzmeniSostav, the header step of saving a bill of material
-- (BazaSostav.ParamNov/ParamIzm send no parameters; the rows follow through SP_ZacuvajSostav).
SELECT 0 AS RETURN_VALUE;
