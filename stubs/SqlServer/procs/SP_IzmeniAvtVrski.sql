-- Stand-in for SQL Server: procedure SP_IzmeniAvtVrski (BazaGStav.DodatnoNov): the link of the
-- summary posting @GStID to document @AnID / @DokrID takes the amounts sent.
UPDATE AvtVrski SET RbrNalog = @RbrNalog, Dolzi = COALESCE(@Dolzi, 0), Pobaruva = COALESCE(@Pobaruva, 0), Dev_Dolzi = COALESCE(@Dev_Dolzi, 0),
    Dev_Pobaruva = COALESCE(@Dev_Pobaruva, 0), Bazna_Dolzi = COALESCE(@Bazna_Dolzi, 0), Bazna_Pobaruva = COALESCE(@Bazna_Pobaruva, 0)
WHERE GStID = @GStID AND AnID IS @AnID AND DokrID IS @DokrID;
