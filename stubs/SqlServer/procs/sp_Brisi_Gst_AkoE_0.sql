-- Stand-in for SQL Server: procedure sp_Brisi_Gst_AkoE_0 @GstId (SrvGlk.BrisiNulevGstVrzan): a
-- summary posting goes once no client document is linked to it.
DELETE FROM GStav WHERE GStID = @GstId AND NOT EXISTS (SELECT 1 FROM AvtVrski WHERE GStID = @GstId);
