-- Stand-in for SQL Server: procedure SP_PoslDevCena @Sifra_Art, @DevCena OUTPUT (RETURN 0)
-- (UnvMater.NajdiPoslUvozCena: an order composed on a-sost_narac takes it as its price): the
-- article's currency price on its latest currency calculation (DevKalk / DevStavk).
SELECT s.DevCena AS DevCena FROM DevStavk s
JOIN DevKalk k ON k.Sifra_oe = s.Sifra_oe AND k.Sifra_Dok = s.Sifra_Dok AND k.Broj_kalk = s.Broj_kalk
WHERE s.Sifra_Art = @Sifra_Art
ORDER BY k.Datum_dok DESC, k.DevKalkID DESC, s.RBr DESC LIMIT 1;
