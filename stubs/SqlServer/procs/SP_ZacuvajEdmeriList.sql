-- Stand-in for SQL Server: procedure SP_ZacuvajEdmeriList @Edmera, @ImeEdmera, @OpisEdmera: a new unit
-- of measure (BazaEdmeri).
INSERT INTO EdMeriList (EdMera, ImeEdMera, OpisEdMera) VALUES (@Edmera, @ImeEdmera, @OpisEdmera);
