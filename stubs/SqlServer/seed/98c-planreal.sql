-- Production plan against realisation (issue 22, helper 39): production phases, the phases of a
-- process, work-order phases, plans of work per operation and their realisation.

-- Production phases (a-proizfazi, BazaProizFazi): a number, a name and the flags of what a phase
-- records (E evidence / V entry / I exit; D or N for unit, article, quantity, price, lot, leader).
CREATE TABLE ProizFazi (Sifra_PFaza INT PRIMARY KEY, Ime_PFaza NVARCHAR(40), VlIzlEv NVARCHAR(1),
    DaliSifOE NVARCHAR(1), DaliSifArt NVARCHAR(1), DaliKolic NVARCHAR(1), DaliAltKolic NVARCHAR(1),
    DaliCena NVARCHAR(1), DaliLotBr NVARCHAR(1), DaliVodecki NVARCHAR(1));
CREATE VIEW lkp_ProizFazi AS SELECT Sifra_PFaza AS Sifra, Ime_PFaza AS Ime, '' AS Ime2 FROM ProizFazi;
INSERT INTO ProizFazi VALUES (91, 'Priem surovina', 'V', 'D', 'D', 'D', 'N', 'D', 'D', 'N');
INSERT INTO ProizFazi VALUES (92, 'Mesenje', 'E', 'D', 'N', 'D', 'N', 'N', 'N', 'D');
INSERT INTO ProizFazi VALUES (93, 'Pecenje', 'I', 'D', 'D', 'D', 'N', 'N', 'D', 'N');

-- The phases of a production process (a-proizprocesfazi, BazaProizProcesFazi): order, phase,
-- description, two loss phases and the process's receiving and requisition phases. Process 91
-- (bread) is stored with phases 91 and 92.
INSERT INTO ProizProces VALUES (91, 'Leb');
CREATE TABLE ProizProcesFazi (Sifra_PProces INT, RbrFaza INT, Sifra_PFaza INT, DodOpisFaza NVARCHAR(60),
    Sifra_Faza_Kalo1 INT, ImeKalo1 NVARCHAR(40), Sifra_Faza_Kalo2 INT, ImeKalo2 NVARCHAR(40),
    Sifra_PFaza_Priem INT, Sifra_PFaza_Treb INT);
INSERT INTO ProizProcesFazi VALUES (91, 1, 91, 'Brasno od magacin', NULL, '', NULL, '', 91, 92);
INSERT INTO ProizProcesFazi VALUES (91, 2, 92, 'Testo', NULL, '', NULL, '', 91, 92);
