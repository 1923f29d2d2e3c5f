-- Stand-in for SQL Server: procedure sp_ZacuvajRabPoOperStavReal, one row of realised work
-- (a-rab-oper-real2, BazaRabPoOperReal.DodatnoNov).
INSERT INTO RabPoOperStavReal (Sifra_OE, Broj_Dok, RbrPozicReal, Sifra_TrosM, Sifra_Div, Sif_Oper, Sif_PodOper, Datum_Realiz, Sifra_Rab,
    Sifra_Mas, Sifra_Mas_Prikl, RabCasovi, IzvrsenaKolicina, NormiranaKolicina, EdCena, Uslovi)
VALUES (@Sifra_OE, @Broj_Dok, @RbrPozicReal, @Sifra_TrosM, @Sifra_Div, @Sif_Oper, @Sif_PodOper, date(@Datum_Realiz) || ' 00:00:00', @Sifra_Rab,
    @Sifra_Mas, @Sifra_Mas_Prikl, @RabCasovi, @IzvrsenaKolicina, @NormiranaKolicina, @EdCena, @Uslovi);
