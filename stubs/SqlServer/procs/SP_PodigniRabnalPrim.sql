-- Stand-in for SQL Server: procedure SP_PodigniRabnalPrim, an open work order by the unit that
-- receives its products and its number (BazaRabN.NajdiRabNalIdPoPrima; MaskDokRabNal.NajdiLotOdRabNal
-- reads its lot, material and cost unit).
-- @PoluprDali (semi-products' work orders) is not read: the stand-in's RabNal keeps no such mark.
SELECT * FROM RabNal
WHERE Sifra_OePrim = @Sifra_OEPrim AND Broj_RabN = @Broj_RabN AND Datum_Zatv IS NULL;
