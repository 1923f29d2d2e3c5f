-- Stand-in for SQL Server: procedure sp_PodigniPrivFiltOper @NIme_User, @TipPrivil, @PodTipPrivil,
-- @OpcMeni (a-privfilt_oper): a user's filter privileges of one type (Priv_User, which
-- fx_DajUserPrivil reads at login), with the type's description.
SELECT u.NIme_User, u.TipPrivil, IFNULL(u.PodTipPrivil, '') AS PodTipPrivil, IFNULL(u.OpcMeni, '') AS OpcMeni, IFNULL(u.ImePrivil, '') AS ImePrivil,
       u.PrivilSodrz, IFNULL(t.Ime, '') AS OpisTipPrivil
FROM Priv_User u LEFT JOIN lkp_PrivFiltTipPrivil t ON t.Sifra = u.TipPrivil
WHERE u.NIme_User = @NIme_User AND u.TipPrivil = @TipPrivil AND IFNULL(u.PodTipPrivil, '') = IFNULL(@PodTipPrivil, '')
  AND IFNULL(u.OpcMeni, '') = IFNULL(@OpcMeni, '')
ORDER BY u.rowid;
