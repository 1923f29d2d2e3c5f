-- Stand-in for SQL Server: procedure sp_ZacuvajIzmeniKatPodSifra (a-devkalk's save with Konfig
-- avt_form_katpodsifra D, each line with article, colour and size: BazaKatPodSifra.ZacuvajPodSifraOdnadvor):
-- the sub-code (KatPodSifra) of article @Sifra_Art in colour @Sifra_Boja and size @Sifra_Velic, added when
-- the article has none for them, named as the program names such a lot: "article colour:size".
INSERT INTO KatPodSifra (Sifra_Art, Sifra_PodSif_Art, Sifra_Boja, Sifra_Velic, Nom)
SELECT rtrim(@Sifra_Art), rtrim(@Sifra_Art) || ' ' || trim(@Sifra_Boja) || ':' || trim(@Sifra_Velic),
    CAST(NULLIF(trim(@Sifra_Boja), '') AS INTEGER), CAST(NULLIF(trim(@Sifra_Velic), '') AS INTEGER), NULL
WHERE NOT EXISTS (SELECT 1 FROM KatPodSifra p WHERE p.Sifra_Art = rtrim(@Sifra_Art)
    AND p.Sifra_Boja IS CAST(NULLIF(trim(@Sifra_Boja), '') AS INTEGER) AND p.Sifra_Velic IS CAST(NULLIF(trim(@Sifra_Velic), '') AS INTEGER));
