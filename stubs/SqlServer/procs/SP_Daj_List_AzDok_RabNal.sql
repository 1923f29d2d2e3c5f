-- Stand-in for SQL Server: procedure SP_Daj_List_AzDok_RabNal @RabNalId, @ProvSite: the goods
-- documents of a work order (linked to it in DokRabNal, or its cost document of type
-- proiz_tipd_trosok in unit proiz_org_trosok numbered as the order), those already posted in a
-- journal (Broj_nal set), or all of them with @ProvSite D (BazaRabN.VidiProknDok: the service order
-- screens refuse an edit, MaskRabN a change of lot).
SELECT d.Sifra_oe AS Sifra_Oe, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok
FROM Dokr d
WHERE (d.DokrID IN (SELECT DokrID FROM DokRabNal WHERE RabNalID = @RabNalId)
       OR EXISTS (SELECT 1 FROM RabNal r, Konfig c WHERE r.RabNalID = @RabNalId AND d.Sifra_oe = c.proiz_org_trosok
                  AND d.Sifra_dok = c.proiz_tipd_trosok AND d.Broj_dok = r.Broj_RabN AND r.Sifra_oeRab = c.proiz_org_trosok))
  AND (@ProvSite = 'D' OR IFNULL(d.Broj_nal, 0) <> 0)
ORDER BY d.Sifra_oe, d.Sifra_dok, d.Broj_dok;
