-- Stand-in for SQL Server: procedure sp_RabNalDok_Od_StaRabNal @Sifra_OERab, @Broj_RabN [, @BrStavkiNaStr]
-- (IzvMater.PecRabNalZap.vb PecRabNalOdStaRabNal: a-pec_rabnal "Nalog za proizvodstvo"; IzvMater.ZalArtSoTeziniPecRabNLogo.vb PecRabNLogo
-- with Konfig RNodStaRN D): work order @Sifra_OERab / @Broj_RabN (RabNal) with the articles it is to
-- produce (StaRabNal): quantity, price, value, raw material quantity, control series and note, with
-- the order's client and product. @BrStavkiNaStr (items a page) numbers the rows' pages.
SELECT r.Sifra_oeRab AS Sifra_OERab, o.ImeOrg, r.Broj_RabN, r.Datum_Otv, r.Datum_Zatv, r.Datum_Rok, r.Sifra_Kup, k.ImeKup,
       r.Opis, r.Sifra_Proiz, p.ImeArt AS ImeProiz, s.Sifra_Art, a.ImeArt, a.EdMera, s.Kolic, s.Cena,
       ROUND(IFNULL(s.Kolic, 0) * IFNULL(s.Cena, 0), 2) AS Iznos, s.Kolic_Repro, s.Alt_Kolic, s.KontrSer, s.Opis_StaRab,
       CASE WHEN IFNULL(@BrStavkiNaStr, 0) > 0
            THEN (ROW_NUMBER() OVER (ORDER BY s.SRNID) - 1) / @BrStavkiNaStr + 1 ELSE 1 END AS Strana
FROM RabNal r
JOIN StaRabNal s ON s.RabNalID = r.RabNalID
LEFT JOIN OrgEd o ON o.Sifra_OE = r.Sifra_oeRab LEFT JOIN Komint k ON k.Sifra_Kup = r.Sifra_Kup
LEFT JOIN KatArt p ON p.Sifra_Art = r.Sifra_Proiz LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE r.Sifra_oeRab = @Sifra_OERab AND r.Broj_RabN = @Broj_RabN
ORDER BY s.SRNID;
