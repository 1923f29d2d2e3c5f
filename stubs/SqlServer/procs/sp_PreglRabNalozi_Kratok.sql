-- Stand-in for SQL Server: procedure sp_PreglRabNalozi_Kratok @Sifra_OeRab, a unit's open work orders
-- for the pick-list (frmSelektRabNalGen: a-rabnal-pp-fazi and the work-order screens), or
-- @Sifra_OePrim, the open orders a unit receives (a receipt from production), each with its id and
-- production process.
SELECT Sifra_oeRab AS Sifra_OERab, Broj_RabN, Datum_Otv, Opis, RabNalID AS RabNalId, Sifra_PProces
FROM RabNal WHERE (Sifra_oeRab = @Sifra_OeRab OR Sifra_OePrim = @Sifra_OePrim) AND Datum_Zatv IS NULL ORDER BY Broj_RabN;
