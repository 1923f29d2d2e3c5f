-- Stand-in for SQL Server: procedure sp_RabNalServis_Glava @Sifra_OeRab, @Broj_RabN [, @AutoAuto]
-- (IzvMater.ZalArtSoTeziniPecRabNLogo.vb PecRabNLogo: the header subreport of the work order on the firm's own form): work
-- order @Sifra_OeRab / @Broj_RabN (RabNal) with its unit, client, dates, product, description, note,
-- worker, warranty and type.
SELECT r.Sifra_oeRab AS Sifra_OERab, o.ImeOrg, r.Broj_RabN, r.Datum_Otv, r.Datum_Zatv, r.Datum_Rok, r.Sifra_Kup, k.ImeKup,
       k.Adresa, k.SMesto, r.ImeKlient, r.Sifra_Proiz, p.ImeArt AS ImeProiz, r.Opis, r.Zabel, r.Sifra_Rab,
       IFNULL(r.Garancija, 'N') AS Garancija, r.Tip_RabNal, r.AltSerBr1, r.AltSerBr2
FROM RabNal r
LEFT JOIN OrgEd o ON o.Sifra_OE = r.Sifra_oeRab LEFT JOIN Komint k ON k.Sifra_Kup = r.Sifra_Kup
LEFT JOIN KatArt p ON p.Sifra_Art = r.Sifra_Proiz
WHERE r.Sifra_oeRab = @Sifra_OeRab AND r.Broj_RabN = @Broj_RabN;
