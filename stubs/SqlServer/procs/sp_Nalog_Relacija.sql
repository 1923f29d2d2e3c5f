-- Stand-in for SQL Server: procedure sp_Nalog_Relacija (a-plan_isp, IzvPlan.NalogIsporaka): the delivery
-- order of a unit (@Sifra_Oe) for a day: the items of its orders (of type @Sifra_Nar) due for delivery
-- on @Datum by buyer, with the buyer's route (region, @Sifra_Reg_Od..@Sifra_Reg_Do; @BezRelacija 'D'
-- only the buyers without one), sorted by buyer code or name (@Podred A); @Kto the articles of that
-- supplier (KatArt.Kto). @Den is the weekday of @Datum, which already picks the day; @KojaFirma (the
-- site's company code) and @KojaIsporaka (the day's delivery number) have no column in the stand-in's
-- orders: every order due that day is given.
SELECT k.Sifra_reg AS Sifra_Reg, r.ImeRegion, n.Sifra_Kup, k.ImeKup, k.Adresa, n.Sifra_nar AS Sifra_Nar, n.Broj_nar AS Broj_Nar,
       s.Sifra_Art, a.ImeArt, a.EdMera, SUM(s.Kolic) AS Kolic
FROM Naracki n
JOIN StaNaracki s ON s.NarID = n.NarID
LEFT JOIN Komint k ON k.Sifra_Kup = n.Sifra_Kup
LEFT JOIN GRegion r ON r.Sifra_reg = k.Sifra_reg
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE n.Sifra_oe = @Sifra_Oe AND date(IFNULL(n.Dat_Isporaka, n.Dat_Ocek)) = date(@Datum)
  AND (@Sifra_Nar IS NULL OR n.Sifra_nar = @Sifra_Nar)
  AND (@Sifra_Reg_Od IS NULL OR CAST(k.Sifra_reg AS INTEGER) >= @Sifra_Reg_Od) AND (@Sifra_Reg_Do IS NULL OR CAST(k.Sifra_reg AS INTEGER) <= @Sifra_Reg_Do)
  AND (IFNULL(@BezRelacija, 'N') <> 'D' OR IFNULL(k.Sifra_reg, '') = '')
  AND (@Kto IS NULL OR a.Kto = @Kto)
GROUP BY k.Sifra_reg, n.Sifra_Kup, n.Sifra_nar, n.Broj_nar, s.Sifra_Art
ORDER BY k.Sifra_reg, CASE WHEN @Podred = 'A' THEN k.ImeKup ELSE n.Sifra_Kup END, s.Sifra_Art;
