-- Stand-in for SQL Server: procedure sp_PodigniKPlkPromPoDokr @Sifra_OE, @Sifra_Dok, @Broj_Dok
-- (IzvFiscPrn.FiscSmetka, the payments of a sale for its fiscal receipt). The payment lines of the
-- register receipt saved with the document (Grp_Kasa its type, Departm its number), with the
-- fiscal code of each method.
SELECT p.Iznos, n.Fisc_Nacin, p.Sifra_Nac
FROM KPromet r
JOIN KPlkProm p ON p.Sifra_oe = r.Sifra_oe AND p.Grp_Kasa = r.Grp_Kasa AND p.BrKasa = r.BrKasa AND p.Broj_Ska = r.Broj_Ska
JOIN NacPlak n ON n.Sifra_Nac = p.Sifra_Nac
WHERE r.Sifra_oe = @Sifra_OE AND r.Grp_Kasa = @Sifra_Dok AND r.Departm = CAST(@Broj_Dok AS TEXT)
ORDER BY r.Broj_Ska, p.Rbr;
