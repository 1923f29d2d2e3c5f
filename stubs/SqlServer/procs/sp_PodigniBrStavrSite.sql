-- Stand-in for SQL Server: procedure sp_PodigniBrStavrSite @DokrID (BazaDokr.PodigniBrStavr, a-matdok
-- with Konfig sorandbrstavr D: a document reopened): the serial numbers of its articles (BrStavr).
SELECT DokrId AS DokID, Sifra_Art, SeriskiBr FROM BrStavr WHERE DokrId = @DokrID ORDER BY rowid;
