-- Stand-in for SQL Server: procedure SP_TranCount @AktivniTransakcii OUTPUT (@@TRANCOUNT;
-- BazaOpstObj.SlobodnoTransakcija asks it on the shared connection before a save opens its own
-- transaction there, e.g. a-otkupmleko's receipts): none is open on that path, 0.
SELECT 0 AS AktivniTransakcii;
