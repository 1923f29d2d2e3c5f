-- Stand-in for SQL Server: procedure sp_ZacuvajIzmeniDefKatPodSifra (a-katart's save with Konfig
-- avt_form_katpodsifra D or A, an article with forced colours or sizes: BazaKatPodSifra.ZacuvajDefPodSifra):
-- the article @Sifra_Art's default sub-code (KatPodSifra), the one named by the article's own code with
-- no colour or size and the article's barcode: added when missing, its barcode brought up to date.
UPDATE KatPodSifra SET Nom = (SELECT k.Nom FROM KatArt k WHERE k.Sifra_Art = rtrim(@Sifra_Art))
WHERE Sifra_Art = rtrim(@Sifra_Art) AND Sifra_PodSif_Art = rtrim(@Sifra_Art);
INSERT INTO KatPodSifra (Sifra_Art, Sifra_PodSif_Art, Sifra_Boja, Sifra_Velic, Nom)
SELECT k.Sifra_Art, k.Sifra_Art, NULL, NULL, k.Nom FROM KatArt k
WHERE k.Sifra_Art = rtrim(@Sifra_Art)
  AND NOT EXISTS (SELECT 1 FROM KatPodSifra p WHERE p.Sifra_Art = k.Sifra_Art AND p.Sifra_PodSif_Art = k.Sifra_Art);
