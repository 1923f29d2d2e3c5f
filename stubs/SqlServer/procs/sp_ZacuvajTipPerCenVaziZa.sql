-- Stand-in for SQL Server: procedure sp_ZacuvajTipPerCenVaziZa, one unit (and the group of units,
-- NULL when none) a type of periodic price list holds for (BazaTipPerCenovnik.DodatnoNov).
INSERT INTO TipPerCenVaziZa (Sifra_TipC, Sif_GrOrg, Sifra_OE) VALUES (rtrim(@Sifra_TipC), @Sif_GrOrg, CAST(@Sifra_OE AS INTEGER));
