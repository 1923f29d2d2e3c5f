-- Stand-in for SQL Server: procedure sp_ZacuvajFiKonta (a-fitab): an account a row of a financial table
-- takes its amount from: exact or starting with, current/opening/total, which side (D, P, SD, SP), sign.
INSERT INTO FiKonta (FiID, RbrFi, Kto_Anal, Egzaktno_Kto, TekPocVk, D_P_SD_SP, Raspredelba, Znak, Sifra_Div, Sifra_TrosM, Sifra_FiRsp, Procent)
VALUES (@FiId, @RbrFi, @Kto_Anal, @Egzaktno_Kto, @TekPocVk, @D_P_SD_SP, @Raspredelba, @Znak, @Sifra_Div, @Sifra_TrosM, @Sifra_FiRsp, @Procent);
