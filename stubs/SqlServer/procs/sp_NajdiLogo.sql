-- Stand-in for SQL Server: procedure sp_NajdiLogo @TipObr, @Sifra_OE, @Sifra_Dok, the header and
-- footer of a printed form (IzvMater.NajdiPodZaDok, IzvFin): the unit's name, address, city and
-- phone, the print settings row of Logo (LogoID) with its decimals, the type's footer texts, and
-- the layout's positions and fonts left at the form's defaults (0, ''); or the letterhead stored
-- for the form type (a-prom_logo, BazaIzmLogo).
SELECT IFNULL(o.ImeOrg, '') AS ImePret, IFNULL(o.OrgAdresa, '') AS Adresa, IFNULL(o.OrgGrad, '') AS Mesto,
       IFNULL(o.OrgTelefon, '') AS Telefon, '' AS EMail, '' AS Ziro, '' AS Banka, '' AS DDVBroj, @TipObr AS TipObr,
       l.LogoID AS LogoID, IFNULL(l.DecKolic, 2) AS DecKolic, IFNULL(l.DecCena, 2) AS DecCena, IFNULL(l.Kasa, 'N') AS Kasa,
       IFNULL(l.AltSifArt, 'N') AS AltSifArt, IFNULL(l.AltImeArt, 'N') AS AltImeArt, IFNULL(l.PrikPakuv, 'N') AS PrikPakuv,
       IFNULL(l.PrikKomint, 'D') AS PrikKomint, IFNULL(l.PrikVremePec, 'N') AS PrikVremePec,
       IFNULL(t.TekstDolu1, '') AS TextDolu1, IFNULL(t.TekstDolu2, '') AS TextDolu2, IFNULL(t.TekstDolu3, '') AS TextDolu3,
       IFNULL(t.TekstDolu4, '') AS TextDolu4, IFNULL(t.TekstDolu5, '') AS TextDolu5, IFNULL(t.TekstDolu6, '') AS TextDolu6,
       '' AS TextDolu7, '' AS SpecFormaTekst, '' AS PaperSize, '' AS PatnikDaNe, '' AS Podr, '' AS PrikAltImeKup, '' AS PrikBarKod,
       0 AS LeftOff, 0 AS LeftLogo, 0 AS TopLogo, 0 AS SirinaLogo, 0 AS VisinaLogo, 0 AS LeftKomint, 0 AS TopKomint,
       0 AS SirinaKomint, 0 AS VisinaKomint, 0 AS LeftSlTekst, 0 AS TopSlTekst, 0 AS SirinaSlTekst, 0 AS VisinaSlTekst,
       0 AS LeftDopTxt, 0 AS TopDopTxt, 0 AS LeftDolu4, 0 AS TopDolu4, 0 AS LeftDolu5, 0 AS TopDolu5, 0 AS LeftDolu6,
       0 AS TopDolu6, 0 AS LeftDolu7, 0 AS TopDolu7, 0 AS VisMemoGore, 0 AS VisMemoDolu,
       '' AS FontI_ImePret, '' AS FontI_Nsl, '' AS FontI_EMail, '' AS FontI_Komint, '' AS FontI_SlTekst, '' AS FontI_Dospeva,
       '' AS FontI_Dolu1, '' AS FontI_Dolu2, 0 AS FontSi_ImePret, 0 AS FontSi_Nsl, 0 AS FontSi_EMail, 0 AS FontSi_Komint,
       0 AS FontSi_SlTekst, 0 AS FontSi_Dospeva, 0 AS FontSi_Dolu1, 0 AS FontSi_Dolu2, '' AS FontSt_ImePret, '' AS FontSt_Nsl,
       '' AS FontSt_EMail, '' AS FontSt_Komint, '' AS FontSt_SlTekst, '' AS FontSt_Dospeva, '' AS FontSt_Dolu1, '' AS FontSt_Dolu2
FROM (SELECT MIN(LogoID) AS LogoID FROM Logo) x
JOIN Logo l ON l.LogoID = x.LogoID
LEFT JOIN OrgEd o ON o.Sifra_OE = IFNULL(@Sifra_OE, (SELECT MIN(Sifra_OE) FROM OrgEd))
LEFT JOIN TipDok t ON t.Sifra_dok = @Sifra_Dok
WHERE NOT EXISTS (SELECT LogoID FROM Logo WHERE TipObr = @TipObr AND IFNULL(Sifra_OE, 0) IN (0, IFNULL(@Sifra_OE, 0))
    AND IFNULL(Sifra_Dok, 0) IN (0, IFNULL(@Sifra_Dok, 0)) ORDER BY IFNULL(Sifra_Dok, 0) DESC, IFNULL(Sifra_OE, 0) DESC LIMIT 1)
UNION ALL
-- The letterhead a-prom_logo stored for the form type, most particular first (unit, document type).
SELECT s.ImePret, s.Adresa, s.Mesto, s.Telefon, s.EMail, s.Ziro, s.Banka, s.DDVBroj, s.TipObr, s.LogoID,
       IFNULL(s.DecKolic, 2), IFNULL(s.DecCena, 2), s.Kasa, s.AltSifArt, s.AltImeArt, s.PrikPakuv,
       s.PrikKomint, s.PrikVremePec, s.TextDolu1, s.TextDolu2, s.TextDolu3, s.TextDolu4, s.TextDolu5,
       s.TextDolu6, s.TextDolu7, s.SpecFormaTekst, s.PaperSize, s.PatnikDaNe, s.Podr, s.PrikAltImeKup,
       s.PrikBarKod, s.LeftOff, s.LeftLogo, s.TopLogo, s.SirinaLogo, s.VisinaLogo, s.LeftKomint,
       s.TopKomint, s.SirinaKomint, s.VisinaKomint, s.LeftSlTekst, s.TopSlTekst, s.SirinaSlTekst,
       s.VisinaSlTekst, s.LeftDopTxt, s.TopDopTxt, s.LeftDolu4, s.TopDolu4, s.LeftDolu5, s.TopDolu5,
       s.LeftDolu6, s.TopDolu6, s.LeftDolu7, s.TopDolu7, s.VisMemoGore, s.VisMemoDolu, s.FontI_ImePret,
       s.FontI_Nsl, s.FontI_EMail, s.FontI_Komint, s.FontI_SlTekst, s.FontI_Dospeva, s.FontI_Dolu1,
       s.FontI_Dolu2, s.FontSi_ImePret, s.FontSi_Nsl, s.FontSi_EMail, s.FontSi_Komint, s.FontSi_SlTekst,
       s.FontSi_Dospeva, s.FontSi_Dolu1, s.FontSi_Dolu2, s.FontSt_ImePret, s.FontSt_Nsl, s.FontSt_EMail,
       s.FontSt_Komint, s.FontSt_SlTekst, s.FontSt_Dospeva, s.FontSt_Dolu1, s.FontSt_Dolu2
FROM Logo s WHERE s.LogoID = (SELECT LogoID FROM Logo WHERE TipObr = @TipObr AND IFNULL(Sifra_OE, 0) IN (0, IFNULL(@Sifra_OE, 0))
    AND IFNULL(Sifra_Dok, 0) IN (0, IFNULL(@Sifra_Dok, 0)) ORDER BY IFNULL(Sifra_Dok, 0) DESC, IFNULL(Sifra_OE, 0) DESC LIMIT 1);
