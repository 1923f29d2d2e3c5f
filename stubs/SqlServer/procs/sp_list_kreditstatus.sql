-- Stand-in for SQL Server: procedure sp_list_kreditstatus (a-kreditstatus, the Pregled button:
-- IzvEdnost.PregKreditStatus): every status a loan can have (KreditStatus) and whether it closes it.
SELECT Status_Kredit, ImeStatusKredit, DaliZatvoren FROM KreditStatus ORDER BY Status_Kredit;
