-- Stand-in for SQL Server: procedure sp_OznProknizenKasStav @Broj_Dok, @Sifra_Nal, @P_I
-- (BazaKasStav.OznaciPrateniFinDok; a-kasa with Konfig fakt_od_kasa_AM D, a receipt from a client
-- once its invoices are made): the cash-book entry so keyed (KasStav) is marked posted, Proknizen 'D',
-- which MaskKasStav then refuses to change.
UPDATE KasStav SET Proknizen = 'D'
WHERE Broj_Dok = CAST(@Broj_Dok AS INTEGER) AND Sifra_Nal = CAST(@Sifra_Nal AS INTEGER) AND P_I = @P_I;
