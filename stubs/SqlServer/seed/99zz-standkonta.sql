-- The invoices (10), the register's bills (100) and returns (101) that a-azurdok
-- posts take the buyers' account, as the client documents 801 do (obrKniz: a type without an
-- account stops the posting with "Nedefktozatd"). KoeKto also lists the accounts a document of the
-- type may carry (MaskDokr's check on saving): the foreign buyers' 1210 too, which unit 77's
-- invoice carries, and the seeded invoices that carry none get the type's first, 1200, as a new
-- invoice does in a-matdok (PrvoKonto), so they can still be reopened and saved.
UPDATE TipDok SET KoeKto = '1200 1210' WHERE Sifra_dok = 10;
UPDATE TipDok SET KoeKto = '1200' WHERE Sifra_dok IN (100, 101);
UPDATE Dokr SET Kto = '1200' WHERE CAST(Sifra_dok AS INTEGER) = 10 AND TRIM(IFNULL(Kto, '')) = '';
