-- Stand-in for SQL Server, seed of ZiroSmetkiTests: what the save and delete procedures
-- need to take the parameters they are sent.
-- SP_BrisiMatic's view when the caller sends no @Tabela: BazaKBanki (a-kbanki) deletes a client's
-- account by @Sifra_kup and @RbrBan, so its Kluc is the two joined.
CREATE VIEW Matic_ AS SELECT *, Sifra_Kup || '/' || RbrBan AS Kluc FROM KBanki;
CREATE TRIGGER Matic__Brisi INSTEAD OF DELETE ON Matic_ BEGIN DELETE FROM KBanki WHERE Sifra_Kup || '/' || RbrBan = OLD.Kluc; END;
