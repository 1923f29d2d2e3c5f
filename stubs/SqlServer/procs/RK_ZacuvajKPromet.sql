-- Stand-in for SQL Server: procedure RK_ZacuvajKPromet @Sifra_oe, @Grp_Kasa, @BrKasa, @Sifra_Oper,
-- @Rasknizen, @Departm, @Datum_Evid, @BrSmena, @BrMasa, @Pec_Treb, @Pec_Smetka, @Tek_Naracka,
-- @Otvoren, @Broj_Ska OUTPUT (BazaPromet, a new register receipt). Stores the receipt under the
-- next number of its register and gives that number back.
INSERT INTO KPromet (Sifra_oe, Grp_Kasa, BrKasa, Broj_Ska, Sifra_Oper, Rasknizen, Departm, Datum_Evid, DatumVreme,
    BrSmena, BrMasa, Pec_Treb, Pec_Smetka, Tek_Naracka, Otvoren)
SELECT @Sifra_oe, @Grp_Kasa, @BrKasa, COALESCE(MAX(Broj_Ska), 0) + 1, @Sifra_Oper, @Rasknizen, @Departm, @Datum_Evid,
    datetime('now', 'localtime'), @BrSmena, @BrMasa, @Pec_Treb, @Pec_Smetka, @Tek_Naracka, @Otvoren
FROM KPromet WHERE Sifra_oe = @Sifra_oe AND Grp_Kasa = @Grp_Kasa AND BrKasa = @BrKasa;
SELECT MAX(Broj_Ska) AS Broj_Ska FROM KPromet WHERE Sifra_oe = @Sifra_oe AND Grp_Kasa = @Grp_Kasa AND BrKasa = @BrKasa;
