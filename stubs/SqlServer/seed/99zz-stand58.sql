-- Issue 58: the register's bills (100) and returns (101) that a-azurdok posts take the buyers'
-- account, as the client documents 801 do (obrKniz: a type without an account stops the posting
-- with "Nedefktozatd"). Invoices (10) keep none: KoeKto also lists the accounts a document of the
-- type may carry (MaskDokr's check on saving), and the seeded invoices carry none.
UPDATE TipDok SET KoeKto = '1200' WHERE Sifra_dok IN (100, 101);
