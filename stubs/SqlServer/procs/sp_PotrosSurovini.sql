-- Stand-in for SQL Server: procedure sp_PotrosSurovini, the materials and products of work orders
-- (a-potr_sur): the items of the documents tied to the work orders of unit @Sifra_Oe_Tros (DokRabNal),
-- the materials issued ('T', unit @Sifra_Oe_Tros, type @Sifra_Dok_Tros) and the products received
-- ('P', unit @Sifra_Oe_Pvo, type @Sifra_Dok_Pvo); @PvoTros T gives only the materials, P only the
-- products, S both. Filters (a null one lets everything through): work order numbers, document
-- dates, project and article.
SELECT r.Sifra_oeRab, r.Broj_RabN, r.Opis, l.Tip_RabStav, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, d.Datum_dok, s.Sifra_Art, k.ImeArt,
    k.EdMera, s.Kolic, s.Cena, ROUND(s.Kolic * s.Cena, 2) AS Iznos
FROM DokRabNal l JOIN RabNal r ON r.RabNalID = l.RabNalID JOIN Dokr d ON d.DokrID = l.DokrID JOIN Stavr s ON s.DokrID = d.DokrID
    LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE (@Sifra_Oe_Tros IS NULL OR r.Sifra_oeRab = @Sifra_Oe_Tros)
  AND ((l.Tip_RabStav = 'T' AND @PvoTros IN ('T', 'S', '') AND (@Sifra_Oe_Tros IS NULL OR d.Sifra_oe = @Sifra_Oe_Tros)
        AND (@Sifra_Dok_Tros IS NULL OR d.Sifra_dok = @Sifra_Dok_Tros))
    OR (l.Tip_RabStav = 'P' AND @PvoTros IN ('P', 'S', '') AND (@Sifra_Oe_Pvo IS NULL OR d.Sifra_oe = @Sifra_Oe_Pvo)
        AND (@Sifra_Dok_Pvo IS NULL OR d.Sifra_dok = @Sifra_Dok_Pvo)))
  AND (@Broj_DokOd IS NULL OR r.Broj_RabN >= @Broj_DokOd) AND (@Broj_DokDo IS NULL OR r.Broj_RabN <= @Broj_DokDo)
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@Broj_Proekt IS NULL OR r.Broj_Proekt = @Broj_Proekt) AND (@Sifra_Art IS NULL OR s.Sifra_Art = @Sifra_Art)
ORDER BY r.Sifra_oeRab, r.Broj_RabN, l.Tip_RabStav DESC, d.Datum_dok, s.Sifra_Art;
