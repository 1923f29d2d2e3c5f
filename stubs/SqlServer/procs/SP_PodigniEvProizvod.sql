-- Stand-in for SQL Server: procedure SP_PodigniEvProizvod @DokrId (BazaDokRabNal.PodigniEv: the
-- production records, rolls and weights, of a work order's document). The stand-in stores no
-- production records, so a document has none.
SELECT NULL AS Sifra_Art, NULL AS KontrSer, NULL AS Kolic, NULL AS Kolku_Edinici, NULL AS Tezina_Bruto,
       NULL AS Tezina_Dara, NULL AS Tezina_Neto, NULL AS Sirina_Proiz, NULL AS Dolzina_Proiz, NULL AS Precnik_Proiz,
       NULL AS Precnik_Amb, NULL AS Broj_Prekini, NULL AS Sifra_Boja, NULL AS Vreme_Pocetok, NULL AS Vreme_Kraj WHERE 0;
