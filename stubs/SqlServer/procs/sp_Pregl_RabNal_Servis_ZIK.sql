-- Stand-in for SQL Server: procedure sp_Pregl_RabNal_Servis_ZIK @Sifra_Oe, @DatumOtv_Od, @DatumOtv_Do,
-- @Sifra_Mas, @Sifra_Rab, @Otv_Zatv (a-pregl-rabn-serv-zik, IzvProizvodstvo.ServisPreglRN_ZIK): the
-- stored service work orders (RabNal, a-servis_rn_priem / a-servis_rn_priem_zik) of a unit opened in
-- the dates, of a worker and of a serviced machine (the order's serviced article, RabNal keeps no
-- machine of its own); @Otv_Zatv O open, Z closed, anything else both. Each order with its client,
-- serviced article, kind of work (Tip_Operacija: M mounting, D dismounting, else service) and the
-- parts used (its cost document, type proiz_tipd_trosok of unit proiz_org_trosok numbered as the order).
SELECT r.Sifra_oeRab AS Sifra_OeRab, r.Broj_RabN, r.Datum_Otv, r.Datum_Zatv, r.Sifra_Kup, k.ImeKup, r.ImeKlient,
       r.Sifra_Proiz, a.ImeArt, r.Opis, r.Tip_Operacija, r.Sifra_Rab, rb.ImeRab,
       IFNULL((SELECT SUM(s.Kolic * s.DokCena) FROM Stavr s, Konfig c WHERE s.Sifra_OE = c.proiz_org_trosok
               AND s.Sifra_Dok = c.proiz_tipd_trosok AND s.Broj_Dok = r.Broj_RabN AND r.Sifra_oeRab = c.proiz_org_trosok), 0) AS IznosDelovi
FROM RabNal r LEFT JOIN Komint k ON k.Sifra_Kup = r.Sifra_Kup LEFT JOIN KatArt a ON a.Sifra_Art = r.Sifra_Proiz
LEFT JOIN Rabotnik rb ON rb.Sifra_Rab = r.Sifra_Rab
WHERE (@Sifra_Oe IS NULL OR r.Sifra_oeRab = @Sifra_Oe)
  AND (@DatumOtv_Od IS NULL OR r.Datum_Otv >= date(@DatumOtv_Od)) AND (@DatumOtv_Do IS NULL OR r.Datum_Otv < date(@DatumOtv_Do, '+1 day'))
  AND (@Sifra_Mas IS NULL OR r.Sifra_Proiz = @Sifra_Mas) AND (@Sifra_Rab IS NULL OR r.Sifra_Rab = @Sifra_Rab)
  AND ((@Otv_Zatv = 'O' AND r.Datum_Zatv IS NULL) OR (@Otv_Zatv = 'Z' AND r.Datum_Zatv IS NOT NULL) OR @Otv_Zatv NOT IN ('O', 'Z'))
ORDER BY r.Sifra_oeRab, r.Broj_RabN;
