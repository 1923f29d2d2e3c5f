-- Stand-in for SQL Server: procedure sp_BrisiTipPerCenVaziZa, the units of a type of periodic
-- price list, before they are written again or with the type (BazaTipPerCenovnik.DodatnoBrisi).
DELETE FROM TipPerCenVaziZa WHERE Sifra_TipC = rtrim(@Sifra_TipC);
