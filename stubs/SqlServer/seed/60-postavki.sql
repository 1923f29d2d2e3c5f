-- Stand-in for SQL Server, seed part of the settings, users, inventory and service screens
-- (menu Pocetno): privileges of the database roles, the password change, price configuration,
-- stock counts and the system event log.

-- A second login, member of the role 'prodavaci'; of its own it may change its password
-- (Kor_Operacija), everything else as the operations' defaults (Operacii) and its role's
-- privileges (Privilegii) give.
INSERT INTO Korisnici (Sifra_Kor, Ime_Kor, Lozinka) VALUES (2, 'prodavac', 'prodavac');
INSERT INTO Kor_Operacija VALUES (2, 'a-password', 'D', 'D', 'D', 'D', 'D');
INSERT INTO Kor_Grupa (Sifra_Kor, Name) VALUES (2, 'public');
INSERT INTO Kor_Grupa (Sifra_Kor, Name) VALUES (2, 'prodavaci');

-- The menu operations and their default right (SP_KOR_NAJAVA writes them, a-prevz_oper;
-- sp_PodigniOperaciiSite reads them): every operation of the menus as a-prevz_oper takes them over
-- (MeniDef.DajSiteMoznosti, default MeniDef.PoDefaultDozvolenaOpcija: 'D'). a-privil writes a
-- role's row only where it differs from this default, so a right is taken away with 'N'.
CREATE TABLE Operacii (
    Operacija NVARCHAR(50) PRIMARY KEY COLLATE NOCASE,
    Opis NVARCHAR(100),
    Dozv_Def NVARCHAR(1)
);
INSERT INTO Operacii (Operacija, Opis, Dozv_Def) VALUES
    ('a-kraj', '', 'D'), ('a-edit_xml', '', 'D'), ('a-password', '', 'D'), ('a-privil', '', 'D'),
    ('a-privorgtip', '', 'D'), ('a-priv-koncept', '', 'D'), ('a-privfilt_oper', '', 'D'),
    ('a-kor_po_grupi', '', 'D'), ('a-dozvorgart', '', 'D'), ('a-konfceni', '', 'D'),
    ('a-prom_logo', '', 'D'), ('a-konfdat', '', 'D'), ('a-log', '', 'D'),
    ('a-postav-brnal', '', 'D'), ('a-sledenbrdok', '', 'D'), ('a-konfigizm', '', 'D'),
    ('a-site1sif', '', 'D'), ('a-truncatelog', '', 'D'), ('a-backupbaza', '', 'D'),
    ('a-tekopc', '', 'D'), ('a-akt-levo', '', 'D'), ('a-logoff-on', '', 'D'),
    ('a-katart', '', 'D'), ('a-komint', '', 'D'), ('a-kobjekt', '', 'D'), ('a-patnik', '', 'D'),
    ('a-tarifi', '', 'D'), ('a-grupi', '', 'D'), ('a-podgr', '', 'D'), ('a-kathier', '', 'D'),
    ('a-orged', '', 'D'), ('a-tipdok', '', 'D'), ('a-tipnal', '', 'D'), ('a-ktoan', '', 'D'),
    ('a-podel_art1', '', 'D'), ('a-podel_art2', '', 'D'), ('a-podel_art3', '', 'D'),
    ('a-podel_art4', '', 'D'), ('a-podel_art5', '', 'D'), ('a-podel_art6', '', 'D'),
    ('a-podel_art7', '', 'D'), ('a-drgpodel', '', 'D'), ('a-drgpodel1', '', 'D'),
    ('a-karakt', '', 'D'), ('a-formuladef', '', 'D'), ('a-gtipkup', '', 'D'), ('a-kdr1', '', 'D'),
    ('a-kdr2', '', 'D'), ('a-kdr3', '', 'D'), ('a-podel4', '', 'D'), ('a-podel5', '', 'D'),
    ('a-podel6', '', 'D'), ('a-podel7', '', 'D'), ('a-vidprodobj', '', 'D'),
    ('a-kanalprod', '', 'D'), ('a-gregion', '', 'D'), ('a-divizii', '', 'D'), ('a-grorg', '', 'D'),
    ('a-mark', '', 'D'), ('a-sostav', '', 'D'), ('a-kurs_lista', '', 'D'), ('a-cbroevi', '', 'D'),
    ('a-grad', '', 'D'), ('a-tip_narac', '', 'D'), ('a-nivo', '', 'D'), ('a-klas', '', 'D'),
    ('a-granal', '', 'D'), ('a-sint', '', 'D'), ('a-grnar', '', 'D'), ('a-banki', '', 'D'),
    ('a-kbanki', '', 'D'), ('a-fixtekst-n', '', 'D'), ('a-fixtekst', '', 'D'),
    ('a-ambal', '', 'D'), ('a-komart_altsif', '', 'D'), ('a-prevoznik', '', 'D'),
    ('a-katlisti', '', 'D'), ('a-grupaweb', '', 'D'), ('a-podgrweb', '', 'D'),
    ('a-pregregion', '', 'D'), ('a-pr_gr_orged', '', 'D'), ('a-pregmark', '', 'D'),
    ('a-pr_sostav', '', 'D'), ('a-matpreg_trg_kniga', '', 'D'), ('a-preg_krslista', '', 'D'),
    ('a-preg_cbroevi', '', 'D'), ('a-preg_grad', '', 'D'), ('a-preg_klas', '', 'D'),
    ('a-preg_granal', '', 'D'), ('a-preg_sint', '', 'D'), ('a-pr_nivo', '', 'D'),
    ('a-preg_grnar', '', 'D'), ('a-preg_tipnar', '', 'D'), ('a-pregl_tippercen', '', 'D'),
    ('a-pr_ambal', '', 'D'), ('a-preg_komart', '', 'D'), ('a-preg_katlisti', '', 'D'),
    ('a-pregcrrkodovi', '', 'D'), ('a-pr_gr_kup', '', 'D'), ('a-crrkodovi', '', 'D'),
    ('a-spremac', '', 'D'), ('a-pregart', '', 'D'), ('a-pregkomint', '', 'D'),
    ('a-pregobj', '', 'D'), ('a-pregpatnik', '', 'D'), ('a-pregtar', '', 'D'),
    ('a-preggr', '', 'D'), ('a-pregpgr', '', 'D'), ('a-pregkathier', '', 'D'),
    ('a-pregorg', '', 'D'), ('a-pregtipdok', '', 'D'), ('a-pregtipnal', '', 'D'),
    ('a-pregkto', '', 'D'), ('a-pod_art1', '', 'D'), ('a-pod_art2', '', 'D'),
    ('a-pod_art3', '', 'D'), ('a-pod_art4', '', 'D'), ('a-pod_art5', '', 'D'),
    ('a-pod_art6', '', 'D'), ('a-pod_art7', '', 'D'), ('a-pdrgpodel', '', 'D'),
    ('a-drg_podel1', '', 'D'), ('a-pregtipkup', '', 'D'), ('a-pod_kom1', '', 'D'),
    ('a-pod_kom2', '', 'D'), ('a-pod_kom3', '', 'D'), ('a-pod_kom4', '', 'D'),
    ('a-pod_kom5', '', 'D'), ('a-pod_kom6', '', 'D'), ('a-pod_kom7', '', 'D'),
    ('a-pregvidprod', '', 'D'), ('a-pregkanalprod', '', 'D'), ('a-matdok', '', 'D'),
    ('a-findok', '', 'D'), ('a-profak', '', 'D'), ('a-devkalk', '', 'D'), ('a-devfri', '', 'D'),
    ('a-devnar', '', 'D'), ('a-zprerab', '', 'D'), ('a-storno', '', 'D'), ('a-ispfakt', '', 'D'),
    ('a-kalk', '', 'D'), ('a-pr_dev_kalk', '', 'D'), ('a-pec_dev_fra', '', 'D'),
    ('a-pec_devprofakt', '', 'D'), ('a-naracka_scan', '', 'D'), ('a-podg_narac', '', 'D'),
    ('a-pec_rabnal', '', 'D'), ('a-odob_zadol', '', 'D'), ('a-pec_odobzadol_poart', '', 'D'),
    ('a-pec_konsdok', '', 'D'), ('a-pec_klist', '', 'D'), ('a-nalogotv', '', 'D'),
    ('a-blan_pop_lista', '', 'D'), ('a-popis', '', 'D'), ('a-lpopis', '', 'D'),
    ('a-rpopis', '', 'D'), ('a-zpopis', '', 'D'), ('a-opopis', '', 'D'), ('a-genpop', '', 'D'),
    ('a-od-scanpal', '', 'D'), ('a-preg_popisi', '', 'D'), ('a-lista_popis', '', 'D'),
    ('a-art_popis', '', 'D'), ('a-kusok_visok_popis', '', 'D'), ('a-zaliha_popis', '', 'D'),
    ('a-manjak_poceni', '', 'D'), ('a-art_vo_popis', '', 'D'), ('a-spor_popisi', '', 'D'),
    ('a-knigatrg', '', 'D'), ('a-komp_sost', '', 'D'), ('a-komp_pec', '', 'D'),
    ('a-komp_anal', '', 'D'), ('a-vnes_finrazl', '', 'D'), ('a-upr_kart', '', 'D'),
    ('a-upr-grupa', '', 'D'), ('a-pregl_finrazl', '', 'D'), ('a-anal_finrazl', '', 'D'),
    ('a-pocnabceni', '', 'D'), ('a-pregpoc_nabC', '', 'D'), ('a-obr-kniz-razl-fin', '', 'D'),
    ('a-kasa', '', 'D'), ('a-blag_izv', '', 'D'), ('a-anal_kasovi', '', 'D'),
    ('a-zb_kaspregl', '', 'D'), ('a-kasa_primi', '', 'D'), ('a-zatvnal', '', 'D'),
    ('a-rabfisc', '', 'D'), ('a-devkasa', '', 'D'), ('a-knzblag', '', 'D'),
    ('a-prov_knz_nal_blag', '', 'D'), ('a-kartart', '', 'D'), ('a-tekzal', '', 'D'),
    ('a-optzal_oe', '', 'D'), ('a-optzal_oe_oe', '', 'D'), ('a-zal_mmo', '', 'D'),
    ('a-mmo-1', '', 'D'), ('a-pregoptzal_oe', '', 'D'), ('a-zal_ponar', '', 'D'),
    ('a-promart', '', 'D'), ('a-analmatdok', '', 'D'), ('a-AMD-brz', '', 'D'),
    ('a-listarabat', '', 'D'), ('a-anal_naracki', '', 'D'), ('a-anal_rabnal', '', 'D'),
    ('a-anal_devkalk', '', 'D'), ('a-anal_devfakt', '', 'D'), ('a-sostart', '', 'D'),
    ('a-izv_prom_ceni', '', 'D'), ('a-promtar', '', 'D'), ('a-odjava', '', 'D'),
    ('a-cenovnik', '', 'D'), ('a-det_preg_matdok', '', 'D'), ('a-trg_kniga', '', 'D'),
    ('a-trg_kniga_disk', '', 'D'), ('a-anal_knigatrg', '', 'D'), ('a-aktivnosti', '', 'D'),
    ('a-ORC_podok', '', 'D'), ('a-prom_fix_ceni', '', 'D'), ('a-sumpregl_podok', '', 'D'),
    ('a-AMD_vreme', '', 'D'), ('a-kartkup', '', 'D'), ('a-kartdob', '', 'D'),
    ('a-kart_orged', '', 'D'), ('a-specifkup', '', 'D'), ('a-specifdob', '', 'D'),
    ('a-speckom_zanaplata', '', 'D'), ('a-napl', '', 'D'), ('a-speckta', '', 'D'),
    ('a-analfindok', '', 'D'), ('a-kup', '', 'D'), ('a-dob', '', 'D'), ('a-nepl_fakt', '', 'D'),
    ('a-knfakt', '', 'D'), ('a-dfi', '', 'D'), ('a-ocek_realiz', '', 'D'),
    ('a-komp_anfin_gk', '', 'D'), ('a-spor_matfin', '', 'D'), ('a-krsvaznost', '', 'D'),
    ('a-anal_komp', '', 'D'), ('a-pregmatnal', '', 'D'), ('a-nalog', '', 'D'),
    ('a-specmatnal', '', 'D'), ('a-specnal', '', 'D'), ('a-neazur_dok', '', 'D'),
    ('a-prombrnal', '', 'D'), ('a-smenibrnal', '', 'D'), ('a-azurdok', '', 'D'),
    ('a-promcen', '', 'D'), ('a-promcenaproc', '', 'D'), ('a-promcenagrid', '', 'D'),
    ('a-otvkniz', '', 'D'), ('a-promkniz', '', 'D'), ('a-raskn', '', 'D'), ('a-export', '', 'D'),
    ('a-vnes_cenpokomint', '', 'D'), ('a-preg_cenpokomint', '', 'D'),
    ('a-spec_cenpokomint', '', 'D'), ('a-finzatv', '', 'D'), ('a-finotv', '', 'D'),
    ('a-kursnirazl', '', 'D'), ('a-toplistavred', '', 'D'), ('a-toplistakup', '', 'D'),
    ('a-toprealiz', '', 'D'), ('a-vkrs_pokom', '', 'D'), ('a-prodart_komint', '', 'D'),
    ('a-vkrs_poart', '', 'D'), ('a-toplistaopt', '', 'D'), ('a-toplistaorg', '', 'D'),
    ('a-prod_pokup_pomes', '', 'D'), ('a-prodsovrat', '', 'D'), ('a-razlceni', '', 'D'),
    ('a-nulaprod', '', 'D'), ('a-prod_po_dob', '', 'D'), ('a-brand_pomes', '', 'D'),
    ('a-top_pod2', '', 'D'), ('a-prod_obj_pomes', '', 'D'), ('a-prodnapl_komint', '', 'D'),
    ('a-prod_ponabC', '', 'D'), ('a-analfindok_naplata', '', 'D'), ('a-kumul_prod', '', 'D'),
    ('a-marza_devkalk', '', 'D'), ('a-pec_labeli', '', 'D'), ('a-pec_lab_prdok', '', 'D'),
    ('a-pec_lab_tekzal', '', 'D'), ('a-pec_lab_ponar', '', 'D'), ('a-etik_komint', '', 'D'),
    ('a-virman', '', 'D'), ('a-konscanpal', '', 'D'), ('a-nar-odscanpal', '', 'D'),
    ('a-matkonobj', '', 'D'), ('a-barajdok', '', 'D'), ('a-art_promlok', '', 'D'),
    ('a-pomos', '', 'D'), ('a-about', '', 'D');
-- Rights of a role per operation (a-privil). Gener_Moze 'D' all, 'N' none, '' the four flags.
CREATE TABLE Privilegii (
    Sifra_GrKor NVARCHAR(128) NOT NULL COLLATE NOCASE,
    Operacija NVARCHAR(50) NOT NULL COLLATE NOCASE,
    Gener_Moze NVARCHAR(1), Vnes NVARCHAR(1), Izmena NVARCHAR(1), Brisenje NVARCHAR(1), Pregled NVARCHAR(1)
);

-- sp_password: inserting here refuses the change (SQLite raises errors only in triggers).
CREATE TABLE sp_password_Odbieno (Login NVARCHAR(128));
CREATE TRIGGER sp_password_Odbieno_Greska BEFORE INSERT ON sp_password_Odbieno
BEGIN SELECT RAISE(ABORT, 'Old (current) password incorrect for user. The password was not changed.'); END;

-- Which prices a document type / unit / receiving unit may use and change (a-konfceni).
CREATE TABLE KonfCeni (
    sifra_dok INT, sifra_oe INT, sifra_prim INT,
    dalimoze NVARCHAR(1), kojacena NVARCHAR(10), kojacenam NVARCHAR(10), vlezicena NVARCHAR(1), vlezicena1 NVARCHAR(1)
);

-- Stock-count headers (a-popis): the columns BazaPopis reads and writes.
ALTER TABLE Popis ADD COLUMN Opis NVARCHAR(100);
ALTER TABLE Popis ADD COLUMN Celosen NVARCHAR(1);
ALTER TABLE Popis ADD COLUMN Zatvoren NVARCHAR(1);
ALTER TABLE Popis ADD COLUMN Izmenet NVARCHAR(1);
ALTER TABLE Popis ADD COLUMN Sifra_dokK INT;
ALTER TABLE Popis ADD COLUMN Sifra_dokV INT;
ALTER TABLE Popis ADD COLUMN Broj_dok_k INT;
ALTER TABLE Popis ADD COLUMN Broj_dok_v INT;
ALTER TABLE Popis ADD COLUMN Sifra_Kup NVARCHAR(10);
-- Count sheets (a-lpopis, a-genpop): counted quantity per article, sheet Broj of count IDPopis.
CREATE TABLE LPopis (
    IDPopis INT NOT NULL, Broj INT NOT NULL, Rbr INT, Sifra_art NVARCHAR(20) COLLATE NOCASE, Popis DECIMAL(18,4),
    KontrSer NVARCHAR(30), Sifra_Boja NVARCHAR(10), Sifra_Velic NVARCHAR(10), TipUred NVARCHAR(1)
);

-- System event log (a-log): events the server's jobs and SP_ZacuvajLog store.
ALTER TABLE OpstLog ADD COLUMN Korisnik NVARCHAR(50);
ALTER TABLE OpstLog ADD COLUMN Koga DATETIME;
ALTER TABLE OpstLog ADD COLUMN Izvor NVARCHAR(50);
ALTER TABLE OpstLog ADD COLUMN Tekst NVARCHAR(500);
ALTER TABLE OpstLog ADD COLUMN Kod NVARCHAR(20);
ALTER TABLE OpstLog ADD COLUMN Tip NVARCHAR(10);
-- Three events of today (the screen shows the current year up to today).
INSERT INTO OpstLog VALUES ('Prenos', 'operator', datetime('now', 'localtime', 'start of day', '+8 hours'), 'PrefDok', 'Preneseni 12 dokumenti', '0', 'INFO');
INSERT INTO OpstLog VALUES ('Prenos', 'operator', datetime('now', 'localtime', 'start of day', '+8 hours', '+90 seconds'), 'PrefDok', 'Centralata ne odgovara', '17', 'ERR');
INSERT INTO OpstLog VALUES ('Backup', 'operator', datetime('now', 'localtime', 'start of day', '+7 hours'), 'BackupBaza', 'Snimena bazata', '0', 'INFO');

-- Two stock counts of unit 1: one with a counted sheet (sheet 1, two articles), and one still
-- without sheets, which a-genpop fills from the stock.
INSERT INTO Popis (IDPopis, Sifra_Oe, Datum, Opis, Celosen, Zatvoren, Izmenet, Broj_dok_k, Broj_dok_v)
VALUES (1, 1, '2026-11-30', 'Popis na krajot na mesecot', 'D', 'N', 'N', 0, 0),
       (2, 1, '2026-12-10', 'Vonreden popis', 'D', 'N', 'N', 0, 0);
INSERT INTO LPopis (IDPopis, Broj, Rbr, Sifra_art, Popis) VALUES (1, 1, 1, '001001', 118), (1, 1, 2, '001002', 40);

-- Document counters (BrDok): the last number per unit and document type, kept up as documents
-- (Dokr, ANFINDOK) are stored; a-sledenbrdok sets one, sp_PodigniBrDok proposes the next.
CREATE TABLE BrDok (Sifra_OE INT NOT NULL, Sifra_Dok INT NOT NULL, Broj_Dok INT, PRIMARY KEY (Sifra_OE, Sifra_Dok));
INSERT INTO BrDok SELECT Oe, Dok, MAX(Br) FROM (SELECT Sifra_oe AS Oe, Sifra_dok AS Dok, Broj_dok AS Br FROM Dokr
    UNION ALL SELECT Sifra_OE, Sifra_Dok, Broj_Dok FROM ANFINDOK) GROUP BY Oe, Dok;
CREATE TRIGGER BrDok_Dokr AFTER INSERT ON Dokr BEGIN
    INSERT OR IGNORE INTO BrDok VALUES (NEW.Sifra_oe, NEW.Sifra_dok, 0);
    UPDATE BrDok SET Broj_Dok = NEW.Broj_dok WHERE Sifra_OE = NEW.Sifra_oe AND Sifra_Dok = NEW.Sifra_dok AND IFNULL(Broj_Dok, 0) < NEW.Broj_dok;
END;
CREATE TRIGGER BrDok_ANFINDOK AFTER INSERT ON ANFINDOK BEGIN
    INSERT OR IGNORE INTO BrDok VALUES (NEW.Sifra_OE, NEW.Sifra_Dok, 0);
    UPDATE BrDok SET Broj_Dok = NEW.Broj_Dok WHERE Sifra_OE = NEW.Sifra_OE AND Sifra_Dok = NEW.Sifra_Dok AND IFNULL(Broj_Dok, 0) < NEW.Broj_Dok;
END;
-- The surplus document 992/1 of unit 1's count of last year, not yet posted, and its financial
-- document, posted in journal 10/5 (a-postav-brnal copies the journal number to the goods
-- document). Dated before the other areas' documents, so their analyses of this year leave it out.
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Datum_dok, Opis, DanDokCena, Pec_Fisc)
VALUES (1, 992, 1, 'V', '2', '2025-12-31', 'Visok po popis', 'N', 0);
INSERT INTO ANFINDOK (Sifra_OE, Sifra_Dok, Broj_Dok, Sifra_Nal, Broj_Nal, Datum_Nal, Sifra_Za, Datum_Dok, Opis)
VALUES (1, 992, 1, 10, 5, '2025-12-31', '2', '2025-12-31', 'Visok po popis');

-- Privilege concepts (a-priv-koncept) are kept per role as well.
ALTER TABLE PrivKoncept ADD COLUMN Sifra_GrKor NVARCHAR(128) COLLATE NOCASE;
ALTER TABLE PrivKoncept ADD COLUMN GrOrgF12Art;
-- Filter privileges of a user (a-privfilt_oper) by type, subtype and menu option; the types the
-- program knows (PrivKor.TipoviPrivil) and the logins to give them to.
ALTER TABLE Priv_User ADD COLUMN PodTipPrivil NVARCHAR(20);
ALTER TABLE Priv_User ADD COLUMN OpcMeni NVARCHAR(30);
CREATE VIEW lkp_PrivFiltTipPrivil AS SELECT 'MeniSistem' AS Sifra, 'Meni na sistemot' AS Ime, '' AS Ime2;
CREATE VIEW lkp_DBUSERS AS SELECT Ime_Kor AS Sifra, Ime_Kor AS Ime, '' AS Ime2 FROM Korisnici;

-- Limits of entering documents (a-konfdat, sp_ZacuvajKonfDat): one row. Once sp_Kreiraj_Constraints
-- has put them in force (Ogranicuva 'D'), a goods document dated up to the closing date is refused.
CREATE TABLE KonfDat (Delov_God INT, Zatvoreno_Do DATETIME, Idni_Denovi_Nal INT, Idni_Denovi_Dok INT,
    Idni_Denovi_Nar INT, MestoIsporaka NVARCHAR(100), Ogranicuva NVARCHAR(1));
CREATE TRIGGER KonfDat_Dokr BEFORE INSERT ON Dokr
WHEN EXISTS (SELECT 1 FROM KonfDat WHERE Ogranicuva = 'D' AND date(NEW.Datum_dok) <= date(Zatvoreno_Do))
BEGIN SELECT RAISE(ABORT, 'The INSERT statement conflicted with the CHECK constraint "CK_Dokr_Zatvoreno_Do".'); END;

-- Articles a group of units may work with (a-dozvorgart), by the kind Konfig tip_dozvorgart names:
-- groups (GR), subgroups (PODG), a division (DR1-DR5, Tuga_Sini) or code ranges (SIF).
CREATE TABLE DozvOrgArt (Sif_GrOrg NVARCHAR(6) COLLATE NOCASE, Sifra_Gr NVARCHAR(10), Sifra_Podg NVARCHAR(10),
    Tuga_Sini NVARCHAR(10), Sifra_Od NVARCHAR(20), Sifra_Do NVARCHAR(20));
-- Journal 10/5, where the count's surplus document is posted (a-prombrnal may make it the current one).
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (10, 5, '2025-12-31');
-- ObrPromBrNal sets BrNal.Datum_Nal from text 'MM/dd/yyyy' (Konv.VoSqlDat), which SQL Server turns
-- into a date as it stores it; so here.
CREATE TRIGGER BrNal_Datum AFTER UPDATE OF Datum_Nal ON BrNal WHEN NEW.Datum_Nal LIKE '__/__/____'
BEGIN UPDATE BrNal SET Datum_Nal = substr(NEW.Datum_Nal, 7, 4) || '-' || substr(NEW.Datum_Nal, 1, 2) || '-' || substr(NEW.Datum_Nal, 4, 2) WHERE Sifra_Nal = NEW.Sifra_Nal; END;
-- Whether a goods document went into a recapitulation journal; reopening its posting
-- (a-otvkniz) clears it with the journal number.
ALTER TABLE Dokr ADD COLUMN VoRekap NVARCHAR(1);

-- Changes of an article's location (a-art_promlok, sp_PreglKatLokProm): old and new location, when,
-- on which document or why, and the partner of that document.
CREATE TABLE KatLokProm (Sifra_Art NVARCHAR(20) COLLATE NOCASE, Stara_Lok NVARCHAR(20), Nova_Lok NVARCHAR(20),
    Datum DATETIME, Opis_Dok NVARCHAR(50), Sifra_Kup NVARCHAR(10));
INSERT INTO KatLokProm VALUES ('001001', '', 'A-01', '2026-03-02', 'priem 10/1', '000001'),
    ('001001', 'A-01', 'B-02', '2026-11-20', 'promena', NULL),
    ('002001', 'A-01', 'B-02', '2026-11-21', 'promena', NULL);

-- Letterhead and print layout per form type, unit and document type (a-prom_logo; 0 = any): the
-- columns BazaIzmLogo writes and reads besides those of the forms' print settings.
ALTER TABLE Logo ADD COLUMN TipObr; ALTER TABLE Logo ADD COLUMN Sifra_OE INT;
ALTER TABLE Logo ADD COLUMN Sifra_Dok INT; ALTER TABLE Logo ADD COLUMN ImeFile;
ALTER TABLE Logo ADD COLUMN SirinaLogo; ALTER TABLE Logo ADD COLUMN VisinaLogo;
ALTER TABLE Logo ADD COLUMN LeftLogo; ALTER TABLE Logo ADD COLUMN TopLogo;
ALTER TABLE Logo ADD COLUMN Telefon; ALTER TABLE Logo ADD COLUMN ImePret; ALTER TABLE Logo ADD COLUMN Banka;
ALTER TABLE Logo ADD COLUMN Mesto; ALTER TABLE Logo ADD COLUMN Adresa; ALTER TABLE Logo ADD COLUMN Ziro;
ALTER TABLE Logo ADD COLUMN DDVBroj; ALTER TABLE Logo ADD COLUMN EMail; ALTER TABLE Logo ADD COLUMN LeftOff;
ALTER TABLE Logo ADD COLUMN TextDolu1; ALTER TABLE Logo ADD COLUMN TextDolu2;
ALTER TABLE Logo ADD COLUMN TextDolu3; ALTER TABLE Logo ADD COLUMN SpecFormaTekst;
ALTER TABLE Logo ADD COLUMN TextDolu4; ALTER TABLE Logo ADD COLUMN TextDolu5;
ALTER TABLE Logo ADD COLUMN TextDolu6; ALTER TABLE Logo ADD COLUMN TextDolu7;
ALTER TABLE Logo ADD COLUMN FontI_ImePret; ALTER TABLE Logo ADD COLUMN FontSi_ImePret;
ALTER TABLE Logo ADD COLUMN FontSt_ImePret; ALTER TABLE Logo ADD COLUMN FontI_Nsl;
ALTER TABLE Logo ADD COLUMN FontSi_Nsl; ALTER TABLE Logo ADD COLUMN FontSt_Nsl;
ALTER TABLE Logo ADD COLUMN FontI_EMail; ALTER TABLE Logo ADD COLUMN FontSi_EMail;
ALTER TABLE Logo ADD COLUMN FontSt_EMail; ALTER TABLE Logo ADD COLUMN FontI_Komint;
ALTER TABLE Logo ADD COLUMN FontSi_Komint; ALTER TABLE Logo ADD COLUMN FontSt_Komint;
ALTER TABLE Logo ADD COLUMN TopKomint; ALTER TABLE Logo ADD COLUMN LeftKomint;
ALTER TABLE Logo ADD COLUMN SirinaKomint; ALTER TABLE Logo ADD COLUMN VisinaKomint;
ALTER TABLE Logo ADD COLUMN FontI_SlTekst; ALTER TABLE Logo ADD COLUMN FontSi_SlTekst;
ALTER TABLE Logo ADD COLUMN FontSt_SlTekst; ALTER TABLE Logo ADD COLUMN TopSlTekst;
ALTER TABLE Logo ADD COLUMN LeftSlTekst; ALTER TABLE Logo ADD COLUMN SirinaSlTekst;
ALTER TABLE Logo ADD COLUMN VisinaSlTekst; ALTER TABLE Logo ADD COLUMN FontI_Dospeva;
ALTER TABLE Logo ADD COLUMN FontSi_Dospeva; ALTER TABLE Logo ADD COLUMN FontSt_Dospeva;
ALTER TABLE Logo ADD COLUMN FontI_Dolu1; ALTER TABLE Logo ADD COLUMN FontSi_Dolu1;
ALTER TABLE Logo ADD COLUMN FontSt_Dolu1; ALTER TABLE Logo ADD COLUMN FontI_Dolu2;
ALTER TABLE Logo ADD COLUMN FontSi_Dolu2; ALTER TABLE Logo ADD COLUMN FontSt_Dolu2;
ALTER TABLE Logo ADD COLUMN LeftDolu4; ALTER TABLE Logo ADD COLUMN TopDolu4;
ALTER TABLE Logo ADD COLUMN LeftDolu5; ALTER TABLE Logo ADD COLUMN TopDolu5;
ALTER TABLE Logo ADD COLUMN LeftDolu6; ALTER TABLE Logo ADD COLUMN TopDolu6;
ALTER TABLE Logo ADD COLUMN LeftDolu7; ALTER TABLE Logo ADD COLUMN TopDolu7;
ALTER TABLE Logo ADD COLUMN PatnikDaNe; ALTER TABLE Logo ADD COLUMN PrikBarKod;
ALTER TABLE Logo ADD COLUMN VisMemoGore; ALTER TABLE Logo ADD COLUMN VisMemoDolu;
ALTER TABLE Logo ADD COLUMN LeftDopTxt; ALTER TABLE Logo ADD COLUMN TopDopTxt;
ALTER TABLE Logo ADD COLUMN Podr; ALTER TABLE Logo ADD COLUMN PrikAltImeKup;
ALTER TABLE Logo ADD COLUMN PaperSize;

-- The posting of documents (a-azurdok) takes the VAT rates in force today by their period.
ALTER TABLE DDVStapki ADD COLUMN Datum_Od DATETIME; ALTER TABLE DDVStapki ADD COLUMN Datum_Do DATETIME;
UPDATE DDVStapki SET Datum_Od = Od_Datum, Datum_Do = '9999-12-31';
-- A goods receipt of unit 2 from a supplier not yet posted (a-azurdok posts it into the current
-- journal of its type and makes its financial document on the supplier account 2200); dated last
-- year like the count's documents, so the analyses of this year leave it out.
UPDATE TipDok SET KoeKto = '2200' WHERE Sifra_dok = 20;
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok)
VALUES (2, 20, 2, 'V', '2', '000002', '2025-12-20', 'Priem od dobavuvac', 'N', 1180, 180, 15);

-- Automatic accounting (Konfig daliavtkont D, a-azurdok): the rules of a document group (TipDok
-- Sif_GrDok) for a group of units (GrOrg/SGrOrg), optionally by receiving group: each rule posts
-- one amount of the document (KojIznos, as a-avtkont stores it: the code typed in its grid and the
-- amount's text, '0 dok-netobezddv', '2 dok-ddv', '9 fin-iznos'; booking matches the text's end) on
-- an account, debit (DP D) or credit (P), into journal
-- type Sifra_Nal; whether the account is a client's (DaliKupuv), per unit (DaliOrg) or by division
-- is the account's own (Anal). The receipts (20) of group KNIZ (unit 2): goods 6600 and input VAT
-- 1300 owed, the supplier's account of the document (Kto_OdDok D) credited with its total.
CREATE TABLE AvtKont (Sif_GrOrg NVARCHAR(6) COLLATE NOCASE, Sif_GrDok NVARCHAR(10) COLLATE NOCASE,
    Sif_GrOrg_Prima NVARCHAR(6) COLLATE NOCASE, Rbr INT, Sifra_Nal INT, Kto_Anal NVARCHAR(10), DP NCHAR(1),
    Kumul NCHAR(1) DEFAULT 'N', FillRazl NCHAR(1) DEFAULT 'N', POsn DECIMAL(9,2) DEFAULT 0, KojIznos NVARCHAR(30),
    Plus_Minus NCHAR(1) DEFAULT '+', OrgEd_OdPrima NCHAR(1) DEFAULT 'N', Kto_OdDok NCHAR(1) DEFAULT 'N', Knizi_VoOE NVARCHAR(10),
    Po_Art_Kto NCHAR(1) DEFAULT 'N');
-- Accounts of articles mapped to posting accounts per rule account (none).
CREATE TABLE AvtKontArtMap (Kto_Anal_OdAvtKont NVARCHAR(10), Kto_Anal_Art NVARCHAR(10), Kto_Anal_Kniz NVARCHAR(10));
CREATE TABLE IF NOT EXISTS SGrOrg (Sif_GrOrg NVARCHAR(6) COLLATE NOCASE, Sifra_OE INT);
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('KNIZ', 'Knizenje magacin', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('KNIZ', 2);
UPDATE TipDok SET Sif_GrDok = 'PRIEM' WHERE Sifra_dok = 20;
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('1300', 'DDV vo vleznite fakturi', '130'), ('6600', 'Stoki vo magacin', '660');
INSERT INTO AvtKont (Sif_GrOrg, Sif_GrDok, Rbr, Sifra_Nal, Kto_Anal, DP, KojIznos, Kto_OdDok) VALUES
    ('KNIZ', 'PRIEM', 1, 10, '6600', 'D', '0 dok-netobezddv', 'N'),
    ('KNIZ', 'PRIEM', 2, 10, '1300', 'D', '2 dok-ddv', 'N'),
    ('KNIZ', 'PRIEM', 3, 10, '2200', 'P', '9 fin-iznos', 'D');
-- Receipt 20/3 of unit 2: 10 pieces at 100 without VAT, 18% (1000 + 180).
INSERT INTO Dokr (Sifra_oe, Sifra_dok, Broj_dok, VlIzl, Sifra_Za, Sifra_Kup, Kto, Datum_dok, Opis, DanDokCena, Toc200, Danok1, Rok)
VALUES (2, 20, 3, 'V', '2', '000002', '2200', '2025-12-21', 'Priem so avt. kontiranje', 'N', 1180, 180, 15);
INSERT INTO Stavr (DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, RBr, Datum_Dok, Sifra_Art, VlIzl, Kolic, Cena, DokCena, MagCena, NabCena, POsn, DanDokCena, DanMagCena)
SELECT DokrID, 2, '20', 3, 1, '2025-12-21', '001001', 'V', 10, 100, 100, 100, 100, 18, 'N', 'N' FROM Dokr WHERE Sifra_oe = 2 AND Sifra_dok = 20 AND Broj_dok = 3;
