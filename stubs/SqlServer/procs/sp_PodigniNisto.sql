-- Stand-in for SQL Server: procedure sp_PodigniNisto, the header load of the objects whose header
-- has no table of its own (BazaCenVidVoz, BazaKrsVaznost, BazaPlanPer, BazaKron, BazaLstPartic,
-- BazaLstPoeniIznos, BazaSemiFix, BazaCenPodgrKat ... ParamPodigni, all without parameters). One
-- empty row: BazaOpstObj.Podigni takes the header as there, so the object's rows are read
-- (PodigniDodatno) and a save rewrites them (DodatnoIzm: delete, then insert) instead of adding
-- them a second time. Their header save is SP_ZacuvajNisto, which writes nothing.
SELECT NULL AS Nisto;
