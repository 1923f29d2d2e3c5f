-- Stand-in for SQL Server: procedure sp_ZacuvajStaNaracReal @NarId, @Sifra_Art, @DokrId, @Kolic,
-- @Kolic_BO, @Sifra_Nar, @Datum_Real, @Opis_Real, @Ozn_Real (BazaDokr.ZacuvajStaNaracReal, a-matdok
-- with Konfig az_stanaracreal D: a saved document's items taken over from an order): the item
-- realises that much of the order's article (StaNaracReal), and the order's marks follow: the
-- item's realised quantity (Realiz_Kolic) and Realiziran (D all of it, P part, N none), the
-- order's Realiziran (D all its items, P some, N none).
-- @NarIDOtkaz: sent only by BazaNaracki for ObrOtkaziNar (an order's cancellation), which no menu code opens.
INSERT INTO StaNaracReal (NarId, Sifra_Art, DokrId, Kolic, Kolic_BO, Sifra_Nar, Datum_Real, Opis_Real, Ozn_Real)
VALUES (@NarId, rtrim(@Sifra_Art), @DokrId, @Kolic, @Kolic_BO, @Sifra_Nar, @Datum_Real, @Opis_Real, @Ozn_Real);
UPDATE StaNaracki SET Realiz_Kolic = (SELECT IFNULL(SUM(r.Kolic), 0) FROM StaNaracReal r WHERE r.NarId = StaNaracki.NarID AND r.Sifra_Art = StaNaracki.Sifra_Art)
WHERE NarID = @NarId AND Sifra_Art = rtrim(@Sifra_Art);
UPDATE StaNaracki SET Realiziran = CASE WHEN Realiz_Kolic >= Kolic AND Realiz_Kolic > 0 THEN 'D' WHEN Realiz_Kolic > 0 THEN 'P' ELSE 'N' END
WHERE NarID = @NarId AND Sifra_Art = rtrim(@Sifra_Art);
UPDATE Naracki SET Realiziran = CASE
        WHEN NOT EXISTS (SELECT 1 FROM StaNaracki s WHERE s.NarID = Naracki.NarID AND IFNULL(s.Realiziran, 'N') <> 'D') THEN 'D'
        WHEN EXISTS (SELECT 1 FROM StaNaracki s WHERE s.NarID = Naracki.NarID AND s.Realiziran IN ('D', 'P')) THEN 'P'
        ELSE 'N' END
WHERE NarID = @NarId;
