-- Stand-in for SQL Server: procedure sp_PodigniKObj, a client's object by client and number (a-kobjekt,
-- BazaKObj.Smesti); with @ImeTugaSifra the names of its codes too (city, region, client type; the
-- stand-in keeps no names of the divisions and kinds of sale, so those are empty).
SELECT o.*, '' AS Ime_VPJ, '' AS Ime_1K, '' AS Ime_2K, '' AS Ime_3K, '' AS Ime_4K, '' AS Ime_5K, '' AS Ime_6K, '' AS Ime_7K,
       '' AS ImeRegion, '' AS ImeGrad
FROM KObj o
WHERE o.Sifra_Kup = rtrim(@Sifra_Kup) AND o.Sifra_Obj = @Sifra_obj;
