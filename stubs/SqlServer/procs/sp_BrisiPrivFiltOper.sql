-- Stand-in for SQL Server: procedure sp_BrisiPrivFiltOper (and SP_BrisiPrivFiltOper): removes a
-- user's filter privileges of one type.
DELETE FROM Priv_User WHERE NIme_User = @NIme_User AND TipPrivil = @TipPrivil AND IFNULL(PodTipPrivil, '') = IFNULL(@PodTipPrivil, '')
  AND IFNULL(OpcMeni, '') = IFNULL(@OpcMeni, '');
