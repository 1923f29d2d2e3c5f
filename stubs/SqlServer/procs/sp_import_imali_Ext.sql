-- Stand-in for SQL Server: procedure sp_import_imali_Ext (ObrImpTxtKalk: the import of the document
-- screens' "Importiraj" button): the latest token under which import @ImeImp already read a file of the
-- name @Ext_Vrska (ImportVrednosti), 0 if none, into @TokenStamp; above 0 the screen asks before reading
-- the file again.
SELECT IFNULL(MAX(TokenStamp), 0) AS TokenStamp FROM ImportVrednosti WHERE ImeImp = @ImeImp AND Ext_Vrska = @Ext_Vrska;
