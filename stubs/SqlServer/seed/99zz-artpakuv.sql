-- Articles' packings (a-katpakuv, BazaKatPakuv in BazaStruk.vb): which packing types an article comes
-- in, how many of the smaller packing one holds, and the packings' bar codes.
CREATE TABLE IF NOT EXISTS KatPakuv (
    Sifra_Art TEXT NOT NULL, Sifra_KatPak TEXT NOT NULL, ImeKatPak TEXT, Sodrzi_Kolic NUMERIC DEFAULT 0,
    Sifra_KatPak_Pomalo TEXT, Nom_Pakuv TEXT, Nom_Pomalo TEXT, PRIMARY KEY (Sifra_Art, Sifra_KatPak));
