-- Stand-in for SQL Server: procedure sp_PodigniKasStavSoDokrID (a document's fiscal print with Konfig
-- FiscPecPlakVnesi 'D', SrvFin.MarkPlatenaSmetka; a-zb-mark-prev's payments with Konfig
-- VnesiUplPriTovListi, ObrZbMarkPrev.PostoiKasaPrimi): the cash book items (KasStav) tied to document
-- @DokrID, their cash journal (Sifra_Nal) first, in the order they were entered.
SELECT * FROM KasStav WHERE DokrId = @DokrID ORDER BY KStaID;
