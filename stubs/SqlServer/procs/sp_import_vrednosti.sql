-- Stand-in for SQL Server: procedure sp_import_vrednosti (ObrImpTxtKalk: the import of the document
-- screens' "Importiraj" button): one row of the file read by import @ImeImp's definition, kept in
-- ImportVrednosti under the run's @TokenStamp with its number, the file's name, the sheet, whether it was
-- read (@DaliUspeh, @OpisGreska) and its values @Pole<n>C / N / D (text, number, date of field n).
INSERT INTO ImportVrednosti (ImeImp, TokenStamp, TokenMaster, RbrZapis, Ext_Vrska, Datum_Vnes, SheetIme, SheetIndex, DaliUspeh, OpisGreska,
    Pole1C, Pole2C, Pole3C, Pole4C, Pole5C, Pole6C, Pole7C, Pole8C, Pole9C, Pole10C,
    Pole11C, Pole12C, Pole13C, Pole14C, Pole15C, Pole16C, Pole17C, Pole18C, Pole19C, Pole20C,
    Pole1N, Pole2N, Pole3N, Pole4N, Pole5N, Pole6N, Pole7N, Pole8N, Pole9N, Pole10N,
    Pole11N, Pole12N, Pole13N, Pole14N, Pole15N, Pole16N, Pole17N, Pole18N, Pole19N, Pole20N,
    Pole1D, Pole2D, Pole3D, Pole4D, Pole5D, Pole6D, Pole7D, Pole8D, Pole9D, Pole10D,
    Pole11D, Pole12D, Pole13D, Pole14D, Pole15D, Pole16D, Pole17D, Pole18D, Pole19D, Pole20D)
VALUES (@ImeImp, @TokenStamp, @TokenMaster, @RbrZapis, @Ext_Vrska, @Datum_Vnes, @SheetIme, @SheetIndex, @DaliUspeh, @OpisGreska,
    @Pole1C, @Pole2C, @Pole3C, @Pole4C, @Pole5C, @Pole6C, @Pole7C, @Pole8C, @Pole9C, @Pole10C,
    @Pole11C, @Pole12C, @Pole13C, @Pole14C, @Pole15C, @Pole16C, @Pole17C, @Pole18C, @Pole19C, @Pole20C,
    @Pole1N, @Pole2N, @Pole3N, @Pole4N, @Pole5N, @Pole6N, @Pole7N, @Pole8N, @Pole9N, @Pole10N,
    @Pole11N, @Pole12N, @Pole13N, @Pole14N, @Pole15N, @Pole16N, @Pole17N, @Pole18N, @Pole19N, @Pole20N,
    @Pole1D, @Pole2D, @Pole3D, @Pole4D, @Pole5D, @Pole6D, @Pole7D, @Pole8D, @Pole9D, @Pole10D,
    @Pole11D, @Pole12D, @Pole13D, @Pole14D, @Pole15D, @Pole16D, @Pole17D, @Pole18D, @Pole19D, @Pole20D);
