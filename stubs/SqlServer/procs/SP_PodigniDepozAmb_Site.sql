-- Stand-in for SQL Server: procedure SP_PodigniDepozAmb_Site (UnvDepozAmb.NapolniLookup /
-- DajTabelaDepozAmb; a-matdok's items and a-dgen with Konfig DepozAmb_Dali: the deposit packaging
-- that goes with the articles of a deposit group): every deposit group (DepozAmb) with its packaging
-- article and deposit price, by group.
SELECT Sif_Depoz_Amb, Sifra_Art, Cena_Depoz_Amb FROM DepozAmb ORDER BY Sif_Depoz_Amb;
