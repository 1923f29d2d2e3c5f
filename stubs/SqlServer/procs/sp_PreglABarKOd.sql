-- Stand-in for SQL Server: procedure sp_PreglABarKOd @Sifra_Art (a-barpak, BazaABarPak): the
-- article's barcodes per packing, with the packing type's name.
SELECT b.Sifra_Art, b.Nom, b.Sifra_KatPak, COALESCE(t.ImeKatPak, '') AS ImeKatPak, b.CenaPak, b.OpisPak, b.ZaKolic, b.NetoTez, b.BrutoTez
FROM ABarPak b LEFT JOIN TipKatPakuv t ON t.Sifra_KatPak = b.Sifra_KatPak
WHERE b.Sifra_Art = @Sifra_Art
ORDER BY b.ZaKolic, b.Nom;
