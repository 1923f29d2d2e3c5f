-- Stand-in for SQL Server: procedure sp_PodigniStaRabNalPelveLin (Konfig daliboivel D: BazaRabN's load of a
-- work order for a-otv-rabnal and the service work orders; MaskDokRabNal's "od rab. nalog"): the colour
-- and size lines of work order @RabNalID (StaRabNalPelveLin) with their item's article, price and
-- description (StaRabNal), the article's name and unit and the short names of colour and size.
SELECT s.Sifra_Art AS sifra_art, p.Sifra_Boja AS Sifra_Boja, IFNULL(b.SkrImeBoja, '') AS SkrImeBoja,
    p.Sifra_Velic AS Sifra_Velic, IFNULL(v.SkrImeVelic, '') AS SkrImeVelic, p.Kolic AS kolicina, s.Cena AS Cena,
    k.ImeArt AS ImeArt, k.EdMera AS EdMera, s.Opis_StaRab AS Opis_StaRab, p.SRNID AS SRNID
FROM StaRabNalPelveLin p JOIN StaRabNal s ON s.SRNID = p.SRNID LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
    LEFT JOIN Boja b ON b.Sifra_Boja = p.Sifra_Boja LEFT JOIN Velicina v ON v.Sifra_Velic = p.Sifra_Velic
WHERE p.RabNalID = @RabNalID ORDER BY p.RbrPL;
