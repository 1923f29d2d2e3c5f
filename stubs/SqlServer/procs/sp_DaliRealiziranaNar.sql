-- Stand-in for SQL Server: procedure sp_DaliRealiziranaNar @NarID (UnvNarForm.DaliRealiziranaNaracka:
-- a realized order cannot be changed): the order's NarID when it is marked realized (Realiziran
-- 'D') or a document item was made from it (Stavr.NarID, the item's link to its order).
SELECT NarID FROM Naracki WHERE NarID = @NarID AND Realiziran = 'D'
UNION
SELECT CAST(NarID AS INTEGER) FROM Stavr WHERE NarID = CAST(@NarID AS TEXT);
