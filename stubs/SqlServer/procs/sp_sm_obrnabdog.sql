-- Stand-in for SQL Server: procedure sp_sm_obrnabdog, the agreed purchase prices of every article
-- into KatArt (a-obrnabdog, ObrSMNabDog): from the article's active purchase list valid today (an
-- action list before a regular one) its price as Fakturna, and as Nabavna that price less the
-- list's discounts 1 to 3 and less discount 1 of the agreement of the list's supplier valid today
-- for the article's group for calculation (else the supplier's own level, group 0), in cascade.
-- Returns 1 when no article has such a list, else 0.
UPDATE KatArt SET
    Fakturna = (SELECT n.CenaNab FROM SMCenArtNab n WHERE n.Sifra_Art = KatArt.Sifra_Art AND n.Aktiven = 'D'
        AND date(n.Vazi_Od) <= date('now') AND date(n.Vazi_Do) >= date('now') ORDER BY n.TipRedAkc, n.Vazi_Od DESC LIMIT 1),
    Nabavna = (SELECT ROUND(n.CenaNab * (1 - n.RabatProc1 / 100.0) * (1 - n.RabatProc2 / 100.0) * (1 - n.RabatProc3 / 100.0)
            * (1 - COALESCE((SELECT s.RabatProc1 FROM SMCenDob d JOIN SMCenDob_Sta s ON s.SMCenDobID = d.SMCenDobID AND s.Sifra_Kup = d.Sifra_Kup
                WHERE d.Sifra_Kup = n.Sifra_Kup AND d.Aktiven = 'D' AND date(d.Vazi_Od) <= date('now') AND date(d.Vazi_Do) >= date('now')
                  AND s.Broj_PresmGrupa IN (0, CAST(KatArt.broj_presmgrupa AS INT))
                ORDER BY d.TipRedAkc, s.Broj_PresmGrupa DESC LIMIT 1), 0) / 100.0), 4)
        FROM SMCenArtNab n WHERE n.Sifra_Art = KatArt.Sifra_Art AND n.Aktiven = 'D'
        AND date(n.Vazi_Od) <= date('now') AND date(n.Vazi_Do) >= date('now') ORDER BY n.TipRedAkc, n.Vazi_Od DESC LIMIT 1)
WHERE EXISTS (SELECT 1 FROM SMCenArtNab n WHERE n.Sifra_Art = KatArt.Sifra_Art AND n.Aktiven = 'D'
    AND date(n.Vazi_Od) <= date('now') AND date(n.Vazi_Do) >= date('now'));
SELECT CASE WHEN changes() = 0 THEN 1 ELSE 0 END AS RETURN_VALUE;
