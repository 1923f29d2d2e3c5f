-- Stand-in for SQL Server: procedure sp_Sm_Pregl_CenDob_Index @Sifra_Kup (a-sm-cendob, print "index"
-- of the supplier or of all suppliers, IzvSMR.SMCenDobIndex): the index of the suppliers' price
-- lists (SMCenDob; every supplier's when @Sifra_Kup is NULL): each list with its validity,
-- payment term, kind, whether active, and how many groups it gives discounts for (SMCenDob_Sta).
SELECT c.Sifra_Kup, k.ImeKup, c.SMCenDobID AS SmCenDobID, c.SMCenDob_Ime AS SmCenDob_Ime, c.Vazi_Od, c.Vazi_Do, c.Rok_Plak,
    c.TipRedAkc, c.Aktiven, (SELECT COUNT(*) FROM SMCenDob_Sta s WHERE s.SMCenDobID = c.SMCenDobID) AS BrGrupi
FROM SMCenDob c LEFT JOIN Komint k ON k.Sifra_Kup = c.Sifra_Kup
WHERE @Sifra_Kup IS NULL OR c.Sifra_Kup = @Sifra_Kup
ORDER BY c.Sifra_Kup, c.Vazi_Od, c.SMCenDobID;
