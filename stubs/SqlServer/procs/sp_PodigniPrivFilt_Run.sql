-- Stand-in for SQL Server: procedure sp_PodigniPrivFilt_Run @NIme_User, @PlusKoeMeni (PrivFilt; with
-- Konfig privfiltoper D the report screens, e.g. a-kartanal, lock or limit their fields to what the
-- user may see): the user's filter privileges (Priv_User) for every screen or for the menu code
-- @PlusKoeMeni (OpcMeni, a code or a comma list): kind, sub-kind, field and value(s).
SELECT TipPrivil, COALESCE(PodTipPrivil, '') AS PodTipPrivil, ImePrivil, COALESCE(PrivilSodrz, '') AS PrivilSodrz
FROM Priv_User
WHERE NIme_User = @NIme_User
  AND (COALESCE(OpcMeni, '') = '' OR ',' || REPLACE(OpcMeni, ' ', '') || ',' LIKE '%,' || @PlusKoeMeni || ',%');
