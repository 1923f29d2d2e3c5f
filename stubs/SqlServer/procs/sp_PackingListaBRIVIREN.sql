-- Stand-in for SQL Server: procedure sp_PackingListaBRIVIREN @SifrA_oe, @Sifra_Dok, @Broj_Dok
-- (IzvMater.PregIzvZastoi.vb PecPakingListaITI; a-ispfakt "Packing list" with Konfig ItiDali D): the packing
-- list of document @SifrA_oe / @Sifra_Dok / @Broj_Dok: its items (Stavr) with the article, quantity,
-- packages (the item's own count, Stavr.BrAmbal, else the quantity over what the article's package
-- holds, KatAmb.SodrziArt) and the net and gross weights from the catalog (KatArt.tezina, BTezina).
SELECT s.RBr, s.Sifra_Art, a.ImeArt, a.ImeArt2, a.EdMera, s.Kolic,
       CASE WHEN IFNULL(s.BrAmbal, 0) <> 0 THEN s.BrAmbal
            WHEN IFNULL(m.SodrziArt, 0) <> 0 THEN CAST((s.Kolic + m.SodrziArt - 1) / m.SodrziArt AS INTEGER) ELSE 0 END AS Paketi,
       ROUND(s.Kolic * IFNULL(a.tezina, 0), 3) AS Neto, ROUND(s.Kolic * IFNULL(NULLIF(a.BTezina, 0), IFNULL(a.tezina, 0)), 3) AS Bruto
FROM Stavr s
JOIN Dokr d ON d.DokrID = s.DokrID
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN KatAmb m ON m.Sifra_Amb = a.Sifra_Amb
WHERE d.Sifra_oe = @SifrA_oe AND d.Sifra_dok = @Sifra_Dok AND d.Broj_dok = @Broj_Dok
ORDER BY s.RBr;
