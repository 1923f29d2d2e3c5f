-- Stand-in for SQL Server: procedure sp_BrisiTrosPatn @Sifra_Oe, @Datum_Od, @Datum_Do (BazaTrosPatn, a-trospatn):
-- the unit's travel costs dated in the range, before they are written again or deleted.
DELETE FROM TrosPatn WHERE Sifra_Oe = @Sifra_Oe AND date(Datum_Dok) BETWEEN date(@Datum_Od) AND date(@Datum_Do);
