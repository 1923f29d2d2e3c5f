-- Stand-in for SQL Server: procedure sp_ZacuvajDevStavKons (BazaKonsDok.CistoDodatnoNov, a-konsdok):
-- one item of consignment document @Sifra_Oe/@Sifra_Dok/@Broj_Kons stored in DevStavKons as the next
-- line (its quantity, packages and weights signed by the document type, its entry document for an
-- issue). The import regime (@RezimUvoz), origin (@Poteklo) and the entry's date (@Datum_Vlez) are not
-- kept: DevStavKons has no such columns.
INSERT INTO DevStavKons (Sifra_Oe, Sifra_Dok, Broj_Kons, VlIzl, Datum_Mag, Rbr, Sifra_Art, Kolic, DevCena, CenaIznos, PTar, POsn,
    DenCena, Sifra_Dok_Vlez, Broj_Kons_Vlez, Koleti, Bruto, Neto, Cena_Pak, Uces, KontrSer)
SELECT @Sifra_Oe, @Sifra_Dok, @Broj_Kons, @VlIzl, @Datum_Mag,
    (SELECT IFNULL(MAX(Rbr), 0) + 1 FROM DevStavKons WHERE Sifra_Oe = @Sifra_Oe AND Sifra_Dok = @Sifra_Dok AND Broj_Kons = @Broj_Kons),
    @Sifra_Art, @Kolic, @DevCena, @CenaIznos, @PTar, @POsn, @DenCena, @Sifra_Dok_Vlez, @Broj_Kons_Vlez, @Koleti, @Bruto, @Neto,
    @Cena_Pak, @Uces, @KontrSer;
