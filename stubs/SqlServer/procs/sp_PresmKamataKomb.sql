-- Stand-in for SQL Server: procedure sp_PresmKamataKomb @Broj_KLista, @Zgolemuvanje, @BrQualerexLista,
-- the client's details as output parameters (@Sifra_Kup .. @Telefon, @Datum_Kli): the interest of an
-- interest list (a-pecklisti, a-klpokart; IzvMater.PecKLista): each invoice's days from its due date
-- (date + term) to its payment, and its interest at the yearly rate in force on the due date (KStapki,
-- a-kstapki; or the rates kept under @BrQualerexLista, KStapki1, a-kstapki1) raised by
-- @Zgolemuvanje points.
SELECT k.Sifra_Kup AS Sifra_Kup, IFNULL(c.ImeKup, '') AS ImeKup, IFNULL(c.Adresa, '') AS Adresa, IFNULL(c.SMesto, '') AS SMesto,
    IFNULL(c.Posta, '') AS Posta, IFNULL(c.Ziro, '') AS Ziro, IFNULL(c.Banka, '') AS Banka, IFNULL(c.Danocen, '') AS Danocen,
    IFNULL(c.Telefon, '') AS Telefon, k.Datum_Kli AS Datum_Kli
FROM KListaD k LEFT JOIN Komint c ON c.Sifra_Kup = k.Sifra_Kup WHERE k.Broj = @Broj_KLista;
SELECT x.*, ROUND(x.Iznos * x.Stapka / 100 * x.Denovi / 365, 2) AS Kamata FROM (
    SELECT l.Identif_Br, date(l.Datum_Fakt) AS Datum_Fakt, l.Rok_Dosp, date(l.Datum_Fakt, '+' || l.Rok_Dosp || ' days') AS Datum_Dosp,
        date(l.Datum_Qualerex) AS Datum_Qualerex, l.Iznos,
        MAX(0, CAST(julianday(date(l.Datum_Qualerex)) - julianday(date(l.Datum_Fakt, '+' || l.Rok_Dosp || ' days')) AS INTEGER)) AS Denovi,
        IFNULL(CASE WHEN EXISTS (SELECT 1 FROM KStapki1 WHERE BrQualerexLista = @BrQualerexLista)
            THEN (SELECT s.God_Real_St FROM KStapki1 s WHERE s.BrQualerexLista = @BrQualerexLista
                AND date(s.Datum_Od) <= date(l.Datum_Fakt, '+' || l.Rok_Dosp || ' days') ORDER BY s.Datum_Od DESC LIMIT 1)
            ELSE (SELECT s.God_Real_St FROM KStapki s WHERE date(s.Datum_Od) <= date(l.Datum_Fakt, '+' || l.Rok_Dosp || ' days')
                ORDER BY s.Datum_Od DESC LIMIT 1) END, 0) + IFNULL(@Zgolemuvanje, 0) AS Stapka
    FROM KLista l WHERE l.Broj = @Broj_KLista ORDER BY l.rowid) x;
