-- Stand-in for SQL Server: procedure sp_ProizvodstvoPoRabNal (a-pvopo_rabnal): production by work
-- order: for the work orders of unit @Sifra_OE_Repro (numbers @Broj_RabN_Od..@Broj_RabN_Do), the
-- products the receipts tied to them took in (DokRabNal 'P', unit @Sifra_OE_Proizv, types listed in
-- @Sifra_Dok_Prenos "60,61") and the materials issued to them ('T', unit @Sifra_OE_Repro, type
-- @Sifra_Dok_Trosok), in the period (a NULL filter lets everything through), with their value.
-- @PrikOpisi changes nothing: the order's Opis is always returned; the report window (PrikOpis) shows it or not.
SELECT r.Sifra_oeRab, r.Broj_RabN, r.Opis, l.Tip_RabStav, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, date(d.Datum_dok) AS Datum_Dok,
    s.Sifra_Art, k.ImeArt, k.EdMera, s.Kolic, s.Cena, ROUND(s.Kolic * s.Cena, 2) AS Iznos
FROM DokRabNal l JOIN RabNal r ON r.RabNalID = l.RabNalID JOIN Dokr d ON d.DokrID = l.DokrID JOIN Stavr s ON s.DokrID = d.DokrID
    LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE (@Sifra_OE_Repro IS NULL OR r.Sifra_oeRab = @Sifra_OE_Repro)
  AND ((l.Tip_RabStav = 'P' AND (@Sifra_OE_Proizv IS NULL OR d.Sifra_oe = @Sifra_OE_Proizv)
        AND (@Sifra_Dok_Prenos IS NULL OR instr(',' || replace(@Sifra_Dok_Prenos, ' ', '') || ',', ',' || d.Sifra_dok || ',') > 0))
    OR (l.Tip_RabStav = 'T' AND (@Sifra_OE_Repro IS NULL OR d.Sifra_oe = @Sifra_OE_Repro)
        AND (@Sifra_Dok_Trosok IS NULL OR d.Sifra_dok = @Sifra_Dok_Trosok)))
  AND (@Broj_RabN_Od IS NULL OR r.Broj_RabN >= @Broj_RabN_Od) AND (@Broj_RabN_Do IS NULL OR r.Broj_RabN <= @Broj_RabN_Do)
  AND (@Datum_Dok_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Dok_Do))
ORDER BY r.Sifra_oeRab, r.Broj_RabN, l.Tip_RabStav, d.Datum_dok, s.Sifra_Art;
