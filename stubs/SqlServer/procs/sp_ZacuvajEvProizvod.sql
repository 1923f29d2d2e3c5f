-- Stand-in for SQL Server: procedure sp_ZacuvajEvProizvod @DokrId, @Sifra_Art, @Kolic, ... (BazaDokRabNal
-- .ZacuvajEvStavki, a-treb-proiz / a-priem-proiz: a changed document's production records written
-- again): one record (EvProizvod), every parameter in its column.
INSERT INTO EvProizvod (DokrId, Sifra_Art, Kolic, Dolzina_Proiz, KontrSer, Tezina_Dara, Tezina_Bruto, Tezina_Neto, Precnik_Proiz,
    Sifra_Boja, Broj_Prekini, Vreme_Pocetok, Vreme_Kraj, Sirina_Proiz, Precnik_Amb, Kolku_Edinici)
VALUES (@DokrId, rtrim(@Sifra_Art), @Kolic, @Dolzina_Proiz, @KontrSer, @Tezina_Dara, @Tezina_Bruto, @Tezina_Neto, @Precnik_Proiz,
    @Sifra_Boja, @Broj_Prekini, @Vreme_Pocetok, @Vreme_Kraj, @Sirina_Proiz, @Precnik_Amb, @Kolku_Edinici);
