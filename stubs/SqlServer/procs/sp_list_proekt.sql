-- Stand-in for SQL Server: procedure sp_list_proekt (a-proekt, the Pregled button: IzvEdnost.PregProekt):
-- every project (Proekt) with its name.
SELECT Broj_Proekt, ImeProekt FROM Proekt ORDER BY Broj_Proekt;
