-- Stand-in for SQL Server: procedure sp_ZacuvajABarKod @Sifra_Art, @Nom, @Drugo2, @ZaKolic,
-- @CenaPak, @OpisPak: one more barcode of the article (BazaArtikl.ZacuvajBarKodovi).
INSERT INTO ABARKOD (Sifra_Art, Nom, Drugo2, ZaKolic, CenaPak, OpisPak)
VALUES (@Sifra_Art, @Nom, @Drugo2, COALESCE(@ZaKolic, 0), COALESCE(@CenaPak, 0), @OpisPak);
