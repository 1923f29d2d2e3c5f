-- Stand-in for SQL Server: procedure SP_Art_Obezb_Art @sifra_art, @Sifra_Art_Nov OUTPUT (UnvDM.ObezbediSifraArt;
-- a-katart with Konfig DM5 D, saving a new article): the typed code when no article (KatArt) has it yet,
-- else the first free numeric code after it, of the same length.
SELECT CASE WHEN NOT EXISTS (SELECT 1 FROM KatArt WHERE Sifra_Art = TRIM(@sifra_art)) THEN TRIM(@sifra_art)
            ELSE (SELECT MIN(printf('%0*d', LENGTH(TRIM(@sifra_art)), CAST(k.Sifra_Art AS INTEGER) + 1)) FROM KatArt k
                  WHERE LENGTH(k.Sifra_Art) = LENGTH(TRIM(@sifra_art)) AND k.Sifra_Art NOT GLOB '*[^0-9]*'
                    AND CAST(k.Sifra_Art AS INTEGER) >= CAST(TRIM(@sifra_art) AS INTEGER)
                    AND NOT EXISTS (SELECT 1 FROM KatArt n
                                    WHERE n.Sifra_Art = printf('%0*d', LENGTH(TRIM(@sifra_art)), CAST(k.Sifra_Art AS INTEGER) + 1))) END AS Sifra_Art_Nov;
