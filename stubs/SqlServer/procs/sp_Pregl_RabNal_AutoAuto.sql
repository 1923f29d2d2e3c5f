-- Stand-in for SQL Server: procedure sp_Pregl_RabNal_AutoAuto (a-servis_rn_pregl and the car service
-- toolbar a-autoauto .. a-servis_auto-zatv in a car-service site, Konfig autoauto 'D';
-- IzvProizvodstvo.ServisPreglRN): the service work orders (RabNal) as sp_Pregl_RabNal_Servis lists
-- them, with the same filters, and with the order's kind of work (Tip_Operacija: M fitting,
-- D removal, S service; @Tip_Operacija only that kind when the screen chooses one) and the
-- vehicle's two marks (AltSerBr1, AltSerBr2).
SELECT r.Sifra_oeRab AS Sifra_OeRab, r.Broj_RabN, r.Datum_Otv, r.Datum_Zatv, r.Sifra_Kup, k.ImeKup, r.ImeKlient,
       r.Sifra_Proiz, a.ImeArt, r.Opis, IFNULL(r.Garancija, 'N') AS Garancija, r.Sifra_Rab, r.Tip_Operacija, r.AltSerBr1, r.AltSerBr2,
       IFNULL((SELECT SUM(s.Kolic * s.DokCena) FROM Stavr s, Konfig c WHERE (s.Sifra_OE = c.proiz_org_trosok
               AND s.Sifra_Dok = c.proiz_tipd_trosok AND s.Broj_Dok = r.Broj_RabN AND r.Sifra_oeRab = c.proiz_org_trosok)
               OR s.DokrID IN (SELECT DokrID FROM DokRabNal WHERE RabNalID = r.RabNalID)), 0) AS IznosDelovi
FROM RabNal r LEFT JOIN Komint k ON k.Sifra_Kup = r.Sifra_Kup LEFT JOIN KatArt a ON a.Sifra_Art = r.Sifra_Proiz
WHERE (@Sifra_Oe IS NULL OR r.Sifra_oeRab = @Sifra_Oe)
  AND (@DatumOtv_Od IS NULL OR r.Datum_Otv >= date(@DatumOtv_Od)) AND (@DatumOtv_Do IS NULL OR r.Datum_Otv < date(@DatumOtv_Do, '+1 day'))
  AND (@Sifra_Kup IS NULL OR r.Sifra_Kup = @Sifra_Kup) AND (@Sifra_art IS NULL OR r.Sifra_Proiz = @Sifra_art)
  AND (@Sifra_rab IS NULL OR r.Sifra_Rab = @Sifra_rab) AND (@Sifra_rab_2 IS NULL OR r.Sifra_Rab_2 = @Sifra_rab_2)
  AND (@PodGarancija = 'S' OR IFNULL(r.Garancija, 'N') = CASE WHEN @PodGarancija = 'D' THEN 'D' ELSE 'N' END)
  AND (@Otv_Zatv = 'S' OR (@Otv_Zatv = 'O' AND r.Datum_Zatv IS NULL) OR (@Otv_Zatv = 'Z' AND r.Datum_Zatv IS NOT NULL))
  AND (@SamoZavrseniNezatv IS NULL OR r.Datum_Zatv IS NULL)
  AND (@Tip_Operacija IS NULL OR r.Tip_Operacija = @Tip_Operacija)
ORDER BY r.Sifra_oeRab, r.Broj_RabN;
