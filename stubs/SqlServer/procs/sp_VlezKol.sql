-- Stand-in for SQL Server: procedure sp_VlezKol (a-genpop, ObrGenPopis with a count value typed): the
-- quantity each article of ##TmpZal (filled by sp_Citaj_TekZaliha / sp_Citaj_ZalihaNaDat) received in
-- unit @Sifra_OE between @Datum_Od and @Datum_Do into its column Vlez: the receiving items (Stavr,
-- VlIzl 'V') of the document types in @TipDokVlez ("20, 992"; NULL every type).
UPDATE temp.[##TmpZal] SET Vlez = IFNULL((
    SELECT SUM(s.Kolic) FROM Stavr s
    WHERE s.Sifra_Art = [##TmpZal].Sifra_Art AND s.Sifra_OE = CAST(@Sifra_OE AS INT) AND s.VlIzl = 'V'
      AND date(s.Datum_Dok) BETWEEN date(@Datum_Od) AND date(@Datum_Do)
      AND (@TipDokVlez IS NULL OR ',' || replace(@TipDokVlez, ' ', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%')), 0);
