-- Stand-in for SQL Server: procedure sp_PreglNarKratok (a-magstavr's "..." to take an order over,
-- MaskMagStavr.cmdPrikNar; the order pick-lists of a-devkalk and the other callers; frmMatic
-- "NARACKI"): unit @Sifra_OE's orders of type @Koi_TipNar (any type when NULL) dated @Datum_Od to
-- @Datum_Do, of client @Sifra_Kup when sent, with @Realiz N only the orders not yet realized
-- (Naracki.Realiziran), newest first: the order's ID, the client's name,
-- type, number and date, as SITE1SIF's NARACKI row heads them.
SELECT n.NarID, COALESCE(k.ImeKup, '') AS ImeKup, n.Sifra_nar, n.Broj_nar, date(n.Datum_nar) AS Datum_nar
FROM Naracki n LEFT JOIN Komint k ON k.Sifra_Kup = n.Sifra_Kup
WHERE n.Sifra_oe = @Sifra_OE AND (@Koi_TipNar IS NULL OR n.Sifra_nar = @Koi_TipNar)
  AND date(n.Datum_nar) >= date(@Datum_Od) AND date(n.Datum_nar) <= date(@Datum_Do)
  AND (@Sifra_Kup IS NULL OR n.Sifra_Kup = @Sifra_Kup)
  AND (@Realiz IS NULL OR IFNULL(n.Realiziran, 'N') = @Realiz)
ORDER BY n.Datum_nar DESC, n.Broj_nar DESC;
