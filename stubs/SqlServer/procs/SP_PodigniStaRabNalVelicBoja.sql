-- Stand-in for SQL Server: procedure SP_PodigniStaRabNalVelicBoja (a work order's requisition, a-treb-proiz,
-- "Po sostav" with Konfig DaliPelveLin D: MaskDokRabNal.PresmPoSostavPelveLin): the products of work order
-- @RabNalID by colour and size (StaRabNalPelveLin, with their item's article, StaRabNal) and quantity.
SELECT s.Sifra_Art AS Sifra_Art, p.Sifra_Boja AS Sifra_Boja, p.Sifra_Velic AS Sifra_Velic, p.Kolic AS Kolicina
FROM StaRabNalPelveLin p JOIN StaRabNal s ON s.SRNID = p.SRNID
WHERE p.RabNalID = @RabNalID ORDER BY p.RbrPL;
