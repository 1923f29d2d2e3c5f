-- Stand-in for SQL Server: procedure sp_Kreiraj_Constraints (ObrKonfDat, a-konfdat): puts the
-- limits of KonfDat in force. The checks are triggers of seed/60-postavki.sql on Dokr, which act
-- once Ogranicuva is 'D'.
UPDATE KonfDat SET Ogranicuva = 'D';
