-- Stand-in for SQL Server: procedure sp_IOS_Zatv @Sifra_kup, @Sifra_Za, @TipDok, @Kto, @Znak,
-- @Dev, @KoiFri, @KojAnid, @Podred (BazaFinDok.PodigniDodatno, BazaKasStav): the client's
-- documents on the account that a document of type @TipDok (invoice 1, payment 2) for clients
-- or suppliers (@Sifra_Za 1, 2) can settle: the other side (debit/credit), the same side when
-- @Znak is -1. Iznos is what document @KojAnid settles of each; @KoiFri O the open ones, S the
-- open ones and those it settles, Z only those it settles. By date (@Podred V: due date).
SELECT * FROM (
    SELECT f.AnID AS Anid, f.Sifra_OE AS sifra_oe, f.Sifra_Dok AS sifra_dok, f.Broj_Dok AS broj_dok, f.Datum_Dok AS datum_dok,
           f.BrojDok AS brojdok, f.Rok AS rok, f.Sifra_Nal, f.Broj_Nal, f.Sifra_Div, f.KojaVal, f.Sifra_Pat,
           f.Dolzi AS dolzi, f.Plateno_Dolzi AS plateno_dolzi, f.Pobaruva AS pobaruva, f.Plateno_Pobar AS plateno_pobar,
           f.Dev_Dolzi AS dev_dolzi, f.Dev_Plat_Dolzi AS dev_plat_dolzi, f.Dev_Pobaruva AS dev_pobaruva, f.Dev_Plat_Pobar AS dev_plat_pobar,
           COALESCE((SELECT SUM(z.Iznos) FROM Zatv z WHERE (z.AnId1 = @KojAnid AND z.AnId2 = f.AnID) OR (z.AnId2 = @KojAnid AND z.AnId1 = f.AnID)), 0) AS Iznos,
           COALESCE((SELECT SUM(z.Iznos_Dev) FROM Zatv z WHERE (z.AnId1 = @KojAnid AND z.AnId2 = f.AnID) OR (z.AnId2 = @KojAnid AND z.AnId1 = f.AnID)), 0) AS Iznos_Dev,
           f.Otvoreno, f.Datum_Dosp
    FROM FinDok f
    WHERE f.Sifra_Kup = @Sifra_kup AND f.Kto = @Kto AND f.AnID IS NOT COALESCE(@KojAnid, -1)
      AND ((f.Dolzi + f.Dev_Dolzi <> 0) = ((CAST(@Sifra_Za AS TEXT) = CAST(@TipDok AS TEXT)) = (COALESCE(@Znak, 1) < 0))))
WHERE (@KoiFri = 'O' AND Otvoreno <> 0) OR (@KoiFri = 'S' AND (Otvoreno <> 0 OR Iznos <> 0)) OR (@KoiFri = 'Z' AND Iznos <> 0)
ORDER BY CASE WHEN @Podred = 'V' THEN Datum_Dosp ELSE datum_dok END, Anid;
