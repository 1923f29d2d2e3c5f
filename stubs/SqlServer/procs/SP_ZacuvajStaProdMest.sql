-- Stand-in for SQL Server: procedure SP_ZacuvajStaProdMest, a movement of a point of sale: the
-- document under the next free number (@Broj_Dok is InputOutput and comes back), and the point's
-- own state after it (its client, whether it is active or disputed, the representative holding it).
INSERT INTO StaProdMest (Broj_Dok, Sifra_Mest, Datum_Dok, Opis, Sifra_Kup, Sifra_Obj, Sifra_Ser, VlIzlPros, Iznos,
    identif_br, Sifra_Pat, Sifra_Pat_Zaliha, Korisnik, Vreme)
VALUES (CASE WHEN EXISTS (SELECT 1 FROM StaProdMest WHERE Broj_Dok = @Broj_Dok) OR COALESCE(@Broj_Dok, 0) <= 0
             THEN (SELECT COALESCE(MAX(Broj_Dok), 0) + 1 FROM StaProdMest) ELSE @Broj_Dok END,
    @Sifra_Mest, @Datum_Dok, @Opis, @Sifra_Kup, @Sifra_Obj, @Sifra_Ser, @VlIzlPros, @Iznos,
    @identif_br, @Sifra_Pat, @Sifra_Pat_Zaliha, @suser_sname, datetime('now', 'localtime'));
UPDATE ProdMest SET
    Sifra_Kup = CASE @VlIzlPros WHEN 'I' THEN @Sifra_Kup WHEN 'V' THEN NULL ELSE Sifra_Kup END,
    Sifra_Obj = CASE @VlIzlPros WHEN 'I' THEN @Sifra_Obj WHEN 'V' THEN NULL ELSE Sifra_Obj END,
    Sifra_Pat = CASE WHEN @VlIzlPros = 'I' THEN @Sifra_Pat ELSE Sifra_Pat END,
    DaliAktiven = CASE @VlIzlPros WHEN 'O' THEN 'N' WHEN 'A' THEN 'D' ELSE DaliAktiven END,
    DaliSporen = CASE @VlIzlPros WHEN 'P' THEN 'D' WHEN 'E' THEN 'N' ELSE DaliSporen END,
    Sifra_Pat_Zaliha = CASE @VlIzlPros WHEN 'Z' THEN @Sifra_Pat_Zaliha WHEN 'R' THEN NULL ELSE Sifra_Pat_Zaliha END
WHERE Sifra_Mest = @Sifra_Mest;
SELECT MAX(Broj_Dok) AS Broj_Dok FROM StaProdMest WHERE Sifra_Mest = @Sifra_Mest;
