-- Stand-in for SQL Server: procedure sp_Daj_UDFStavki @XML (UnvUDFFunk.DajUDFParam; IzvMatic's client
-- list with a UDF layout): the extra parameters layout @XML gives the list's procedure (UDFStavki):
-- the procedure, parameter name, value, type (IN, DE, DA or text) and the report title, in order.
SELECT Procedura, Param, VrednParam, TipParam, Naslov FROM UDFStavki WHERE XML = @XML ORDER BY Rbr;
