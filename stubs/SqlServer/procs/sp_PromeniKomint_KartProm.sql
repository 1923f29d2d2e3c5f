-- Stand-in for SQL Server: procedure sp_PromeniKomint_KartProm @Sifra_Kor, @Sifra_Kup_Star,
-- @Sifra_Kup_Nov, @Datum_Od, @Datum_Do, @FraUpl (a-promkomintska_grupno, ObrPromKorNaSka): the card
-- holders' entries of the period (of one holder and old client where given; F accounts, U payments,
-- S both) move to the new client.
UPDATE KartProm SET Sifra_Kup = @Sifra_Kup_Nov
WHERE (@Sifra_Kor IS NULL OR Sifra_Kor = @Sifra_Kor) AND (@Sifra_Kup_Star IS NULL OR Sifra_Kup = @Sifra_Kup_Star)
    AND date(Datum_Ska) BETWEEN date(@Datum_Od) AND date(@Datum_Do) AND (@FraUpl = 'S' OR FraUpl = @FraUpl);
