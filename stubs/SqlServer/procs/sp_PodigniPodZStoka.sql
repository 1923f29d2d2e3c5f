-- Stand-in for SQL Server: procedure sp_PodigniPodZStoka @Sifra (BazaPodZStoka.ParamPodigni; the GS1
-- labels of a-magstavr, the work orders' documents and the processing records with Konfig
-- PosebniMaskiFirmaTemp GS1_128, by the item's lot): the lot's origin, slaughter and cutting data
-- (PodZStoka), the row whose ear tag is @Sifra; none when the lot has no such data.
SELECT BrMarkica, Dat_Izdavanje, Dat_Ragjanje, Pol, Rasa, BrMarkicaMajka, Sifra_KupOdgoj, Sifra_Obj, BrSertifZdrav,
       Sifra_KupSertif, Dat_Sertif, Dat_Kolenje, RodenoVo, OdgledanoVo, ZaklanoVo, RasecenoVo, Dat_Rasekuv, Uvoznik
FROM PodZStoka
WHERE BrMarkica = @Sifra;
