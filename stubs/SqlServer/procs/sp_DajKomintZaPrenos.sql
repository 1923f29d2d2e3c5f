-- Stand-in for SQL Server: procedure sp_DajKomintZaPrenos @ObjIzvor, @ObjZaPrenos. The clients to
-- send to the other site (PrefDokVoDrFirma / PrefCentrala PratiKomint): those not yet sent there.
-- A sent client keeps the site mark sp_OznPrateniKomint stored in Komint.Prenesen; a-komint clears
-- it when the client is saved again, so an empty mark is a client to send. With the other site
-- named (@ObjZaPrenos) a mark that does not hold it is sent too; a client marked by that site
-- itself (@ObjZaPrenos, taken over from there) is not sent back. @ObjIzvor, this site's own mark,
-- chooses nothing more.
SELECT Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen FROM Komint
WHERE IFNULL(Prenesen, '') = '' OR (IFNULL(@ObjZaPrenos, '') <> '' AND instr(Prenesen, @ObjZaPrenos) = 0)
ORDER BY Sifra_Kup;
