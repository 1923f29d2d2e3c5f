-- Stand-in for SQL Server: procedure SP_lkpSleden_TipPerCenovnik @Sifra, @Tabela, @Nacin, @AlfaMoze,
-- @SlednaSifra OUTPUT, @SlednoIme OUTPUT, @Greska OUTPUT (Kluc.NarPodigni in MaskTipPerCenovnik).
-- The record nearest @Sifra in the direction @Nacin: Tocen the same code, SledenEdnakov that
-- code or the next, Sleden the next, Prethoden the one before, leading zeros aside (TugaSifra sends
-- the code padded: '0001' finds 1). @Greska 0 when one is found, else 1.
SELECT o.Sifra AS SlednaSifra, o.Ime AS SlednoIme, CASE WHEN o.Sifra IS NULL THEN 1 ELSE 0 END AS Greska
FROM (SELECT 1) LEFT JOIN (
    SELECT CAST(Sifra_TipC AS TEXT) AS Sifra, ImeTipC AS Ime, Sifra_TipC AS Kluc FROM TipPerCenovnik
    WHERE (@Nacin = 'Tocen' AND ltrim(Sifra_TipC, '0') = ltrim(@Sifra, '0')) OR (@Nacin = 'SledenEdnakov' AND ltrim(Sifra_TipC, '0') >= ltrim(@Sifra, '0'))
       OR (@Nacin = 'Sleden' AND ltrim(Sifra_TipC, '0') > ltrim(@Sifra, '0')) OR (@Nacin = 'Prethoden' AND ltrim(Sifra_TipC, '0') < ltrim(@Sifra, '0'))
    ORDER BY CASE WHEN @Nacin = 'Prethoden' THEN Sifra_TipC END DESC, Sifra_TipC
    LIMIT 1) o ON 1;
