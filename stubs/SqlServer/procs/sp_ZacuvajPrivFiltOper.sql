-- Stand-in for SQL Server: procedure sp_ZacuvajPrivFiltOper: one filter privilege of a user.
INSERT INTO Priv_User (NIme_User, TipPrivil, PodTipPrivil, OpcMeni, ImePrivil, PrivilSodrz)
VALUES (@NIme_User, @TipPrivil, IFNULL(@PodTipPrivil, ''), IFNULL(@OpcMeni, ''), IFNULL(@ImePrivil, ''), @PrivilSodrz);
