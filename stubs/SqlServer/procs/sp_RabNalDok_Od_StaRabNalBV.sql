-- Stand-in for SQL Server: procedure sp_RabNalDok_Od_StaRabNalBV @Sifra_OERab, @Broj_RabN
-- (IzvMater.PecRabNalOdStaRabNal with Konfig daliboivel D: a-pec_rabnal "Nalog za proizvodstvo", the
-- work-order screen's print): work order @Sifra_OERab / @Broj_RabN (RabNal) with the articles it is to
-- produce by colour and size (StaRabNalPelveLin under its items, StaRabNal): the line's quantity, the
-- item's price and value, control series and note, with the order's client and product.
SELECT r.Sifra_oeRab AS Sifra_OERab, o.ImeOrg, r.Broj_RabN, r.Datum_Otv, r.Datum_Zatv, r.Datum_Rok, r.Sifra_Kup, k.ImeKup,
       r.Opis, r.Sifra_Proiz, p.ImeArt AS ImeProiz, s.Sifra_Art, a.ImeArt, a.EdMera,
       l.Sifra_Boja, b.ImeBoja, b.SkrImeBoja, l.Sifra_Velic, v.ImeVelic, v.SkrImeVelic, l.Kolic, s.Cena,
       ROUND(IFNULL(l.Kolic, 0) * IFNULL(s.Cena, 0), 2) AS Iznos, s.KontrSer, s.Opis_StaRab
FROM RabNal r
JOIN StaRabNal s ON s.RabNalID = r.RabNalID
JOIN StaRabNalPelveLin l ON l.SRNID = s.SRNID
LEFT JOIN Boja b ON b.Sifra_Boja = l.Sifra_Boja LEFT JOIN Velicina v ON v.Sifra_Velic = l.Sifra_Velic
LEFT JOIN OrgEd o ON o.Sifra_OE = r.Sifra_oeRab LEFT JOIN Komint k ON k.Sifra_Kup = r.Sifra_Kup
LEFT JOIN KatArt p ON p.Sifra_Art = r.Sifra_Proiz LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE r.Sifra_oeRab = @Sifra_OERab AND r.Broj_RabN = @Broj_RabN
ORDER BY s.SRNID, l.RbrPL;
