-- Stand-in for SQL Server: procedure sp_PodigniStavrZaEtikRokovi (a-idkarton, PodgIdKarton's labels by
-- lot and expiry: PecEtik with IdKarton): the warehouse items (MagStavr) of document @Sifra_OE/@Sifra_Dok/
-- @Broj_Dok of articles @Sifra_ArtOd to @Sifra_ArtDo (NULL: open), as sp_PodigniMagStavr_Oe_Dok_Broj gives
-- them (name, unit, quantity, packages, lot, serial mark, barcode, declaration, shelf life in days).
SELECT d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
       m.Rbr, m.Sifra_Art, k.ImeArt, k.EdMera, m.Kolic, m.Paketi, m.LotBr, m.Lokacija, m.RokRed, m.SpecOzn,
       k.Nom, k.DeklArt, k.RokTraDen
FROM MagStavr m JOIN Dokr d ON d.DokrID = m.DokrID
     LEFT JOIN KatArt k ON k.Sifra_Art = m.Sifra_Art
WHERE d.Sifra_oe = @Sifra_OE AND d.Sifra_dok = @Sifra_Dok AND d.Broj_dok = @Broj_Dok
  AND (@Sifra_ArtOd IS NULL OR m.Sifra_Art >= @Sifra_ArtOd) AND (@Sifra_ArtDo IS NULL OR m.Sifra_Art <= @Sifra_ArtDo)
ORDER BY m.Rbr, m.MagStavrID;
