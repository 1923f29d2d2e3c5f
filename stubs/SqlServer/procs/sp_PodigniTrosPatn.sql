-- Stand-in for SQL Server: procedure sp_PodigniTrosPatn @Sifra_Oe, @Datum_Od, @Datum_Do (BazaTrosPatn,
-- a-trospatn): the unit's stored travel costs dated in the range, in date order.
SELECT Sif_Tros, Opis, Poc_KM, Kr_KM, Iznos, Datum_Dok FROM TrosPatn
WHERE Sifra_Oe = @Sifra_Oe AND date(Datum_Dok) BETWEEN date(@Datum_Od) AND date(@Datum_Do)
ORDER BY Datum_Dok, TrosPatnID;
