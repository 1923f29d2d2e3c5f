-- Stand-in for SQL Server: procedure sp_AnalProdMest, the card of the points of sale
-- (a-kart_prodmest): their movements (StaProdMest) in date order by the filters given; @VlIzlPros
-- is the list of kinds chosen, as 'V','I',...; empty filters come as NULL.
SELECT s.Broj_Dok, s.Datum_Dok, s.Sifra_Mest, m.Opis, s.VlIzlPros, s.Opis AS OpisDok, s.Sifra_Kup, k.ImeKup,
       s.Sifra_Ser, s.Iznos, s.identif_br, s.Sifra_Pat, p.ImePat, s.Sifra_Pat_Zaliha, m.BarKod, m.BrMotor
FROM StaProdMest s LEFT JOIN ProdMest m ON m.Sifra_Mest = s.Sifra_Mest LEFT JOIN Komint k ON k.Sifra_Kup = s.Sifra_Kup
LEFT JOIN Patnici p ON p.Sifra_Pat = s.Sifra_Pat
WHERE (@Sifra_Mest IS NULL OR s.Sifra_Mest = @Sifra_Mest) AND (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup)
  AND (@Sifra_Obj IS NULL OR s.Sifra_Obj = @Sifra_Obj)
  AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
  AND (@VlIzlPros IS NULL OR instr(@VlIzlPros, '''' || s.VlIzlPros || '''') > 0)
  AND (@Sifra_Ser IS NULL OR s.Sifra_Ser = @Sifra_Ser) AND (@Sif_TipProdM IS NULL OR m.Sif_TipProdM = @Sif_TipProdM)
  AND (@Sifra_Pat IS NULL OR s.Sifra_Pat = @Sifra_Pat)
ORDER BY s.Sifra_Mest, s.Datum_Dok, s.Broj_Dok;
