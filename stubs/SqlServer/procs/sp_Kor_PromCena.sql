-- Stand-in for SQL Server: procedure sp_Kor_PromCena (a-promcen with Konfig OgrPromArtIma 'P',
-- ObrPromCena.txtSifArt_Validated): whether user @ImeNaKorisnik may change the price of @Sifra_Art:
-- @Dozv 'D' when the user has no price-change privileges of kind @Tip_Podelba ('P': by subgroup; the
-- user's filter privileges Priv_User with TipPrivil 'PromCena', PodTipPrivil @Tip_Podelba, a subgroup
-- in PrivilSodrz) or one of them names the article's subgroup (KatArt.Sifra_Podg), else 'N'.
SELECT CASE WHEN NOT EXISTS (SELECT 1 FROM Priv_User WHERE NIme_User = @ImeNaKorisnik AND TipPrivil = 'PromCena' AND PodTipPrivil = @Tip_Podelba)
              OR EXISTS (SELECT 1 FROM Priv_User u JOIN KatArt k ON k.Sifra_Podg = trim(u.PrivilSodrz)
                         WHERE u.NIme_User = @ImeNaKorisnik AND u.TipPrivil = 'PromCena' AND u.PodTipPrivil = @Tip_Podelba AND k.Sifra_Art = @Sifra_Art)
            THEN 'D' ELSE 'N' END AS Dozv;
