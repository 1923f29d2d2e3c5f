-- Stand-in for SQL Server: procedure sp_PecatiKartProm_ZaUpl (IzvFin.PecUplKart, the print of a card
-- holder's entry or payment from a-kartprom / a-kartupl, MaskKartProm): the entry of KartProm keyed
-- by mark, unit, holder, way of payment, date, number and kind (@FraUpl F account, U payment), with
-- the holder's name and place (KartKor) and the client's name (Komint); its Dolzi and Pobaruva set
-- the outputs @Dolzi and @Pobaruva (the amount the card prints in words).
SELECT p.Sifra_Mark, p.Sifra_Oe, o.ImeOrg, p.Sifra_Kor, k.ImeKor, k.SMesto, p.Sifra_Nac, p.Datum_Ska, p.Broj_Ska, p.FraUpl,
       p.Sifra_Kup, m.ImeKup, p.Dolzi, p.Pobaruva
FROM KartProm p LEFT JOIN KartKor k ON k.Sifra_Kor = p.Sifra_Kor LEFT JOIN Komint m ON m.Sifra_Kup = p.Sifra_Kup
LEFT JOIN OrgEd o ON o.Sifra_OE = p.Sifra_Oe
WHERE p.Sifra_Mark = @Sifra_Mark AND p.Sifra_Oe = @Sifra_Oe AND p.Sifra_Kor = @Sifra_Kor AND p.Sifra_Nac = @Sifra_Nac
  AND date(p.Datum_Ska) = date(@Datum_Ska) AND p.Broj_Ska = @Broj_Ska AND p.FraUpl = @FraUpl;
