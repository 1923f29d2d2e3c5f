-- Issue 58: the invoices (10) and the register's bills (100) and returns (101) that a-azurdok posts
-- take the buyers' account, as the client documents 801 do (obrKniz: a type without an account
-- stops the posting with "Nedefktozatd").
UPDATE TipDok SET KoeKto = '1200' WHERE Sifra_dok IN (10, 100, 101);
