-- Stand-in for SQL Server: procedure SP_ZacuvajKatSerKlas @Sifra_Art, @KontrSer, @KontrSerExt,
-- @AltKontrSer, @Opis, @GodProiz, @Sifra_3, @Masa_Kgr, @Sila_KW (BazaKatSerKlas.ZacuvajIzmeniKatSerKlas,
-- a-matdok with Konfig matdoksoserbr D: the new serial numbers of a receipt, confirmed in the
-- serial numbers' dialog): stores the article's new serial number with the values typed.
INSERT INTO KatSerKlas (Sifra_Art, KontrSer, KontrSerExt, AltKontrSer, Opis, GodProiz, Sifra_3, Masa_Kgr, Sila_KW)
VALUES (@Sifra_Art, @KontrSer, @KontrSerExt, @AltKontrSer, @Opis, @GodProiz, @Sifra_3, IFNULL(@Masa_Kgr, 0), IFNULL(@Sila_KW, 0));
