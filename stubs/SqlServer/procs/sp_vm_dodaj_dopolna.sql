-- Stand-in for SQL Server: procedure sp_vm_dodaj_dopolna @NarID1, @Sifra_Oe2, @Sifra_Nar2, @Broj_Nar2,
-- @Oslobodeno OUTPUT, @OpisGrs OUTPUT (UnvDokNarVrski.DodajDopolna; the order review's row action
-- "Dopolna s porackata" on an order of type 20 or 21, IzvPreglSMR): the order of unit @Sifra_Oe2,
-- type @Sifra_Nar2 and number @Broj_Nar2 becomes a supplement of order @NarID1 (NarPodnar, kind D,
-- active); @Oslobodeno 'D', or 'N' with the reason when that order is not there.
INSERT INTO NarPodnar (NarID_Orig, NarID_PodNar, NarID_OdKoja, TipPodNar, DaliMat, Aktiven)
SELECT CAST(@NarID1 AS INTEGER), NarID, CAST(@NarID1 AS INTEGER), 'D', 'N', 'D'
FROM Naracki WHERE Sifra_oe = CAST(@Sifra_Oe2 AS INTEGER) AND Sifra_nar = CAST(@Sifra_Nar2 AS INTEGER)
  AND Broj_nar = CAST(@Broj_Nar2 AS INTEGER) AND NarID <> CAST(@NarID1 AS INTEGER);
SELECT CASE WHEN changes() > 0 THEN 'D' ELSE 'N' END AS Oslobodeno,
       CASE WHEN changes() > 0 THEN '' ELSE 'Nema naracka ' || @Sifra_Oe2 || '/' || @Sifra_Nar2 || '/' || @Broj_Nar2 END AS OpisGrs;
