-- Stand-in for SQL Server: procedure sp_ZacuvajStaOdobr, one item of a financial approval: the
-- invoice it is given for, its VAT rate, percentage and amount, and the payment (BazaFinDok, "OD").
INSERT INTO StaOdobr (AnID_Odob, AnID_Fak, POsn, Proc_Odobr, Iznos_Fra, AnID_Upl)
VALUES (@AnId_Odob, @AnID_Fak, @POsn, @Proc_Odobr, @Iznos_Fra, @AnID_Upl);
