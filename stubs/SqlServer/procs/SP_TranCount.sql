-- Stand-in for SQL Server: procedure SP_TranCount @AktivniTransakcii OUTPUT (BazaOpstObj
-- .SlobodnoTransakcija, before a save opens its transaction): the connection's open transactions.
SELECT @trancount AS AktivniTransakcii;
