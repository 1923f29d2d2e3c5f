-- Stand-in for SQL Server: procedure sp_DajAltKniz (a-azurdok with Konfig AvtAltKniz, the scheme
-- list of obrKniz: BazaTenokAvtAltKniz.DajAvtAltKniz): the other booking schemes a document of type
-- @Sifra_Dok may be booked by, the groups of documents (Sif_GrDok) that have automatic booking
-- rules (AvtKont) other than the type's own group, each named by its code.
SELECT DISTINCT a.Sif_GrDok AS Sif_GrDok_Alt, a.Sif_GrDok AS OpisAlt FROM AvtKont a
WHERE COALESCE(a.Sif_GrDok, '') <> '' AND a.Sif_GrDok <> COALESCE((SELECT t.Sif_GrDok FROM TipDok t WHERE t.Sifra_dok = @Sifra_Dok), '')
ORDER BY a.Sif_GrDok;
