-- Stand-in for SQL Server: procedure SP_ZacuvajTrosPatn (BazaTrosPatn, a-trospatn): one travel cost of the unit.
INSERT INTO TrosPatn (Sifra_Oe, Datum_Dok, Sif_Tros, Opis, Iznos, Poc_KM, Kr_KM) VALUES (@Sifra_Oe, @Datum_Dok, @Sif_Tros, @Opis, @Iznos, @Poc_Km, @Kr_Km);
