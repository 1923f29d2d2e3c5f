-- Stand-in for SQL Server: procedure SP_PodigniKonfNasObjOpst (with Konfig ImeOvojObj set, the general
-- ledger journal screen MaskGKNal asks whether this site may post; SrvKonfObj.KonfOpstZemiPole): the
-- general settings of site @Izvor (KonfNasObjOpst), return status 0.
SELECT Izvor, moze_glk FROM KonfNasObjOpst WHERE Izvor = @Izvor;
