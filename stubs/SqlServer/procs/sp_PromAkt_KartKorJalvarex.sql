-- Stand-in for SQL Server: procedure sp_PromAkt_KartKorJalvarex @Sifra_Kor_Od, @Sifra_Kor_Do,
-- @Aktiven (ObrPromKartKorJalvarex, a-prom_kartkor_jalvarex): makes the cards of the code range
-- active (D) or not (N) and answers in @KolkuZapisi how many it changed.
UPDATE KartKor SET Aktiven = @Aktiven WHERE Sifra_Kor BETWEEN @Sifra_Kor_Od AND @Sifra_Kor_Do;
SELECT changes() AS KolkuZapisi;
