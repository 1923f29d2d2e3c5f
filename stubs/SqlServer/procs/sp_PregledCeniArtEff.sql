-- Stand-in for SQL Server: procedure sp_PregledCeniArtEff (a-katart's and a-sm-cenartnab's history of
-- purchase prices, IzvDM5.PreglEffNabCeni): the purchase price lists of article @Sifra_Art (every
-- article's when NULL; SMCenArtNab) in the order they took effect, with the supplier, validity, the
-- price and its discounts 1 to 3 and the net purchase price they give; @Datum_Od / @Datum_Do keep
-- the lists taking effect then (NULL: all). @Operator is not kept by the lists.
SELECT n.Sifra_Art, a.ImeArt, n.Sifra_Kup, k.ImeKup, n.SMCenArtNabID AS SmCenArtNabID, n.SMCenArtNab_Ime AS SmCenArtNab_Ime,
    n.Vazi_Od, n.Vazi_Do, n.Aktiven, n.CenaNab, n.RabatProc1, n.RabatProc2, n.RabatProc3,
    ROUND(n.CenaNab * (1 - COALESCE(n.RabatProc1, 0) / 100.0) * (1 - COALESCE(n.RabatProc2, 0) / 100.0) * (1 - COALESCE(n.RabatProc3, 0) / 100.0), 4) AS NetoNabavna
FROM SMCenArtNab n LEFT JOIN KatArt a ON a.Sifra_Art = n.Sifra_Art LEFT JOIN Komint k ON k.Sifra_Kup = n.Sifra_Kup
WHERE (@Sifra_Art IS NULL OR n.Sifra_Art = @Sifra_Art)
  AND (@Datum_Od IS NULL OR date(n.Vazi_Od) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(n.Vazi_Od) <= date(@Datum_Do))
ORDER BY n.Sifra_Art, n.Vazi_Od, n.SMCenArtNabID;
