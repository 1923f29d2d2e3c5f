-- Stand-in for SQL Server: procedure SP_Knizen_Li_E_Dok @DokrId, @Broj_Nal OUTPUT (RETURN 0)
-- (UnvMater.KnizenLiEDok: a-matdok refuses to change a posted document): the number of the
-- journal the document was posted to (Dokr.Broj_nal; NULL or 0 when it is not posted).
SELECT Broj_nal AS Broj_Nal FROM Dokr WHERE DokrID = @DokrId;
