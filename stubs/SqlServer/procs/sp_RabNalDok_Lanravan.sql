-- Stand-in for SQL Server: procedure sp_RabNalDok_Lanravan @Sifra_OERab, @Broj_RabN, @Tip_RabStav
-- (IzvMater.PregledOrcPecRabNal.vb PecRabNal with Konfig KojaFirma LANRAVAN or BELNOTRA: a-pec_rabnal's print in that
-- firm's layout): as sp_RabNalDok, the order's header (RabNal) with the items of its documents of kind
-- @Tip_RabStav (T its requisitions: those linked to it in DokRabNal, or its cost document of type
-- proiz_tipd_trosok in unit proiz_org_trosok numbered as the order), one row per item, each also at
-- its purchase price (NabCena).
SELECT r.Sifra_oeRab AS Sifra_OERab, r.Broj_RabN, r.Datum_Otv, r.Datum_Zatv, r.Sifra_Kup, k.ImeKup, r.ImeKlient, r.Opis,
       r.Sifra_Proiz, p.ImeArt AS ImeProiz, IFNULL(r.Garancija, 'N') AS Garancija,
       s.Sifra_OE, s.Sifra_Dok, s.Broj_Dok, s.Datum_Dok, s.RBr, s.Sifra_Art, a.ImeArt, a.EdMera, s.Kolic, s.DokCena,
       s.Kolic * s.DokCena AS Iznos, s.NabCena, s.Kolic * IFNULL(s.NabCena, 0) AS NabIznos
FROM RabNal r JOIN Stavr s ON s.DokrID IN (SELECT DokrID FROM DokRabNal WHERE RabNalID = r.RabNalID AND IFNULL(Tip_RabStav, 'T') = @Tip_RabStav)
    OR (@Tip_RabStav = 'T' AND EXISTS (SELECT 1 FROM Konfig c WHERE s.Sifra_OE = c.proiz_org_trosok AND s.Sifra_Dok = c.proiz_tipd_trosok
        AND s.Broj_Dok = r.Broj_RabN AND r.Sifra_oeRab = c.proiz_org_trosok))
LEFT JOIN Komint k ON k.Sifra_Kup = r.Sifra_Kup LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN KatArt p ON p.Sifra_Art = r.Sifra_Proiz
WHERE r.Sifra_oeRab = @Sifra_OERab AND r.Broj_RabN = @Broj_RabN
ORDER BY s.Sifra_Dok, s.Broj_Dok, s.RBr;
