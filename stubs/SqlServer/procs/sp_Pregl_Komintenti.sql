-- Stand-in for SQL Server: procedure sp_Pregl_Komintenti (a-pregkomint with "Kartica na komintent",
-- PodgPregKomint -> IzvMatic.PregKomint, the detailed report): per client (Komint) its whole card:
-- names, addresses, city, contacts, tax and registration numbers, bank and giro account (@BanOdKBanki
-- 'D': the bank's name from Banki by Sifra_Ban), type, price, salesman (Patnici), the division 1,
-- payment term and credit limit. Filters as sp_PregledKomint: the code range, the divisions
-- Kdrugo1..7 (@Podelba1..7; @KFPodN 'D' keeps the clients outside that division instead), city, agent,
-- client type letter (@TipKup) and type (@Sifra_Tip), price, region, level, active and may-deliver
-- flags. @Podred 'I' orders by name, 'G' by city, otherwise by code.
SELECT k.Sifra_Kup, k.ImeKup, IFNULL(k.ImeKup2, '') AS ImeKup2, IFNULL(k.Adresa, '') AS Adresa, IFNULL(k.Posta, '') AS Posta,
       IFNULL(k.SMesto, '') AS SMesto, IFNULL(k.Zemja, '') AS Zemja, IFNULL(k.Telefon, '') AS Telefon, IFNULL(k.Fax, '') AS Fax,
       IFNULL(k.EMail, '') AS EMail, IFNULL(k.Danocen, '') AS Danocen, IFNULL(k.MatBr, '') AS MatBr, IFNULL(k.Ziro, '') AS Ziro,
       CASE WHEN IFNULL(@BanOdKBanki, 'N') = 'D' THEN IFNULL((SELECT b.ImeBanka FROM Banki b WHERE b.Sifra_Ban = k.Sifra_Ban), '')
            ELSE IFNULL(k.Banka, '') END AS Banka,
       IFNULL(k.TipKup, '') AS TipKup, IFNULL(k.KojaCena, '') AS KojaCena, k.Sifra_Pat, IFNULL(p.ImePat, '') AS ImePat,
       k.Kdrugo1, IFNULL(d1.Ime_1K, '') AS Ime_1K, k.Rok_dosp, k.Limit_Dolzi, IFNULL(k.Kontakt, '') AS Kontakt,
       IFNULL(k.Aktiven, 'D') AS Aktiven
FROM Komint k
LEFT JOIN Patnici p ON p.Sifra_Pat = k.Sifra_Pat
LEFT JOIN KDrugo1 d1 ON d1.Sifra_1K = k.Kdrugo1
WHERE (@Komint_Od IS NULL OR k.Sifra_Kup >= @Komint_Od) AND (@Komint_Do IS NULL OR k.Sifra_Kup <= @Komint_Do)
  AND (@Podelba1 IS NULL OR (IFNULL(@KFPod1, 'N') = 'D') <> (k.Kdrugo1 = @Podelba1))
  AND (@Podelba2 IS NULL OR (IFNULL(@KFPod2, 'N') = 'D') <> (k.Kdrugo2 = @Podelba2))
  AND (@Podelba3 IS NULL OR (IFNULL(@KFPod3, 'N') = 'D') <> (k.Kdrugo3 = @Podelba3))
  AND (@Podelba4 IS NULL OR (IFNULL(@KFPod4, 'N') = 'D') <> (k.Kdrugo4 = @Podelba4))
  AND (@Podelba5 IS NULL OR (IFNULL(@KFPod5, 'N') = 'D') <> (k.Kdrugo5 = @Podelba5))
  AND (@Podelba6 IS NULL OR (IFNULL(@KFPod6, 'N') = 'D') <> (k.Kdrugo6 = @Podelba6))
  AND (@Podelba7 IS NULL OR (IFNULL(@KFPod7, 'N') = 'D') <> (k.Kdrugo7 = @Podelba7))
  AND (@Grad IS NULL OR k.Sifra_Grad = @Grad) AND (@Patnik IS NULL OR k.Sifra_Pat = @Patnik)
  AND (@TipKup IS NULL OR instr(@TipKup, k.TipKup) > 0) AND (@Sifra_Tip IS NULL OR k.Sifra_Tip = @Sifra_Tip)
  AND (@KojaCena IS NULL OR k.KojaCena = @KojaCena) AND (@Sifra_Reg IS NULL OR k.Sifra_reg = @Sifra_Reg)
  AND (@Sifra_Nivo IS NULL OR k.Sifra_Nivo = @Sifra_Nivo)
  AND (@Aktiven IS NULL OR IFNULL(k.Aktiven, 'D') = @Aktiven)
  AND (@MozeIsporaka IS NULL OR IFNULL(k.MozeIsporaka, 'D') = @MozeIsporaka)
ORDER BY CASE @Podred WHEN 'I' THEN k.ImeKup WHEN 'G' THEN k.SMesto ELSE k.Sifra_Kup END, k.Sifra_Kup;
