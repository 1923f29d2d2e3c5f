-- Stand-in for SQL Server: procedure sp_vm_vrzi_dok @NarID1, @Sifra_Oe2, @Sifra_Nar2, @Broj_Nar2,
-- @Oslobodeno OUTPUT, @OpisGrs OUTPUT (UnvDokNarVrski.VrziNar; the order review's row action
-- "Povrzi so primka", IzvPreglSMR): order @NarID1 is linked with the document of unit @Sifra_Oe2,
-- type @Sifra_Nar2 and number @Broj_Nar2: the order names the document (Naracki.DokrID, realised
-- D) and the document the order (Dokr.Sifra_OeNar, Sifra_Nar, Broj_Nar); @Oslobodeno 'D', or 'N' with
-- the reason when the document or the order is not there.
UPDATE Naracki SET DokrID = (SELECT DokrID FROM Dokr WHERE Sifra_oe = CAST(@Sifra_Oe2 AS INTEGER)
                                 AND Sifra_dok = CAST(@Sifra_Nar2 AS INTEGER) AND Broj_dok = CAST(@Broj_Nar2 AS INTEGER)),
                   Realiziran = 'D', Realiz_Na = datetime('now', 'localtime')
WHERE NarID = CAST(@NarID1 AS INTEGER)
  AND EXISTS (SELECT 1 FROM Dokr WHERE Sifra_oe = CAST(@Sifra_Oe2 AS INTEGER)
              AND Sifra_dok = CAST(@Sifra_Nar2 AS INTEGER) AND Broj_dok = CAST(@Broj_Nar2 AS INTEGER));
UPDATE Dokr SET Sifra_OeNar = (SELECT CAST(Sifra_oe AS TEXT) FROM Naracki WHERE NarID = CAST(@NarID1 AS INTEGER)),
                Sifra_Nar = (SELECT CAST(Sifra_nar AS TEXT) FROM Naracki WHERE NarID = CAST(@NarID1 AS INTEGER)),
                Broj_Nar = (SELECT CAST(Broj_nar AS TEXT) FROM Naracki WHERE NarID = CAST(@NarID1 AS INTEGER))
WHERE Sifra_oe = CAST(@Sifra_Oe2 AS INTEGER) AND Sifra_dok = CAST(@Sifra_Nar2 AS INTEGER) AND Broj_dok = CAST(@Broj_Nar2 AS INTEGER)
  AND EXISTS (SELECT 1 FROM Naracki WHERE NarID = CAST(@NarID1 AS INTEGER));
SELECT CASE WHEN changes() > 0 THEN 'D' ELSE 'N' END AS Oslobodeno,
       CASE WHEN changes() > 0 THEN '' ELSE 'Nema dokument ' || @Sifra_Oe2 || '/' || @Sifra_Nar2 || '/' || @Broj_Nar2 END AS OpisGrs;
