-- Stand-in for SQL Server: procedure sp_DajSpecTextPoKom @Sifra_Kup, @TextDolu2 OUTPUT, @TextDolu3
-- OUTPUT (UnvMater.NajdiSpecTextPoKom; the invoice print, IzvMater, with Konfig spectextpokom D): the
-- client's own texts for the invoice's foot (SpecTextPoKom); empty when it has none.
SELECT (SELECT TextDolu2 FROM SpecTextPoKom WHERE Sifra_Kup = @Sifra_Kup) AS TextDolu2,
       (SELECT TextDolu3 FROM SpecTextPoKom WHERE Sifra_Kup = @Sifra_Kup) AS TextDolu3;
