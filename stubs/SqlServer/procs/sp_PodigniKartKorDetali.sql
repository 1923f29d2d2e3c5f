-- Stand-in for SQL Server: procedure sp_PodigniKartKorDetali @Sifra_Kor (BazaKartKor: the family
-- members and other details of a loyalty card's holder). The stand-in stores no such details, so
-- a holder has none.
SELECT NULL AS Sifra_Kor, NULL AS Tip_Detal, NULL AS Rbr_Detal, NULL AS ImeDetal, NULL AS ImeDetal2, NULL AS Pol,
       NULL AS TelMobil, NULL AS Tel2, NULL AS Datum_Rag, NULL AS BaranjeOd WHERE 0;
