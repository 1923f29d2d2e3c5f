-- Stand-in for SQL Server: procedure sp_PodigniDokrSite, the header of one material document to
-- print (IzvMater.FakturaKalkulacija and the other printed forms): the Dokr row with the client,
-- the unit, the receiving unit and the type's titles. Toc200 is the stored total, in the type's
-- sign: positive for a document of its normal direction. With @DajTezinaAmb 'D' (Konfig DajTezAmb)
-- TezinaAmb is the weight of the document's packaging: its items of the packaging catalogue (KatAmb),
-- pieces times Tezina_Amb.
SELECT d.*,
       IFNULL(m.ImeKup, '') AS ImeKup, IFNULL(m.ImeKup2, '') AS ImeKup2, IFNULL(m.Alt_ImeKup, '') AS Alt_ImeKup,
       IFNULL(m.Adresa, '') AS Adresa, IFNULL(m.SMesto, '') AS SMesto, IFNULL(m.Posta, '') AS Posta, IFNULL(m.Zemja, '') AS Zemja,
       IFNULL(m.Telefon, '') AS Telefon, IFNULL(m.Danocen, '') AS Danocen, IFNULL(m.MatBr, '') AS MatBr,
       IFNULL(m.Kontakt, '') AS Kontakt, IFNULL(m.DogovorBroj, '') AS DogovorBroj, IFNULL(m.Sopstvenik, '') AS Sopstvenik,
       IFNULL(m.Ziro, '') AS Smetka, IFNULL(m.Banka, '') AS Banka,
       o.ImeOrg AS ImeOrg, IFNULL(o.OrgAdresa, '') AS OAdresa, IFNULL(o.OrgGrad, '') AS OSMesto, IFNULL(o.OrgPosta, '') AS OPosta,
       IFNULL(p.ImeOrg, '') AS ImePrim, IFNULL(o.MestoIsporaka, '') AS MestoIsporaka,
       IFNULL(t.NaslovDok, t.ImeDok) AS NaslovDok, IFNULL(t.NaslovIspr, IFNULL(t.NaslovDok, t.ImeDok)) AS NaslovIspr,
       '' AS ImeObj, '' AS ImeNivo, '' AS ImePrev, '' AS Opis_Ispratnici, '' AS Sifra_Oper, '' AS Sifra_Opiz,
       CASE WHEN @DajTezinaAmb = 'D' THEN IFNULL((SELECT ROUND(SUM(s.Kolic * IFNULL(a.Tezina_Amb, 0)), 3) FROM Stavr s
                                                  JOIN KatAmb a ON a.Sifra_Amb = s.Sifra_Art WHERE s.DokrID = d.DokrID), 0)
            ELSE 0 END AS TezinaAmb
FROM Dokr d
LEFT JOIN Komint m ON m.Sifra_Kup = d.Sifra_Kup
LEFT JOIN OrgEd o ON o.Sifra_OE = d.Sifra_oe
LEFT JOIN OrgEd p ON p.Sifra_OE = d.Sifra_Prim
LEFT JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok
WHERE d.Sifra_oe = @Sifra_OE AND d.Sifra_dok = @Sifra_Dok AND d.Broj_dok = @Broj_Dok
ORDER BY d.DokrID DESC LIMIT 1;
