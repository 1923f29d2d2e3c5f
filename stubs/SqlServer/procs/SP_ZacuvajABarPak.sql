-- Stand-in for SQL Server: procedure SP_ZacuvajABarPak: one barcode of an article's packing
-- (a-barpak, one call per grid row).
INSERT INTO ABarPak (Sifra_Art, Nom, Sifra_KatPak, CenaPak, OpisPak, ZaKolic, NetoTez, BrutoTez)
VALUES (@Sifra_Art, @Nom, @Sifra_KatPak, COALESCE(@CenaPak, 0), @OpisPak, COALESCE(@ZaKolic, 0), COALESCE(@NetoTez, 0), COALESCE(@BrutoTez, 0));
