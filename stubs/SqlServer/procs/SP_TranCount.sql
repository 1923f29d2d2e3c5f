-- Stand-in for SQL Server: procedure SP_TranCount @AktivniTransakcii OUTPUT (BazaOpstObj.
-- ProveriBrojAktivniTransakcii): @@TRANCOUNT of the connection it runs on. The program runs it on
-- its main connection with no transaction, which SqlClient allows only while that connection has
-- none open, so the count it can see is 0.
SELECT 0 AS AktivniTransakcii;
