-- Stand-in for SQL Server: procedure sp_PreglEvDekl (a-pregvlzil, PodgPreglEvDekl, IzvMater.PreglEvDekl):
-- the simplified export declarations (EvDekl) dated @DatumOd to @DatumDo (an open end when the date is
-- not sent), one row per item (EvDeklSta, by customs tariff number) with the declaration's year,
-- number, date, document, client, vehicle, border crossing and R/A/W numbers, the tariff number with
-- its name (CBroevi), the net and gross weights, invoice and statistical values.
SELECT d.Godina, d.Rbr, d.Datum_Dok, d.Cas, d.Br_Paketi, d.BrojDok, d.Sifra_Kup, m.ImeKup, d.Reg_Vozilo,
       d.Gran_Premin, d.R_Broj, d.A_Broj, d.W_Broj, d.R_Broj_Dop, s.CarBroj,
       c.Ime,
       s.NetoTez, s.BrutoTez, s.FaktVred, s.StatVred
FROM EvDekl d
JOIN EvDeklSta s ON s.Godina = d.Godina AND s.Rbr = d.Rbr
LEFT JOIN Komint m ON m.Sifra_Kup = d.Sifra_Kup
LEFT JOIN CBroevi c ON c.CarBroj = s.CarBroj
WHERE (@DatumOd IS NULL OR date(d.Datum_Dok) >= date(@DatumOd))
  AND (@DatumDo IS NULL OR date(d.Datum_Dok) <= date(@DatumDo))
ORDER BY d.Godina, d.Rbr, s.CarBroj;
