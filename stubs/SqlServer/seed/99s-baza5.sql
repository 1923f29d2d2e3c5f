-- baza5 (unit 44): rows the tests of the reached Konfig/option procedures read.
-- a-komint with Konfig dm5 D: client 004401 with two objects, deleted together.
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, ImaObj) VALUES ('004401', 'Kupuvac 44', 'Ulica 44', 'Skopje', '', '', 'D', 'D');
INSERT INTO KObj (Sifra_Kup, Sifra_Obj, ImeObj, Aktiven) VALUES ('004401', 1, 'Magacin 44', 'D'), ('004401', 2, 'Prodavnica 44', 'D');
