-- Stand-in for SQL Server: procedure rk_IzmeniNacPlak (BazaNacPlak, a changed payment method,
-- a-nacplak): stores the values the screen sends over the method's row.
UPDATE NacPlak SET ImeNac = @ImeNac, Fisc_Nacin = @Fisc_Nacin, Interna_Kart = COALESCE(@Interna_Kart, ''), Gotovina = @Gotovina,
    Pec_Na_Prin = @Pec_Na_Prin, Kopii_Na_Prin = @Kopii_Na_Prin, Obrazec_Prin = @Obrazec_Prin, MozePoz = @MozePoz, MozeNeg = @MozeNeg,
    Poveke_Na_Ska = @Poveke_Na_Ska, Samo_Pomalo_Ska = @Samo_Pomalo_Ska, Sifra_Oe = COALESCE(@Sifra_Oe, ''), Proc_Kamata = @Proc_Kamata,
    PDA_Ime = @PDA_Ime
WHERE Sifra_Nac = @Sifra_Nac;
