-- Stand-in for SQL Server: procedure fx_daj_priv_konf (no parameters). The privilege
-- configuration row; PrivKor.ZemiPrivKorSQL reads its fors_meni and fors_user columns.
SELECT Fors_Meni AS fors_meni, Fors_User AS fors_user FROM Priv_Konf;
