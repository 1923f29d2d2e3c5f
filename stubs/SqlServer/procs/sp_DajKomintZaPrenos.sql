-- Stand-in for SQL Server: procedure sp_DajKomintZaPrenos @ObjIzvor, @ObjZaPrenos. The clients to
-- send to the other site: the stand-in keeps no transfer marks, so every client.
SELECT Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen FROM Komint ORDER BY Sifra_Kup;
