-- Stand-in for SQL Server: procedure sp_ZacuvajLayOutElem @Sifra_LayOut, @Sifra_LayOutUnit,
-- @rbr_LayOutUnit (BazaLayOutElem.CistoDodatnoNov, a-layoutelem): one unit of a layout at its place.
INSERT INTO LayOutElem (Sifra_LayOut, Sifra_LayOutUnit, rbr_LayOutUnit) VALUES (@Sifra_LayOut, @Sifra_LayOutUnit, @rbr_LayOutUnit);
