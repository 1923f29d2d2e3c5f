-- Stand-in for SQL Server: procedure sp_podigni_propty (Konfig propty 'D', CydeLorPTY: the invoice and
-- calculation forms' special layout, IzvMater's detailed review): every per-document report setting
-- kept in ProPTY (kind, document type and the settings), read once a run.
SELECT ProPTY, Sifra_Oe, Sifra_Dok, cProPTY, c2ProPTY, c3ProPTY FROM ProPTY ORDER BY ProPTY, Sifra_Dok;
