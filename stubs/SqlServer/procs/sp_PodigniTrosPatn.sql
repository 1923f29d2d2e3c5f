-- Stand-in for SQL Server: procedure sp_PodigniTrosPatn @Sifra_Oe, @Datum_Od, @Datum_Do, @Sif_Tros
-- (BazaTrosPatn, a-trospatn; IzvFin.PregDokTros, a-preg_doktros): the unit's stored travel costs
-- dated from @Datum_Od to before @Datum_Do (both screens send the day after their range's last;
-- an absent end: no limit), of one cost code when given, in date order.
SELECT t.Sifra_Oe, o.ImeOrg, t.Datum_Dok, t.Sif_Tros, t.Opis, t.Poc_KM, t.Kr_KM, t.Iznos
FROM TrosPatn t LEFT JOIN OrgEd o ON o.Sifra_OE = t.Sifra_Oe
WHERE t.Sifra_Oe = @Sifra_Oe AND (@Datum_Od IS NULL OR date(t.Datum_Dok) >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR date(t.Datum_Dok) < date(@Datum_Do)) AND (@Sif_Tros IS NULL OR t.Sif_Tros = @Sif_Tros)
ORDER BY t.Datum_Dok, t.TrosPatnID;
