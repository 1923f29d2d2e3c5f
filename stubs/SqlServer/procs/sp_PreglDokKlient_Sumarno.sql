-- Stand-in for SQL Server: procedure sp_PreglDokKlient_Sumarno @Sifra_Oe, @Datum_Dok_Do, @Sif_KlientOd,
-- @Sif_KlientDo [, @DokrID_Iskluci, @Datum_Dok_Od, @Sifra_Dok, @Broj_Dok_Od, @Broj_Dok_Do] (MaskDokr.
-- PrikSaldoPoeni: a-matdok's client field with Konfig VnesKlientVoDokOdOE, the client's balance of
-- points): per loyalty client (Klienti) from @Sif_KlientOd to @Sif_KlientDo, the outgoing documents of
-- unit @Sifra_Oe issued to it (Dokr.Sifra_Kor) in the date range, less document @DokrID_Iskluci: how
-- many, their value, the points the client has collected (Klienti.Poeni) and the points given on them
-- (Dokr.AltBroj). @PoKojDatum and @Sifra_Oper come only from PodgDokKlient, which no menu code opens.
SELECT k.Sifra_Kor, k.ImeKlient, COUNT(d.DokrID) AS BrojDok, IFNULL(SUM(d.Toc200), 0) AS Iznos,
    IFNULL(k.Poeni, 0) AS Poeni, IFNULL(SUM(CAST(IFNULL(NULLIF(TRIM(d.AltBroj), ''), '0') AS INTEGER)), 0) AS DadeniPoeni
FROM Klienti k
LEFT JOIN Dokr d ON d.Sifra_Kor = k.Sifra_Kor AND d.VlIzl = 'I'
    AND (@Sifra_Oe IS NULL OR d.Sifra_oe = @Sifra_Oe)
    AND (@Datum_Dok_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Dok_Od))
    AND (@Datum_Dok_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Dok_Do))
    AND (@Sifra_Dok IS NULL OR d.Sifra_dok = @Sifra_Dok)
    AND (@Broj_Dok_Od IS NULL OR d.Broj_dok >= @Broj_Dok_Od)
    AND (@Broj_Dok_Do IS NULL OR d.Broj_dok <= @Broj_Dok_Do)
    AND (@DokrID_Iskluci IS NULL OR d.DokrID <> @DokrID_Iskluci)
WHERE (@Sif_KlientOd IS NULL OR k.Sifra_Kor >= @Sif_KlientOd) AND (@Sif_KlientDo IS NULL OR k.Sifra_Kor <= @Sif_KlientDo)
GROUP BY k.Sifra_Kor, k.ImeKlient, k.Poeni
ORDER BY k.Sifra_Kor;
