-- Stand-in for SQL Server: procedure SP_DokrId @Sifra_oe, @Sifra_dok, @Broj_Dok, @Sifra_Prim,
-- @Imadodatna, @dokrid OUTPUT, @broj_nal OUTPUT (BazaDokr.PodigniExtraDodatno, a-matdok: a stored
-- transfer reopened): the id and journal number of the transfer's parallel document, the one the
-- receiving unit @Sifra_oe keeps under the same type and number from unit @Sifra_Prim (Dokr with
-- Imadodatna P). None leaves both NULL.
SELECT DokrID AS dokrid, Broj_nal AS broj_nal FROM Dokr
WHERE Sifra_oe = @Sifra_oe AND Sifra_dok = @Sifra_dok AND Broj_dok = @Broj_Dok
  AND CAST(Sifra_Prim AS INT) = CAST(@Sifra_Prim AS INT) AND IFNULL(Imadodatna, '') = IFNULL(@Imadodatna, '')
ORDER BY DokrID DESC LIMIT 1;
