-- Stand-in for SQL Server: procedure sp_ProvPoslStsNar @NarID, OUTPUT @MozeIzm (MaskNar.MarkNarSts: an
-- order screen, e.g. a-profak, opening an order with Konfig nar_form_avt_minmaxopt D): from the order's
-- last status (Naracki.Stat_Nar of @NarID: N or blank in preparation, P printed, F invoiced, Z closed,
-- X cancelled, as UnvStatNar reads them) whether it may still be changed: 'D' in preparation, else 'N'.
SELECT CASE WHEN IFNULL(trim(Stat_Nar), '') IN ('', 'N') THEN 'D' ELSE 'N' END AS MozeIzm
FROM Naracki WHERE NarID = @NarID;
