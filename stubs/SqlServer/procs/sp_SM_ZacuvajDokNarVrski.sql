-- Stand-in for SQL Server: procedure sp_SM_ZacuvajDokNarVrski @TipVrska, @NarID_Orig, @DokrID_Orig,
-- @NarID_Real, @DokrID_Real, @Realiziran (BazaTenokSmDokNarVrski.ZacuvajDokNarVrski; a-profak with
-- Konfig DM5 D, an order taken over from a pro-forma and saved, MaskNar.ZacuvajDNVrski): stores the
-- link of the kind @TipVrska between order/document @NarID_Orig/@DokrID_Orig and the order/document
-- @NarID_Real/@DokrID_Real realising it (SM_DokNarVrski); a link already stored between the same
-- two is replaced, so saving the order again keeps one.
DELETE FROM SM_DokNarVrski WHERE TipVrska = @TipVrska AND NarID_Orig = CAST(@NarID_Orig AS INTEGER)
  AND DokrID_Orig = CAST(@DokrID_Orig AS INTEGER) AND NarID_Real = CAST(@NarID_Real AS INTEGER)
  AND DokrID_Real = CAST(@DokrID_Real AS INTEGER);
INSERT INTO SM_DokNarVrski (TipVrska, NarID_Orig, DokrID_Orig, NarID_Real, DokrID_Real, Realiziran)
VALUES (@TipVrska, CAST(@NarID_Orig AS INTEGER), CAST(@DokrID_Orig AS INTEGER), CAST(@NarID_Real AS INTEGER),
        CAST(@DokrID_Real AS INTEGER), @Realiziran);
