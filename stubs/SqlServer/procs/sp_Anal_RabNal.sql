-- Stand-in for SQL Server: procedure sp_Anal_RabNal, the analytics of work orders (a-anal_rabnal,
-- IzvFin.AnalRabNal): the stored orders (RabNal, items in StaRabNal, seed/90-proizvodstvo.sql) of
-- unit @Sifra_OERab opened between @Datum_Od and @Datum_Do, numbers @BrojRabNOd to @BrojRabNDo,
-- buyers @Sifra_KupOd to @Sifra_KupDo, worker @Sifra_Rab and project @Broj_Proekt; @KoiRN 'O' the
-- open ones (not closed), 'Z' the closed ones, otherwise all; @Standardni 'D' only the standard
-- orders, 'N' only the disassembly ones (razlozuvanje: an order made from a raw article, a-rabnal's
-- "od surovina", RabNal.Sifra_Art_Sur), otherwise both. One row an order with its items' quantity
-- and value.
SELECT r.Sifra_oeRab, o.ImeOrg, r.Broj_RabN, r.Datum_Otv, r.Datum_Rok, r.Datum_Zatv, r.Opis, r.Sifra_Kup, k.ImeKup, r.Sifra_Rab,
       CASE WHEN r.Datum_Zatv IS NULL THEN 'O' ELSE 'Z' END AS Status,
       IFNULL(SUM(s.Kolic), 0) AS Kolic, ROUND(IFNULL(SUM(s.Kolic * s.Cena), 0), 2) AS Vrednost
FROM RabNal r
LEFT JOIN StaRabNal s ON s.RabNalID = r.RabNalID
LEFT JOIN Komint k ON k.Sifra_Kup = r.Sifra_Kup
LEFT JOIN OrgEd o ON o.Sifra_OE = r.Sifra_oeRab
WHERE (@Sifra_OERab IS NULL OR r.Sifra_oeRab = @Sifra_OERab)
  AND (@Datum_Od IS NULL OR r.Datum_Otv >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR r.Datum_Otv < date(@Datum_Do, '+1 day'))
  AND (@BrojRabNOd IS NULL OR r.Broj_RabN >= @BrojRabNOd) AND (@BrojRabNDo IS NULL OR r.Broj_RabN <= @BrojRabNDo)
  AND (@Sifra_KupOd IS NULL OR r.Sifra_Kup >= @Sifra_KupOd) AND (@Sifra_KupDo IS NULL OR r.Sifra_Kup <= @Sifra_KupDo)
  AND (@Sifra_Rab IS NULL OR r.Sifra_Rab = @Sifra_Rab) AND (@Broj_Proekt IS NULL OR r.Broj_Proekt = @Broj_Proekt)
  AND (IFNULL(@Standardni, 'S') NOT IN ('D', 'N') OR (IFNULL(r.Sifra_Art_Sur, '') = '') = (@Standardni = 'D'))
  AND (@KoiRN NOT IN ('O', 'Z') OR (@KoiRN = 'O' AND r.Datum_Zatv IS NULL) OR (@KoiRN = 'Z' AND r.Datum_Zatv IS NOT NULL))
GROUP BY r.RabNalID
ORDER BY r.Sifra_oeRab, r.Broj_RabN;
