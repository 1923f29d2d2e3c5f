-- Stand-in for SQL Server: procedure sp_list_komintpat @Sifra (a-komintpat, the Pregled button:
-- IzvEdnost.PregKomintPat): the clients and their objects that sales representative @Sifra visits
-- (KomintPat), with the names; @Sifra 0 (none typed) lists every representative's.
SELECT kp.Sifra_Pat, p.ImePat, kp.Sifra_Kup, k.ImeKup, k.SMesto, kp.Sifra_Obj
FROM KomintPat kp LEFT JOIN Patnici p ON p.Sifra_Pat = kp.Sifra_Pat LEFT JOIN Komint k ON k.Sifra_Kup = kp.Sifra_Kup
WHERE @Sifra IS NULL OR @Sifra = 0 OR CAST(kp.Sifra_Pat AS INTEGER) = @Sifra
ORDER BY kp.Sifra_Pat, kp.Sifra_Kup, kp.Sifra_Obj;
