-- Stand-in for SQL Server: procedure sp_PodigniDDVTipNal, the journal types kept in the VAT book
-- (TipNal.VoDDV_KNig D, set on a-tipnal), code then name: the tick list of the book of invoices
-- (PodgKnigaFakt: a-knfakt, a-dfi, a-komp_anfin_gk).
SELECT Sifra_Nal AS sifra_nal, ImeNal FROM TipNal WHERE VoDDV_KNig = 'D' ORDER BY Sifra_Nal;
