-- Stand-in for SQL Server: procedure sp_SmenskiIzvestajRNal @Sifra_OERab, @Broj_RabN, @Sifra_Smena,
-- @Datum_Dok (IzvMater.ProdArtKupPodelArt.vb SmenskiIzv; a-pec_rabnal "Smenski izv"): the shift report of work order
-- @Sifra_OERab / @Broj_RabN: the items of its documents (DokRabNal → Stavr) of shift @Sifra_Smena
-- dated @Datum_Dok, with the shift's name, the document's kind (Tip_RabStav), worker and machine.
SELECT r.Sifra_oeRab AS Sifra_OERab, r.Broj_RabN, d.Sifra_Smena, m.Ime_Smena, d.Datum_Dok, d.Tip_RabStav, d.Sifra_Rab, d.Sifra_Mas,
       s.Sifra_OE, s.Sifra_Dok, s.Broj_Dok, s.RBr, s.Sifra_Art, a.ImeArt, a.EdMera, s.VlIzl, s.Kolic, s.Cena,
       ROUND(s.Kolic * s.Cena, 2) AS Iznos
FROM RabNal r
JOIN DokRabNal d ON d.RabNalID = r.RabNalID
JOIN Stavr s ON s.DokrID = d.DokrID
LEFT JOIN Smeni m ON m.Sifra_Smena = d.Sifra_Smena LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE r.Sifra_oeRab = @Sifra_OERab AND r.Broj_RabN = @Broj_RabN
  AND (@Sifra_Smena IS NULL OR d.Sifra_Smena = @Sifra_Smena)
  AND (@Datum_Dok IS NULL OR date(d.Datum_Dok) = date(@Datum_Dok))
ORDER BY s.Sifra_Dok, s.Broj_Dok, s.RBr;
