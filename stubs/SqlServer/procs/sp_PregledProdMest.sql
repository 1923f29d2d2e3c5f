-- Stand-in for SQL Server: procedure sp_PregledProdMest, the review of the points of sale
-- (a-preg_prodmest): each point with its client, representative and state, by the filters given
-- (@DaliAktiven A active, N written off; @KoiProdMest L in the warehouse, U placed with a client,
-- K at a representative, S all; empty filters come as NULL).
SELECT m.Sifra_Mest, m.Opis, m.Opis2, m.Sifra_Kup, k.ImeKup, k.Adresa, k.SMesto, m.Litri, m.BarKod, m.BrMotor,
       m.DaliAktiven, m.DaliSporen, m.Posrednik, m.Sif_TipProdM, m.Sifra_Golemina, m.Godina,
       m.Sifra_Pat, p.ImePat, m.Sifra_Pat_Zaliha
FROM ProdMest m LEFT JOIN Komint k ON k.Sifra_Kup = m.Sifra_Kup LEFT JOIN Patnici p ON p.Sifra_Pat = m.Sifra_Pat
WHERE (@Sifra_Mest IS NULL OR m.Sifra_Mest = @Sifra_Mest)
  AND (COALESCE(@Sifra_MestOd, 0) = 0 OR CAST(m.Sifra_Mest AS INT) >= @Sifra_MestOd)
  AND (COALESCE(@Sifra_MestDo, 0) = 0 OR CAST(m.Sifra_Mest AS INT) <= @Sifra_MestDo)
  AND (@Sifra_Kup IS NULL OR m.Sifra_Kup = @Sifra_Kup)
  AND (@DaliAktiven IS NULL OR COALESCE(m.DaliAktiven, 'D') = CASE @DaliAktiven WHEN 'A' THEN 'D' ELSE @DaliAktiven END)
  AND (@DaliSporen IS NULL OR COALESCE(m.DaliSporen, 'N') = @DaliSporen)
  AND (@Posrednik IS NULL OR m.Posrednik = @Posrednik)
  AND (@Sif_TipProdM IS NULL OR m.Sif_TipProdM = @Sif_TipProdM)
  AND (@Sifra_Pat IS NULL OR m.Sifra_Pat = @Sifra_Pat)
  AND (@Sifra_Pat_Zal IS NULL OR m.Sifra_Pat_Zaliha = @Sifra_Pat_Zal)
  AND (COALESCE(@KoiProdMest, '') NOT IN ('L', 'U', 'K')
       OR (@KoiProdMest = 'L' AND COALESCE(m.Sifra_Kup, '') = '' AND COALESCE(m.Sifra_Pat_Zaliha, '') = '')
       OR (@KoiProdMest = 'U' AND COALESCE(m.Sifra_Kup, '') <> '')
       OR (@KoiProdMest = 'K' AND COALESCE(m.Sifra_Pat_Zaliha, '') <> ''))
ORDER BY m.Sifra_Mest;
