-- Stand-in for SQL Server: procedure sp_PreglRabNalPoFazi @Sifra_OE, @BrojRabN (IzvMater.PregledOrcPecRabNal.vb PecRabNal
-- with Konfig RN_SoPProces D, in the LANRAVAN / BELNOTRA layouts: the phases subreport under the
-- printed work order): the phase records of work order @Sifra_OE / @BrojRabN (RabNalPPFazi, not
-- cancelled) in the order of the phases: phase and its name, day, article, quantity, price and lot.
SELECT f.RbrFaza, f.Sifra_PFaza, z.Ime_PFaza, f.Datum_Dok, f.Sifra_Art, a.ImeArt, f.Kolic, f.Alt_Kolic, f.CenaNeto,
       ROUND(f.Kolic * IFNULL(f.CenaNeto, 0), 2) AS Iznos, f.LotBr, f.OpisRNPPfaza
FROM RabNal r
JOIN RabNalPPFazi f ON f.RabNalID = r.RabNalID
LEFT JOIN ProizFazi z ON z.Sifra_PFaza = f.Sifra_PFaza LEFT JOIN KatArt a ON a.Sifra_Art = f.Sifra_Art
WHERE r.Sifra_oeRab = @Sifra_OE AND r.Broj_RabN = @BrojRabN AND IFNULL(f.Stornirana, 'N') <> 'D'
ORDER BY f.RbrFaza, f.Datum_Dok;
