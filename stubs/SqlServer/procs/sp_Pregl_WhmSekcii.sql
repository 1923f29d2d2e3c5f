-- Stand-in for SQL Server: procedure sp_Pregl_WhmSekcii, the sections of a unit (all units when
-- @Sifra_Oe is NULL) with how many locations each holds (a-prsekmag, IzvWHM.SekciiVoMagacin).
SELECT s.Sifra_Oe, o.ImeOrg, s.Solsalix_ID, s.Solsalix_Ime, s.Solsalix_BarKod,
    (SELECT COUNT(*) FROM WhmLokacija l WHERE l.Sifra_Oe = s.Sifra_Oe AND l.Solsalix_ID = s.Solsalix_ID) AS BrLokacii
FROM WhmSekcija s LEFT JOIN OrgEd o ON o.Sifra_OE = s.Sifra_Oe
WHERE @Sifra_Oe IS NULL OR s.Sifra_Oe = @Sifra_Oe
ORDER BY s.Sifra_Oe, s.Solsalix_ID;
