-- Stand-in for SQL Server: procedure sp_DaliPodelenaNar @NarID (UnvNarForm.DaliPodelenaNaracka:
-- a split order cannot be changed): the active sub-orders split from it (NarPodnar, which a-podelnar
-- fills through sp_ZacuvajNarPodnar).
SELECT NarID_PodNar AS NarID FROM NarPodnar WHERE NarID_Orig = @NarID AND Aktiven = 'D';
