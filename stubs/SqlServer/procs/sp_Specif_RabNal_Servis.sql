-- Stand-in for SQL Server: procedure sp_Specif_RabNal_Servis (a-servis_rn_kartica with "Specifikacija",
-- IzvProizvodstvo.ServisKartArt with wDaliSpecif): the parts used on service work orders summed per
-- article: the orders' items (their linked requisitions, DokRabNal, or their cost document of type
-- proiz_tipd_trosok of unit proiz_org_trosok numbered as the order) at their document price
-- (Stavr.DokCena, as sp_Kartica_Art_RabNal_Servis values them), with that card's filters and
-- @Tip_Operacija (the orders' kind, sent only when one is chosen); Cena the average price;
-- @PrethIzlez / @PrethIznos the quantity and value used on orders opened before @DatumOtv_Od
-- (@PrethVlez 0: parts only go out).
WITH d AS (
    SELECT r.Datum_Otv, s.Sifra_Art, a.ImeArt, a.EdMera, g.Sifra_Gr, a.Sifra_Podg, s.Kolic AS Izlez, s.Kolic * s.DokCena AS Iznos
    FROM RabNal r JOIN Stavr s ON s.DokrID IN (SELECT DokrID FROM DokRabNal WHERE RabNalID = r.RabNalID)
        OR EXISTS (SELECT 1 FROM Konfig c WHERE s.Sifra_OE = c.proiz_org_trosok AND s.Sifra_Dok = c.proiz_tipd_trosok
                   AND s.Broj_Dok = r.Broj_RabN AND r.Sifra_oeRab = c.proiz_org_trosok)
    LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.Sifra_Podg
    WHERE (@Sifra_Oe IS NULL OR r.Sifra_oeRab = @Sifra_Oe) AND (@Sifra_Art IS NULL OR s.Sifra_Art = @Sifra_Art)
      AND (@KontrSer IS NULL OR s.KontrSer = @KontrSer) AND (@Sifra_Kup IS NULL OR r.Sifra_Kup = @Sifra_Kup)
      AND (@Sifra_rab IS NULL OR r.Sifra_Rab = @Sifra_rab) AND (@Sifra_rab_2 IS NULL OR r.Sifra_Rab_2 = @Sifra_rab_2)
      AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
      AND (@PodGarancija = 'S' OR IFNULL(r.Garancija, 'N') = CASE WHEN @PodGarancija = 'D' THEN 'D' ELSE 'N' END)
      AND (@DatumOtv_Do IS NULL OR r.Datum_Otv < date(@DatumOtv_Do, '+1 day'))
      AND (@Tip_Operacija IS NULL OR r.Tip_Operacija = @Tip_Operacija)
)
SELECT d.Sifra_Art, d.ImeArt, d.EdMera, d.Sifra_Gr, d.Sifra_Podg, SUM(d.Izlez) AS Izlez,
       CASE WHEN SUM(d.Izlez) = 0 THEN 0 ELSE ROUND(SUM(d.Iznos) / SUM(d.Izlez), 4) END AS Cena, SUM(d.Iznos) AS Iznos,
       0 AS PrethVlez,
       IFNULL((SELECT SUM(Izlez) FROM d p WHERE p.Datum_Otv < date(@DatumOtv_Od)), 0) AS PrethIzlez,
       IFNULL((SELECT SUM(Iznos) FROM d p WHERE p.Datum_Otv < date(@DatumOtv_Od)), 0) AS PrethIznos
FROM d WHERE @DatumOtv_Od IS NULL OR d.Datum_Otv >= date(@DatumOtv_Od)
GROUP BY d.Sifra_Art, d.ImeArt, d.EdMera, d.Sifra_Gr, d.Sifra_Podg
ORDER BY d.Sifra_Art;
