-- Stand-in for SQL Server: procedure rk_ZacuvajNacPlak (BazaNacPlak, a new payment method, a-nacplak):
-- stores the method with every value the screen sends.
INSERT INTO NacPlak (Sifra_Nac, ImeNac, Fisc_Nacin, Interna_Kart, Gotovina, Pec_Na_Prin, Kopii_Na_Prin, Obrazec_Prin, MozePoz,
    MozeNeg, Poveke_Na_Ska, Samo_Pomalo_Ska, Sifra_Oe, Proc_Kamata, PDA_Ime)
VALUES (@Sifra_Nac, @ImeNac, @Fisc_Nacin, COALESCE(@Interna_Kart, ''), @Gotovina, @Pec_Na_Prin, @Kopii_Na_Prin, @Obrazec_Prin, @MozePoz,
    @MozeNeg, @Poveke_Na_Ska, @Samo_Pomalo_Ska, COALESCE(@Sifra_Oe, ''), @Proc_Kamata, @PDA_Ime);
