-- Stand-in for SQL Server: procedure sp_ZacuvajBrStavrArt @DokrId, @Sifra_Art, @SeriskiBr
-- (BazaDokr.ZacuvajBrStavr, a-matdok with Konfig sorandbrstavr D: a document saved, or changed and
-- written again): a serial number of the document's article (BrStavr).
INSERT INTO BrStavr (DokrId, Sifra_Art, SeriskiBr) VALUES (@DokrId, rtrim(@Sifra_Art), rtrim(@SeriskiBr));
