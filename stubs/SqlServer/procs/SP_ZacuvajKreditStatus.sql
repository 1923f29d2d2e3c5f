-- Stand-in for SQL Server: procedure SP_ZacuvajKreditStatus: a new loan status (a-kreditstatus).
INSERT INTO KreditStatus (Status_Kredit, ImeStatusKredit, DaliZatvoren) VALUES (CAST(@Status_Kredit AS INTEGER), @ImeStatusKredit, @DaliZatvoren);
