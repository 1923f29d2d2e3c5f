-- Stand-in for SQL Server: procedure sp_vm_moze_izm_nar @Sifra_Oe, @Sifra_Nar, @Broj_Nar, @Moze OUTPUT,
-- @OpisGrs OUTPUT (UnvDokNarVrski.MozeVnesIzmNar; a-nar_prod / a-profak saving an order, MaskNar,
-- with Konfig dm5 D or upmal D): an order that is realised (Naracki.Realiziran D) or linked with a
-- document (DokrID) may not be changed: @Moze 'N' with the reason; else 'D' (a new order too).
SELECT CASE WHEN COUNT(*) > 0 THEN 'N' ELSE 'D' END AS Moze,
       CASE WHEN COUNT(*) > 0 THEN 'Narackata ' || @Sifra_Oe || '/' || @Sifra_Nar || '/' || @Broj_Nar || ' e realizirana' ELSE '' END AS OpisGrs
FROM Naracki
WHERE Sifra_oe = CAST(@Sifra_Oe AS INTEGER) AND Sifra_nar = CAST(@Sifra_Nar AS INTEGER) AND Broj_nar = CAST(@Broj_Nar AS INTEGER)
  AND (Realiziran = 'D' OR COALESCE(DokrID, 0) > 0);
