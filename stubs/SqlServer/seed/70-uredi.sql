-- Seed of the devices area: the scale, labels, the OIC fiscal printer, scanner orders.
-- A workstation with the devices (WTrgP started with OZN=UREDI) gets one tile box of their
-- screens from KonfMeniUser, as an installation names its menus (SP_Podigni_KonfMeniUser @OznPC).
INSERT INTO KonfMeniUser (Grupa_Kor, OznPC, Rbr, PodMeni, Moznost) VALUES
    (NULL, 'UREDI', 1, 'KMeni1Uredi', 'a-magstavr'),
    (NULL, 'UREDI', 2, 'KMeni1Uredi', 'a-pec_labeli'),
    (NULL, 'UREDI', 3, 'KMeni1Uredi', 'a-nar-odscanpal');

-- Price changes (sp_IzvRazlCeni, the labels of a-pec_labeli and the price-change list): one row
-- an article a change document, the stock it applies to (Kolic), the old and the new price.
-- Sifra_Razl is the change's document type (902 a change of the retail price, 903, 904). Today
-- sugar 001002 went from 55 to its price 60.
CREATE TABLE RazlCeni (
    RDokID INTEGER PRIMARY KEY,
    Sifra_OE INT,
    Sifra_Razl NVARCHAR(3),
    Broj_Razl INT,
    Broj_TrgKniga INT,
    Datum_Razl DATETIME,
    Sifra_Art NVARCHAR(20) COLLATE NOCASE,
    Kolic DECIMAL(18,4),
    PocetnaCena DECIMAL(18,4),
    KrajnaCena DECIMAL(18,4)
);
INSERT INTO RazlCeni (Sifra_OE, Sifra_Razl, Broj_Razl, Broj_TrgKniga, Datum_Razl, Sifra_Art, Kolic, PocetnaCena, KrajnaCena)
VALUES (1, '902', 1, 1, date('now'), '001002', 20, 55, 60);

-- Warehouse items of a material document (a-magstavr, BazaMagStavr: sp_ZacuvajMagStavr writes one
-- row an item with its lot, SP_PodigniMagStavr_DokrID reads them back, sp_BrisiMagStavr deletes
-- them before a change writes them again). Kolic carries the document's sign.
CREATE TABLE IF NOT EXISTS MagStavr (
    MagStavrID INTEGER PRIMARY KEY,
    DokrID INT, Rbr INT, Sifra_Oe INT, VlIzl NCHAR(1), Sifra_Art NVARCHAR(20) COLLATE NOCASE,
    Kolic DECIMAL(18,4), Paketi DECIMAL(18,4), SpecOzn NVARCHAR(40), LotBr NVARCHAR(20),
    Sifra_KatStatus NVARCHAR(10), Lokacija NVARCHAR(20), Sifra_KatPak NVARCHAR(10), RokRed NVARCHAR(10),
    AltSerBr NVARCHAR(40), WHMSys NCHAR(1), Sifra_Oe_WHM INT, Sifra_Oper INT, NarID INT,
    LokacPrima NVARCHAR(20), SSCC_Oznaka NVARCHAR(40)
);

-- Scanner orders (a-nar-odscanpal, ObrDokOdScanpal): the scanner hands its records over the serial
-- line COM3 (scanpal_xp 'X': ScanRut on Port_Scanp, after the installation's c:\scanpal\wzemi.bat),
-- and each download is saved at once as an order of type 951 (scanpal_prik 'N').
UPDATE Konfig SET scanpal_xp = 'X', Port_Scanp = 3, scanpal_prik = 'N';
INSERT INTO TipNarac (Sifra_Nar, ImeNar, Naslov, Plus_Minus, VlIzl, DaliVredn, DaliKolic, DaliDev, Dozv_Neg) VALUES
    (951, 'Naracka od skener', 'NARACKA', '+', 'I', 'D', 'D', 'N', 'D');
