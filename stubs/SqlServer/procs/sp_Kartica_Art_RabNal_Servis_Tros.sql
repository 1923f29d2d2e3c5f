-- Stand-in for SQL Server: procedure sp_Kartica_Art_RabNal_Servis_Tros (a-potr-servis /
-- a-servis_rn_tros, IzvProizvodstvo.ServisKartArt with wDaliPotrosok): the consumption on service
-- work orders: each order's items (its linked requisitions or its cost document, as
-- sp_Kartica_Art_RabNal_Servis) valued at their stored cost price (Stavr.MagCena); the same
-- filters; @PrethIzlez / @PrethIznos the quantity and cost used on orders opened before @DatumOtv_Od.
WITH d AS (
    SELECT r.Sifra_oeRab AS Sifra_OeRab, r.Broj_RabN, r.Datum_Otv, r.Datum_Zatv, r.Sifra_Kup, k.ImeKup, r.ImeKlient,
           r.Sifra_Proiz, IFNULL(r.Garancija, 'N') AS Garancija, r.Sifra_Rab, r.Sifra_Rab_2, s.Sifra_Art, a.ImeArt,
           s.KontrSer, g.Sifra_Gr, a.Sifra_Podg, s.Kolic AS Izlez, s.MagCena AS Cena, s.Kolic * s.MagCena AS Iznos
    FROM RabNal r JOIN Stavr s ON s.DokrID IN (SELECT DokrID FROM DokRabNal WHERE RabNalID = r.RabNalID)
        OR EXISTS (SELECT 1 FROM Konfig c WHERE s.Sifra_OE = c.proiz_org_trosok AND s.Sifra_Dok = c.proiz_tipd_trosok
                   AND s.Broj_Dok = r.Broj_RabN AND r.Sifra_oeRab = c.proiz_org_trosok)
    LEFT JOIN Komint k ON k.Sifra_Kup = r.Sifra_Kup LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.Sifra_Podg
    WHERE (@Sifra_Oe IS NULL OR r.Sifra_oeRab = @Sifra_Oe) AND (@Sifra_Art IS NULL OR s.Sifra_Art = @Sifra_Art)
      AND (@KontrSer IS NULL OR s.KontrSer = @KontrSer) AND (@Sifra_Kup IS NULL OR r.Sifra_Kup = @Sifra_Kup)
      AND (@Sifra_rab IS NULL OR r.Sifra_Rab = @Sifra_rab) AND (@Sifra_rab_2 IS NULL OR r.Sifra_Rab_2 = @Sifra_rab_2)
      AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
      AND (@PodGarancija = 'S' OR IFNULL(r.Garancija, 'N') = CASE WHEN @PodGarancija = 'D' THEN 'D' ELSE 'N' END)
      AND (@DatumOtv_Do IS NULL OR r.Datum_Otv < date(@DatumOtv_Do, '+1 day'))
)
SELECT d.*, 0 AS PrethVlez,
       IFNULL((SELECT SUM(Izlez) FROM d p WHERE p.Datum_Otv < date(@DatumOtv_Od)), 0) AS PrethIzlez,
       IFNULL((SELECT SUM(Iznos) FROM d p WHERE p.Datum_Otv < date(@DatumOtv_Od)), 0) AS PrethIznos
FROM d WHERE @DatumOtv_Od IS NULL OR d.Datum_Otv >= date(@DatumOtv_Od)
ORDER BY d.Datum_Otv, d.Sifra_OeRab, d.Broj_RabN;
