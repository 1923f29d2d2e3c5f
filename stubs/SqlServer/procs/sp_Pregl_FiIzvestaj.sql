-- Stand-in for SQL Server: procedure sp_Pregl_FiIzvestaj @FiID (IzvMatic.PreglFiTab, a-pregl_def_fitab
-- under a-fittab): the stored definition of a financial table (or of all): each row with where its
-- amount comes from and its accounts or the rows it adds.
SELECT f.FiID, f.Ime, s.RbrFi, s.Opis, s.OdKade, s.Znak, k.Kto_Anal, k.Egzaktno_Kto, k.TekPocVk, k.D_P_SD_SP, k.Znak AS ZnakKto,
       z.OdRbrFi, z.Znak AS ZnakZbir
FROM FiTabela f JOIN FiStavki s ON s.FiID = f.FiID
LEFT JOIN FiKonta k ON k.FiID = s.FiID AND k.RbrFi = s.RbrFi
LEFT JOIN FiZbir z ON z.FiID = s.FiID AND z.RbrFi = s.RbrFi
WHERE @FiID IS NULL OR f.FiID = @FiID
ORDER BY f.FiID, s.RbrFi, k.Kto_Anal, z.OdRbrFi;
