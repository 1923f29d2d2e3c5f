-- Stand-in for SQL Server: procedure SP_Postavi_Nalog_Ispor @Sifra_Oe, @Sifra_Nar, @Broj_Nar,
-- @Sifra_Za_Dok, @Sifra_Za_Org, @Sifra_Za_Prim, @Sifra_Oper_Oper, @Opis, @Dat_Za_Ispor
-- (ObrZbMarkPrevNalog.PostaviNalog; a-podelnar saving each order split off): the order's delivery
-- assignment, the document type, invoicing unit and receiving unit it is to be delivered by
-- (Naracki.Sifra_Za_Dok, Sifra_Za_Org, Sifra_Za_Prim, which SP_PodigniNaracki reads back), the
-- operator and description, and its delivery date when one is sent; return status 1 when there is
-- no such order.
UPDATE Naracki SET Sifra_Za_Dok = @Sifra_Za_Dok, Sifra_Za_Org = @Sifra_Za_Org, Sifra_Za_Prim = @Sifra_Za_Prim,
    Sifra_Oper_Oper = @Sifra_Oper_Oper, Opis_Ispor = COALESCE(@Opis, Opis_Ispor), Dat_Isporaka = COALESCE(@Dat_Za_Ispor, Dat_Isporaka)
WHERE Sifra_oe = CAST(@Sifra_Oe AS INTEGER) AND Sifra_nar = CAST(@Sifra_Nar AS INTEGER) AND Broj_nar = CAST(@Broj_Nar AS INTEGER);
SELECT CASE WHEN changes() = 0 THEN 1 ELSE 0 END AS RETURN_VALUE;
