-- Stand-in for SQL Server: procedure sp_PreglNarKratokF12 @Sifra_OE, @Sifra_nar (F12 on the order
-- number: a-nar_prod, a-profak and the other order screens of MaskNar, a-naracka_scan; the pick-list
-- frmMatic "DOKUMENTI"): the unit's orders of that type, newest first: the order's ID, the client's
-- name, type, number and date, as SITE1SIF's DOKUMENTI row heads them.
SELECT n.NarID, COALESCE(k.ImeKup, '') AS ImeKup, n.Sifra_nar, n.Broj_nar, date(n.Datum_nar) AS Datum_nar
FROM Naracki n LEFT JOIN Komint k ON k.Sifra_Kup = n.Sifra_Kup
WHERE n.Sifra_oe = @Sifra_OE AND n.Sifra_nar = @Sifra_nar
ORDER BY n.Datum_nar DESC, n.Broj_nar DESC;
