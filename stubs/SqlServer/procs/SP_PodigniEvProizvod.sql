-- Stand-in for SQL Server: procedure SP_PodigniEvProizvod @DokrId (BazaDokRabNal.PodigniEv: the
-- production records, rolls and weights, of a work order's document; a-treb-proiz, a-priem-proiz):
-- the document's records (EvProizvod) in their order.
SELECT Sifra_Art, KontrSer, Kolic, Kolku_Edinici, Tezina_Bruto, Tezina_Dara, Tezina_Neto, Sirina_Proiz, Dolzina_Proiz,
       Precnik_Proiz, Precnik_Amb, Broj_Prekini, Sifra_Boja, Vreme_Pocetok, Vreme_Kraj
FROM EvProizvod WHERE DokrId = @DokrId ORDER BY rowid;
