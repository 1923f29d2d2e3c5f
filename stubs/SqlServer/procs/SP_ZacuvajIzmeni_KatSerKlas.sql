-- Stand-in for SQL Server: procedure SP_ZacuvajIzmeni_KatSerKlas @Sifra_Art, @KontrSer, ... (the
-- same as SP_ZacuvajKatSerKlas; BazaKatSerKlas.ZacuvajIzmeniKatSerKlas, a-matdok with Konfig
-- matdoksoserbr D: a serial number already known, issued or taken again): the article's serial
-- number row takes the values of the dialog; one not stored yet is stored.
UPDATE KatSerKlas SET KontrSerExt = @KontrSerExt, AltKontrSer = @AltKontrSer, Opis = @Opis, GodProiz = @GodProiz,
    Sifra_3 = @Sifra_3, Masa_Kgr = IFNULL(@Masa_Kgr, 0), Sila_KW = IFNULL(@Sila_KW, 0)
WHERE Sifra_Art = @Sifra_Art AND KontrSer = @KontrSer;
INSERT INTO KatSerKlas (Sifra_Art, KontrSer, KontrSerExt, AltKontrSer, Opis, GodProiz, Sifra_3, Masa_Kgr, Sila_KW)
SELECT @Sifra_Art, @KontrSer, @KontrSerExt, @AltKontrSer, @Opis, @GodProiz, @Sifra_3, IFNULL(@Masa_Kgr, 0), IFNULL(@Sila_KW, 0)
WHERE NOT EXISTS (SELECT 1 FROM KatSerKlas WHERE Sifra_Art = @Sifra_Art AND KontrSer = @KontrSer);
