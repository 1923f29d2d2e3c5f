-- Stand-in for SQL Server: procedure sp_ProizvodstvoVoTek, production in progress (a-proizv_votek,
-- PodgPvoPoRabNal "TekPvo"): the items of the open work orders of cost unit @Sifra_OE_Tros and
-- production unit @Sifra_OE_Pvo (NULL: any) opened from @Datum, numbers @Broj_RabN_Od to
-- @Broj_RabN_Do, with what the receipts tied to the order (DokRabNal 'P') took in, what is left and
-- its share, and the article's stock in unit @Sifra_OE_Zal; only items with at least @ProcZaPrik %
-- left; Grupa is the article code's first @KolkuMesta characters. Named only: @NedProd (D: "weekly plan of
-- work with sales and stock"), which chooses the title and the layout's code (PvoTek NPR); the rows,
-- with the stock, are the same.
SELECT Grupa, Sifra_oeRab, Broj_RabN, Datum_Otv, Sifra_Art, ImeArt, EdMera, Planirano, Proizvedeno,
    Planirano - Proizvedeno AS Ostanuva, ROUND((Planirano - Proizvedeno) * 100.0 / Planirano, 2) AS ProcOstanuva, Zaliha
FROM (SELECT substr(s.Sifra_Art, 1, @KolkuMesta) AS Grupa, r.Sifra_oeRab, r.Broj_RabN, r.Datum_Otv, s.Sifra_Art, a.ImeArt, a.EdMera,
        s.Kolic AS Planirano,
        IFNULL((SELECT SUM(t.Kolic) FROM DokRabNal dr JOIN Stavr t ON t.DokrID = dr.DokrID
            WHERE dr.RabNalID = r.RabNalID AND dr.Tip_RabStav = 'P' AND t.Sifra_Art = s.Sifra_Art), 0) AS Proizvedeno,
        IFNULL((SELECT SUM(CASE z.VlIzl WHEN 'V' THEN z.Kolic ELSE -z.Kolic END) FROM Stavr z
            WHERE z.Sifra_OE = @Sifra_OE_Zal AND z.Sifra_Art = s.Sifra_Art), 0) AS Zaliha
    FROM RabNal r JOIN StaRabNal s ON s.RabNalID = r.RabNalID LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
    WHERE r.Datum_Zatv IS NULL AND s.Kolic > 0
      AND (@Sifra_OE_Tros IS NULL OR r.Sifra_oeRab = @Sifra_OE_Tros) AND (@Sifra_OE_Pvo IS NULL OR r.Sifra_OePrim = @Sifra_OE_Pvo)
      AND (@Datum IS NULL OR date(COALESCE(r.Datum_Poc_Proiz, r.Datum_Otv)) >= date(@Datum))
      AND (@Broj_RabN_Od IS NULL OR r.Broj_RabN >= @Broj_RabN_Od) AND (@Broj_RabN_Do IS NULL OR r.Broj_RabN <= @Broj_RabN_Do)) p
WHERE (Planirano - Proizvedeno) * 100.0 / Planirano >= @ProcZaPrik
ORDER BY Grupa, Sifra_oeRab, Broj_RabN, Sifra_Art;
