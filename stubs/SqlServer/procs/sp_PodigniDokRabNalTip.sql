-- Stand-in for SQL Server: procedure sp_PodigniDokRabNalTip @RabNalId, @Tip_RabStav
-- (BazaDokRabNal.ZemiDokRabNalTip; BazaRabN, a-servis with Konfig vnesi_proiz_tipdok_tros D: a
-- service order reopened finds the type of its cost document): the first document of that kind
-- (T requisition, P receipt) tied to the work order (DokRabNal), with its unit, type and number.
SELECT d.DokrID, d.Sifra_oe AS Sifra_Oe, d.Sifra_dok AS Sifra_Dok, d.Broj_dok
FROM DokRabNal r JOIN Dokr d ON d.DokrID = r.DokrID
WHERE r.RabNalID = @RabNalId AND r.Tip_RabStav = @Tip_RabStav
ORDER BY d.DokrID LIMIT 1;
