-- Stand-in for SQL Server: procedure sp_PodigniTrosPatn_GrupaOe @KoiOE, @Datum_Od, @Datum_Do,
-- @Sif_Tros (IzvFin.PregDokTros, a-preg_doktros with a group of units instead of a unit): the
-- travel costs (TrosPatn) of the units of group @KoiOE (SGrOrg) dated from @Datum_Od to before
-- @Datum_Do (the day after the range's last; an absent end: no limit), of one cost code when given,
-- by unit and date, with the columns of sp_PodigniTrosPatn.
SELECT t.Sifra_Oe, o.ImeOrg, t.Datum_Dok, t.Sif_Tros, t.Opis, t.Poc_KM, t.Kr_KM, t.Iznos
FROM TrosPatn t LEFT JOIN OrgEd o ON o.Sifra_OE = t.Sifra_Oe
WHERE t.Sifra_Oe IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @KoiOE)
  AND (@Datum_Od IS NULL OR date(t.Datum_Dok) >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR date(t.Datum_Dok) < date(@Datum_Do)) AND (@Sif_Tros IS NULL OR t.Sif_Tros = @Sif_Tros)
ORDER BY t.Sifra_Oe, t.Datum_Dok, t.TrosPatnID;
