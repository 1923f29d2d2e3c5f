-- Stand-in for SQL Server: procedure SP_NajdiPodgr @sifra_art, @sifra_podg OUTPUT (UnvMater.NajdiPodgrZaArt;
-- a-vnes_cenpokomint with Konfig podgr_isti_ceni, the orders' special subgroups, a-matdok's order
-- links): the article's subgroup (KatArt), empty for an unknown article.
SELECT COALESCE((SELECT Sifra_Podg FROM KatArt WHERE Sifra_Art = @sifra_art), '') AS sifra_podg;
