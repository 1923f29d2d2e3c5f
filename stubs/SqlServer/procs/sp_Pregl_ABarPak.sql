-- Stand-in for SQL Server: procedure sp_Pregl_ABarPak @Sifra_Art_Od, @Sifra_Art_Do, @Sifra_Podg,
-- @Sifra_Gr, @Lokacija, @APod1..@APod7, @Sifra_Div (a-pregl-abarpak): the packing barcodes of the
-- articles in the range, group, subgroup, location, division and article marks (Drugo1..7) asked for.
SELECT b.Sifra_Art, a.ImeArt, a.EdMera, b.Nom, b.Sifra_KatPak, COALESCE(t.ImeKatPak, '') AS ImeKatPak,
       b.ZaKolic, b.OpisPak, b.NetoTez, b.BrutoTez, b.CenaPak
FROM ABarPak b JOIN KatArt a ON a.Sifra_Art = b.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
LEFT JOIN TipKatPakuv t ON t.Sifra_KatPak = b.Sifra_KatPak
WHERE (@Sifra_Art_Od IS NULL OR b.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR b.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr)
  AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija) AND (@Sifra_Div IS NULL OR a.sifra_div = @Sifra_Div)
  AND (@APod1 IS NULL OR a.Drugo1 = @APod1) AND (@APod2 IS NULL OR a.Drugo2 = @APod2) AND (@APod3 IS NULL OR a.Drugo3 = @APod3)
  AND (@APod4 IS NULL OR a.Drugo4 = @APod4) AND (@APod5 IS NULL OR a.Drugo5 = @APod5) AND (@APod6 IS NULL OR a.Drugo6 = @APod6)
  AND (@APod7 IS NULL OR a.Drugo7 = @APod7)
ORDER BY b.Sifra_Art, b.ZaKolic, b.Nom;
