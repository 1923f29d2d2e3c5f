-- Stand-in for SQL Server: procedure sp_SM_Podigni_Opsti_SmProdGrupenId (a-sm-cenartprod, the group
-- change tab with Konfig SmProd_Grupna: BazaTenokSMCenArtProd.NajdiGlavaPodatID): validity, name and
-- kind of the group price list @SmCenArtProdGrupenID.
SELECT Vazi_Od, Vazi_Do, SmCenProdAkc_Ime AS OpisCenArtProd, TipRedAkc
FROM SMCenProdGrupen WHERE SmCenArtProdGrupenID = @SmCenArtProdGrupenID;
