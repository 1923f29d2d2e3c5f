-- Stand-in for SQL Server: procedure sp_SpecIOS (IzvFin.SpecOtvSta: the open items of buyers a-kup,
-- @Sifra_Za 1, and suppliers a-dob, 2): each client's documents (view KomintDok) not yet paid in
-- full, with what is paid, what is open and the days past due, by document type, document, due
-- and posting date, client code and name range, unit, accounts (@KoiKta) and external number; by
-- client, then by due date (@Podred ending in V) or document date. A material document's account is
-- its own (Dokr.Kto), else its type's (TipDok.KoeKto, the first code given); one with neither is
-- kept under every account. The open amount's two sides (cdolzi, cpobar) and the payment-order
-- marks the grid fills (iznplak, ok; IzvPreglOpst.GridSredi, IzvPreglFin.VnesiVirmani) come last.
SELECT Sifra_Kup AS sifra_kup, ImeKup AS imekup, Sifra_OE AS sifra_oe, Sifra_Dok AS sifra_dok, ImeDok AS imedok,
       Broj_Dok AS broj_dok, BrojDok AS brojdok, Datum_Dok AS datum_dok, Datum_Dosp AS datum_dosp, Kto AS kto,
       Dolzi AS dolzi, Pobaruva AS pobaruva, Plateno_Dolzi + Plateno_Pobar AS plateno,
       Dolzi - Plateno_Dolzi - (Pobaruva - Plateno_Pobar) AS otvoreno,
       CAST(julianday('now', 'localtime', 'start of day') - julianday(Datum_Dosp) AS INTEGER) AS denovi,
       Dolzi - Plateno_Dolzi AS cdolzi, Pobaruva - Plateno_Pobar AS cpobar, 0.0 AS iznplak, '' AS ok
FROM KomintDok
WHERE Dolzi - Plateno_Dolzi - (Pobaruva - Plateno_Pobar) <> 0
  AND (@Sifra_Za IS NULL OR Sifra_Za = CAST(@Sifra_Za AS TEXT)) AND (@Sifra_Dok IS NULL OR Sifra_Dok = CAST(@Sifra_Dok AS INTEGER))
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Dosp_Od IS NULL OR Datum_Dosp >= date(@Datum_Dosp_Od)) AND (@Datum_Dosp_Do IS NULL OR Datum_Dosp <= date(@Datum_Dosp_Do))
  AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
  AND (@Sifra_Kup_Od IS NULL OR Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR Sifra_Kup <= @Sifra_Kup_Do)
  AND (@Ime_Kup_Od IS NULL OR ImeKup >= @Ime_Kup_Od) AND (@Ime_Kup_Do IS NULL OR ImeKup <= @Ime_Kup_Do)
  AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@KoiKta IS NULL OR ',' || replace(replace(@KoiKta, '''', ''), ' ', '') || ',' LIKE '%,' || CASE WHEN Izvor = 'M' AND Kto = ''
       THEN (SELECT rtrim(substr(t.KoeKto || ' ', 1, instr(t.KoeKto || ' ', ' ') - 1)) FROM TipDok t WHERE t.Sifra_dok = KomintDok.Sifra_Dok)
       ELSE Kto END || ',%'
       OR (Izvor = 'M' AND Kto = '' AND IFNULL((SELECT t.KoeKto FROM TipDok t WHERE t.Sifra_dok = KomintDok.Sifra_Dok), '') = ''))
  AND (@Sifra_Pat IS NULL OR Sifra_Pat = @Sifra_Pat)
  AND (COALESCE(@BrojDok, '') = '' OR BrojDok = @BrojDok)
ORDER BY Sifra_Kup, CASE WHEN @Podred LIKE '%V' THEN Datum_Dosp ELSE Datum_Dok END, Izvor, DokID;
