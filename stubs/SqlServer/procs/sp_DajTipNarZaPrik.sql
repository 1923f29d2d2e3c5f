-- Stand-in for SQL Server: procedure sp_DajTipNarZaPrik (a-magstavr, "..." to take an order over:
-- MaskMagStavr.DajTipNarZaPrik): in @Sifra_Nar the type of order that goes into documents of type
-- @Sifra_Dok (TipNarac.OdiVo_Sifra_Dok) for unit @Sifra_OE (or any unit), NULL for none.
SELECT (SELECT Sifra_Nar FROM TipNarac WHERE OdiVo_Sifra_Dok = @Sifra_Dok
          AND (COALESCE(OdiVo_Sifra_OE, '') = '' OR OdiVo_Sifra_OE = @Sifra_OE)
        ORDER BY CASE WHEN COALESCE(OdiVo_Sifra_OE, '') = '' THEN 1 ELSE 0 END, Sifra_Nar LIMIT 1) AS Sifra_Nar;
