-- Stand-in for SQL Server: procedure sp_NajdiDefaultFazaZaRN @Sifra_OE, @Broj_RabN, @ProizIliTros,
-- @Sifra_PFaza OUTPUT (MaskDokRabNal, a-treb-proiz / a-priem-proiz with Konfig rn_sopproces D: the
-- phase proposed when the work order's number is typed): the phase the order's production process
-- (RabNal.Sifra_PProces) names for receipts (P: Sifra_PFaza_Priem) or requisitions (T:
-- Sifra_PFaza_Treb), from its first phase row (ProizProcesFazi); none leaves it NULL.
SELECT CASE WHEN @ProizIliTros = 'P' THEN f.Sifra_PFaza_Priem ELSE f.Sifra_PFaza_Treb END AS Sifra_PFaza
FROM RabNal r JOIN ProizProcesFazi f ON f.Sifra_PProces = r.Sifra_PProces
WHERE r.Sifra_oeRab = CAST(@Sifra_OE AS INT) AND r.Broj_RabN = CAST(@Broj_RabN AS INT)
ORDER BY f.RbrFaza LIMIT 1;
