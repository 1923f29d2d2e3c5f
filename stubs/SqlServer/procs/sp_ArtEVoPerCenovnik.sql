-- Stand-in for SQL Server: procedure sp_ArtEVoPerCenovnik @Sifra_Art, @Greska OUTPUT (MaskCenGrOrg,
-- a-CenGrOrg): the periodic price lists (PerCenCeni) holding the article today, with their type's
-- TipCen; @Greska 0.
SELECT p.Sifra_TipC, t.TipCen, p.Sifra_Art, p.Datum_Od, p.Datum_Do, p.Cena
FROM PerCenCeni p LEFT JOIN TipPerCenovnik t ON t.Sifra_TipC = p.Sifra_TipC
WHERE p.Sifra_Art = rtrim(@Sifra_Art) AND date(p.Datum_Od) <= date('now') AND date(p.Datum_Do) >= date('now');
SELECT 0 AS Greska;
