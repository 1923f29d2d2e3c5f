-- Stand-in for SQL Server: procedure sp_NajdiVoziloSasijaMotor (an article field that may look up by
-- chassis, text typed after "."; TugaSifra, BrzaArtGridSifra, NasPanelPopUpArtikl.BarajPoSasijaMotor): the
-- article code of the vehicle (Vozila) whose chassis number is @BrSasija, or with @IPoMotor 'D' whose
-- engine number is; none when no vehicle has it.
SELECT Sifra_Art FROM Vozila
WHERE BrSasija = @BrSasija OR (@IPoMotor = 'D' AND BrMotor = @BrSasija)
ORDER BY BrSasija = @BrSasija DESC LIMIT 1;
