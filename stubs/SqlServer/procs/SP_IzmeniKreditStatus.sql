-- Stand-in for SQL Server: procedure SP_IzmeniKreditStatus: a changed loan status (a-kreditstatus).
UPDATE KreditStatus SET ImeStatusKredit = @ImeStatusKredit, DaliZatvoren = @DaliZatvoren WHERE Status_Kredit = CAST(@Status_Kredit AS INTEGER);
