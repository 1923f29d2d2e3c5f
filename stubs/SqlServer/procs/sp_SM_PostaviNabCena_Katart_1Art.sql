-- Stand-in for SQL Server: procedure sp_SM_PostaviNabCena_Katart_1Art, the article's invoice and
-- net purchase price in KatArt from its active list valid today (an action list before a regular
-- one): the price, and the price less discounts 1 to 3 in cascade (a-sm-cenartnab,
-- BazaTenokSMCenArtNab.Postavi_NabC_Kata). Without such a list KatArt stays as it is.
UPDATE KatArt SET
    Fakturna = COALESCE((SELECT CenaNab FROM SMCenArtNab n WHERE n.Sifra_Art = KatArt.Sifra_Art AND n.Aktiven = 'D'
        AND date(n.Vazi_Od) <= date('now') AND date(n.Vazi_Do) >= date('now') ORDER BY n.TipRedAkc, n.Vazi_Od DESC LIMIT 1), Fakturna),
    Nabavna = COALESCE((SELECT ROUND(CenaNab * (1 - RabatProc1 / 100.0) * (1 - RabatProc2 / 100.0) * (1 - RabatProc3 / 100.0), 4)
        FROM SMCenArtNab n WHERE n.Sifra_Art = KatArt.Sifra_Art AND n.Aktiven = 'D'
        AND date(n.Vazi_Od) <= date('now') AND date(n.Vazi_Do) >= date('now') ORDER BY n.TipRedAkc, n.Vazi_Od DESC LIMIT 1), Nabavna)
WHERE Sifra_Art = @Sifra_Art;
