-- Stand-in seed of MeniLevoTests: the codes that reach MeniAkt only from the left menus
-- of screens (MeniAktSite.Akt.vb, "Codes that reach MeniAkt from the left menus ..."), which the
-- seeded operator sees in the left panel (no KonfMeniUser row: Zemi.MeniOznPC stays empty and
-- MeniLevoPrik runs) and here in the menus too. Each code whose host screen a menu code opens is
-- put, as seed/98zl-konfmeni.sql puts the submenus, under the top menu that holds its host's code.
-- The journals' screens (a-gknal, a-preglnalog, a-kartanal, a-kartsint, a-brutobilans) are hosted by
-- Pregled nalozi (a-pregl_nalozi), which stands on the toolbar among the buttons of Финансиско
-- пословање.
INSERT INTO KonfMeni (podmeni, moznost, aktdane, linijapred, predmoznost) VALUES
    -- Артикли (a-meni2): packaging groups, beside the packaging code table (a-ambal).
    ('a-meni2', 'a-gambal', 'D', 'D', ''),
    -- Материјални документи (a-meni4): from the work-order reports (a-pec_rabnal, a-kalo_razl,
    -- a-pvopo_rabnal ...).
    ('a-meni4', 'a-plan_pvosur', 'D', 'D', ''),
    ('a-meni4', 'a-potr_repro', 'D', 'N', ''),
    -- Анализи (a-meni5): from the warehouse-location reports (a-whm+, a-popis-whm), the lot
    -- comparison (a-spor_zal_lot_mat) and the packaging reports (a-pregledi_amb+).
    ('a-meni5', 'a-katpakuv', 'D', 'D', ''),
    ('a-meni5', 'a-mag_etiketi', 'D', 'N', ''),
    ('a-meni5', 'a-magstatus', 'D', 'N', ''),
    ('a-meni5', 'a-magzapprerab', 'D', 'N', ''),
    ('a-meni5', 'a-pr_gambal', 'D', 'N', ''),
    -- Финансиско пословање (a-meni6): the journals (host a-pregl_nalozi) and the automatic
    -- posting (host a-kstapki1).
    ('a-meni6', 'a-gknal', 'D', 'D', ''),
    ('a-meni6', 'a-preglnalog', 'D', 'N', ''),
    ('a-meni6', 'a-kartanal', 'D', 'N', ''),
    ('a-meni6', 'a-kartsint', 'D', 'N', ''),
    ('a-meni6', 'a-brutobilans', 'D', 'N', ''),
    ('a-meni6', 'a-avtkont', 'D', 'N', ''),
    -- Други работи (a-meni8): from the promotions (a-vnes_akciipromo).
    ('a-meni8', 'a-prod_akcii_promo', 'D', 'D', ''),
    -- Продажба (a-meni11): from the loyalty cards (a-kart_kor, a-vnes_kor, a-kartprom ...) and the
    -- sales-to-trade reports (a-mes_trade ...).
    ('a-meni11', 'a-izvdepoz', 'D', 'D', ''),
    ('a-meni11', 'a-kartdepoz', 'D', 'N', ''),
    ('a-meni11', 'a-kart_kontr_pregl', 'D', 'N', ''),
    ('a-meni11', 'a-mes_sold', 'D', 'N', ''),
    ('a-meni11', 'a-prod_povreme', 'D', 'N', '');
