-- Stand-in for SQL Server: procedure sp_DaliPodelenaNar @NarID (UnvNarForm.DaliPodelenaNaracka:
-- a split order cannot be changed): the orders split from it. The splits of a-podelnar
-- (sp_ZacuvajNarPodnar) are not stored by the stand-in, so no order is split.
SELECT NULL AS NarID WHERE 0;
