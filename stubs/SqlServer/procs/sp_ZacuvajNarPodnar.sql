-- Stand-in for SQL Server: procedure sp_ZacuvajNarPodnar (a-podelnar, ObrPodelNar.ZacuvajNarPodelnar): the
-- link of sub-order @NarID_Podnar to its original order @NarID_Orig, split from @NarId_OdKoja (the
-- original when not sent), of kind @TipPodNar ('P' split, 'D' supplement, 'F' return) and @DaliMat, into
-- NarPodnar, active.
INSERT INTO NarPodnar (NarID_Orig, NarID_PodNar, NarID_OdKoja, TipPodNar, DaliMat, Aktiven)
VALUES (@NarID_Orig, @NarID_Podnar, IFNULL(@NarId_OdKoja, @NarID_Orig), @TipPodNar, @DaliMat, 'D');
