-- Seed of issue 23's service orders and price tables (h48): the reviews of transport payments and
-- the service order reports and price tables of unit 48.

-- The allowance list per kind of transport (a-pregC_vidvozila, sp_Matic_Pregled 'CenVidVozila'):
-- each row of CenVidVozila as its kind's code and "name, km, price".
CREATE VIEW lkp_CenVidVozila AS SELECT c.Sifra_Vid_Voz AS Sifra,
    v.Ime_Vid_Voz || ' ' || c.KM || ' km ' || CAST(c.Cena AS REAL) AS Ime, '' AS Ime2
FROM CenVidVozila c LEFT JOIN VidVozila v ON v.Sifra_Vid_Voz = c.Sifra_Vid_Voz;
