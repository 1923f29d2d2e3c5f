-- Stand-in for SQL Server: procedure sp_DajTrosokMestoZaOrgEd, the cost centres (parcels) of a unit,
-- optionally of one kind (@Vid) and kind of irrigation (@Navodnuvanje), which "Predlozi" of
-- a-plan_tros_mest lists for a new plan.
SELECT Sifra_TrosM, ImeTrosM FROM TrosokMesto
WHERE (@Sifra_Oe IS NULL OR @Sifra_Oe = '' OR Sifra_OE = @Sifra_Oe)
  AND (@Vid IS NULL OR Vid = @Vid) AND (@Navodnuvanje IS NULL OR Navodnuvanje = @Navodnuvanje)
ORDER BY Sifra_TrosM;
