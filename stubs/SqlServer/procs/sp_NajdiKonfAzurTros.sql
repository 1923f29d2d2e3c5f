-- Stand-in for SQL Server: procedure sp_NajdiKonfAzurTros @Sifra_Dok, @Sifra_OE, @Sifra_Pat, @Sifra_TrosM
-- OUTPUT (obrKniz.NajdiSifTrosOdKonf, automatic accounting with Konfig divizspec T): the cost centre
-- of the a-konfazurtros rule that fits the document type, unit and partner, an empty code in a rule
-- fitting any; the rule naming the most of them wins. No rule: NULL.
SELECT Sifra_TrosM AS Sifra_TrosM FROM KonfAzurTros
WHERE (Sifra_Dok IS NULL OR Sifra_Dok = @Sifra_Dok) AND (Sifra_Oe IS NULL OR Sifra_Oe = @Sifra_OE)
    AND (Sifra_Pat IS NULL OR Sifra_Pat = NULLIF(@Sifra_Pat, ''))
ORDER BY (Sifra_Dok IS NOT NULL) + (Sifra_Oe IS NOT NULL) + (Sifra_Pat IS NOT NULL) DESC
LIMIT 1;
