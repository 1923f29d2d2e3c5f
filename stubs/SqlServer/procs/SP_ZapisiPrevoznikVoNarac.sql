-- Stand-in for SQL Server: procedure SP_ZapisiPrevoznikVoNarac @Sifra_Oe, @Sifra_Nar, @Broj_Nar, @Opis,
-- @Sifra_Prev, @Smena (ObrZbMarkPrevNarac.PostaviPrevoznik; a-podelnar's first split order when the
-- order's warehouse document holds its items): puts the carrier (NULL takes it off) and the shift
-- on the order (Naracki.Sifra_Prev, Smena); @Opis has no column of its own in the stand-in's orders.
-- Returns 1 when there is no such order.
UPDATE Naracki SET Sifra_Prev = @Sifra_Prev, Smena = IFNULL(@Smena, Smena)
WHERE Sifra_oe = CAST(@Sifra_Oe AS INTEGER) AND Sifra_nar = CAST(@Sifra_Nar AS INTEGER) AND Broj_nar = CAST(@Broj_Nar AS INTEGER);
SELECT CASE WHEN changes() = 0 THEN 1 ELSE 0 END AS RETURN_VALUE;
