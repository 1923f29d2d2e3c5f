-- Stand-in for SQL Server: procedure sp_PostaviDanCena @IDPopis, @Sifra_OE (a-rpopis): the
-- processed lines' prices include tax or not as the unit's prices do (OrgEd.CeniSoDanok).
UPDATE RPopis SET DanCena = IFNULL((SELECT CeniSoDanok FROM OrgEd WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER)), 'N')
WHERE IDPopis = @IDPopis;
