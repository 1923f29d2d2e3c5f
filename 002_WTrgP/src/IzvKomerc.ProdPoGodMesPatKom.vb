' Builds a sales report by year and month and shows it on screen, on a printer or as an Excel
' pivot. It first rejects a date range that crosses calendar years. It then turns each filter
' argument into a named parameter of a stored procedure, sending NULL for any that is empty. It
' looks up code records to build two heading text blocks, and has IzvPreglOpisi fill a further
' description array. The prepared command, the texts and the Excel template settings all go to an
' IzvPreglKomerc object, which does the running and the displaying.
Imports System.Data.SqlClient
Imports WTrgP.OfficeExcel

Partial Public Class IzvKomerc

#Region "Komercijala------------------------------------------------------------------------------------------------------"

#Region "PROCEDURI - Analiziranje, Pivot- Komercijala"

#Region "-- Pregled prodajba po god,mesec matichni"

    ''' <summary>
    ''' Nearly every string filter follows one convention: an empty string means no restriction and
    ''' is sent as DBNull, and anything else is sent as given or converted to a number. The
    ''' exceptions are KoiPrik and KomercKako, which are always sent, and GrKup and GrArt, which are
    ''' left out of the command when empty. The method returns nothing; the report is produced
    ''' through the IzvPreglKomerc object it creates.
    ''' </summary>
    Public Shared Sub ProdPoGodMesPatKom(ByVal EkranPrinter As String, _
    ByVal SifOrgEd As String, ByVal KoiOrgEd As String, ByVal DatOd As String, ByVal DatDo As String, _
    ByVal ArtOd As String, ByVal ArtDo As String, ByVal KupOd As String, ByVal KupDo As String, _
    ByVal Konto As String, ByVal Grupa As String, ByVal Podgr As String, _
    ByVal Lokac As String, _
    ByVal TipKup As String, ByVal KomObj As KomintObjekt, _
    ByVal Brand As String, ByVal Pod1 As String, ByVal Pod2 As String, _
    ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal Pod6 As String, ByVal Pod7 As String, _
    ByVal SifTip As String, ByVal Regioni As String, ByVal Gradovi As String, _
    ByVal TipDokProd As String, ByVal KoiPat As String, _
    ByVal ADrugo1 As String, ByVal ADrugo2 As String, ByVal ADrugo3 As String, ByVal ADrugo4 As String, ByVal ADrugo5 As String, _
    ByVal ADrugo6 As String, ByVal ADrugo7 As String, ByVal VidProdObj As String, ByVal KomercKako As String, _
    ByVal KontraPod1 As DaNe, ByVal KontraPod2 As DaNe, ByVal KontraPod3 As DaNe, ByVal KontraPod4 As DaNe, ByVal KontraPod5 As DaNe, _
    ByVal KontraPod6 As DaNe, ByVal KontraPod7 As DaNe, ByVal Divizija As String, _
    ByVal GrKup As String, ByVal GrArt As String, ByVal Nivo As String, ByVal KojaBaza2 As String, _
    ByVal KoiPrik As String, ByVal RedosledPrik As String)
        Dim pregled As IzvPreglKomerc
        Dim pregpar As IzvPreglOpisi
        Dim FlaK7a As String
        ' Given to the report object as its table name; it differs from the procedure name set
        ' below.
        Dim TableName As String = "crProdPogodMesPatKup"
        Dim PredmetIme As String
        Dim ProcKomerc As String
        Dim ProcTip As String
        Dim KomerKup_Obj As String 'K,O
        Dim FlaK1, FlaK2, FlaK3, FlaK4, FlaK5, FlaK6, FlaK7 As String
        Dim VidProdObjIme As String
        Dim FlaOpisi() As String
        ' Passed to every Podigni lookup but never inspected here. A failed lookup only means that
        ' code's text is missing from the headings, while the code itself is still sent to the
        ' procedure.
        Dim Gre As Greski
        Dim Cmd As New SqlCommand

        ' The same name is used as the command text and passed to the report object.
        ProcKomerc = "sp_ProdPoGodMesPatKup"
        ' Used both as the constructor title and again as pregled.Text.
        PredmetIme = "PRODA@BA PO GODINI, MESECI ..."
        ProcTip = "S"
        VidProdObjIme = ""
        FlaK7a = ""
        KomerKup_Obj = "K"
        ' Passed to pregled.Orientacija before the report starts.
        Dim Orient As String = "L"

        FlaK1 = ""
        FlaK2 = ""
        FlaK3 = ""
        FlaK4 = ""
        FlaK5 = ""
        FlaK6 = ""
        FlaK7 = ""

        ' This check runs before any lookup or database work, so a range such as December of one
        ' year to January of the next only shows the message and returns.
        If UnvFunkcii.DaliIstaGodina(Konv.ObjVoDate(DatOd), Konv.ObjVoDate(DatDo)) = False Then
            Msg.Por("IstaGodina")
            Exit Sub
        End If

        ' Each of the seven DaNe flags becomes "D" only when it is Da and otherwise stays empty,
        ' which sends DBNull at @KFPod1..@KFPod7. The procedure therefore sees either "D" or NULL,
        ' never another letter.
        If KontraPod1 = DaNe.Da Then
            FlaK1 = "D"
        End If
        If KontraPod2 = DaNe.Da Then
            FlaK2 = "D"
        End If
        If KontraPod3 = DaNe.Da Then
            FlaK3 = "D"
        End If
        If KontraPod4 = DaNe.Da Then
            FlaK4 = "D"
        End If
        If KontraPod5 = DaNe.Da Then
            FlaK5 = "D"
        End If
        If KontraPod6 = DaNe.Da Then
            FlaK6 = "D"
        End If
        If KontraPod7 = DaNe.Da Then
            FlaK7 = "D"
        End If

        ' The default "K" is replaced only for Objekt, so @Komint_Kobj is sent as "K" or "O". The
        ' same value later goes to PopolniOpisi and GrpBy.
        If KomObj = KomintObjekt.Objekt Then KomerKup_Obj = "O"

        ' If the lookup succeeds, the first heading block gets the code followed by its name, e.g.
        ' "3 Name". If it fails, nothing is added, yet @Sifra_VPJ is still sent at 313.
        Dim VpjCmb As BazaVidProdObj
        If VidProdObj <> "" Then
            VpjCmb = New BazaVidProdObj
            If VpjCmb.Podigni(VidProdObj, PodigniOpcii.Postoecki, Gre) Then
                VidProdObjIme = VidProdObj & " " & VpjCmb.Ime_VPJ
            End If
        End If

        ' Pod6 and Pod7 are described here, each on a new line, while Pod1 to Pod5 with their
        ' flags go through PopolniOpisi. When the matching flag is Da, the line is prefixed with
        ' the "p-bez" resource text. If VidProdObj was empty, the text starts with vbCrLf, which
        ' the Trim at 360 removes.
        If Pod6 <> "" Then
            Dim Kodr6 As New BazaKDrugo6
            If Kodr6.Podigni(Pod6, PodigniOpcii.Postoecki, Gre) Then
                If KontraPod6 = DaNe.Da Then
                    VidProdObjIme = VidProdObjIme & vbCrLf & resOpisi.GetStrRob("p-bez") & Pod6 & "  " & Kodr6.Ime
                Else
                    VidProdObjIme = VidProdObjIme & vbCrLf & Pod6 & "  " & Kodr6.Ime
                End If
            End If
        End If
        If Pod7 <> "" Then
            Dim Kodr7 As New BazaKDrugo7
            If Kodr7.Podigni(Pod7, PodigniOpcii.Postoecki, Gre) Then
                If KontraPod7 = DaNe.Da Then
                    VidProdObjIme = VidProdObjIme & vbCrLf & resOpisi.GetStrRob("p-bez") & Pod7 & "  " & Kodr7.Ime
                Else
                    VidProdObjIme = VidProdObjIme & vbCrLf & Pod7 & "  " & Kodr7.Ime
                End If
            End If
        End If

        ' FlaK7a collects the second heading block: ADrugo6, ADrugo7, the division, and the
        ' customer and article group texts, each joined by vbCrLf. ADrugo1 to ADrugo5 appear only
        ' through PopolniOpisi.
        If ADrugo6 <> "" Then
            Dim Apom6 As New BazaDrugoX
            Apom6.KoeDrugo = "6"
            If Apom6.Podigni(ADrugo6, PodigniOpcii.Postoecki, Gre) Then
                FlaK7a = ADrugo6 & " " & Apom6.Ime
            End If
        End If
        If ADrugo7 <> "" Then
            Dim Apom7 As New BazaDrugoX
            Apom7.KoeDrugo = "7"
            If Apom7.Podigni(ADrugo7, PodigniOpcii.Postoecki, Gre) Then
                FlaK7a = FlaK7a & vbCrLf & ADrugo7 & " " & Apom7.Ime
            End If
        End If

        If Divizija <> "" Then
            Dim BDiv As New BazaDivizii
            If BDiv.Podigni(Divizija, PodigniOpcii.Postoecki, Gre) Then
                FlaK7a = FlaK7a & vbCrLf & Divizija & " " & BDiv.Ime
            End If
        End If

        ' GrKup and GrArt go into the text unchecked, since no lookup is done for them.
        If GrKup <> "" Then
            FlaK7a = FlaK7a & vbCrLf & "Gr. komint-obj:" & GrKup
        End If

        If GrArt <> "" Then
            FlaK7a = FlaK7a & vbCrLf & "Gr.art:" & GrArt
        End If

        ' The shared connection cn is used with the long timeout from TekOpc. Because the command
        ' is a stored procedure, parameters bind by name, so the order they are added in does not
        ' matter.
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ProcKomerc
            ' These three are always present: KoiPrik as given, a fixed "K", and the second
            ' database name or NULL.
            .Parameters.Add(New SqlParameter("@VratiSto", KoiPrik))
            .Parameters.Add(New SqlParameter("@PrethBazaOd", "K"))
            ' IIf returns Object, so the SqlParameter(String, Object) overload is used.
            ' DBNull.Value and a string both fit it.
            .Parameters.Add(New SqlParameter("@ParalenliBazi", IIf(KojaBaza2 = "", System.DBNull.Value, KojaBaza2)))
            If KomerKup_Obj = "" Then
                .Parameters.Add(New SqlParameter("@Komint_Kobj", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Komint_Kobj", KomerKup_Obj))
            End If
            If TipDokProd = "" Then
                .Parameters.Add(New SqlParameter("@TipDokProd", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
            End If
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                ' Organisational unit, brand, Pod1 to Pod7 and SifTip are converted with
                ' Konv.TxtVoInt16. ADrugo, division, VidProdObj and Nivo go through Konv.ObjVoInt.
                ' Article, customer, account and group codes stay strings.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If
            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOrgEd))
            End If
            If Lokac = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokac))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", System.DBNull.Value))
            Else
                ' Convert.ToDateTime parses the text with the current culture. These are the same
                ' dates already checked for the same year at 59.
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
            If ArtOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If ArtDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            End If
            If Konto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Konto))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgr = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgr))
            End If

            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If
            ' IIf is an ordinary function, so both branches are evaluated. Konv.ObjVoInt therefore
            ' also runs on an empty ADrugo value, and its result is discarded in favour of DBNull.
            .Parameters.Add(New SqlParameter("@APod1", IIf(ADrugo1 = "", System.DBNull.Value, Konv.ObjVoInt(ADrugo1))))
            .Parameters.Add(New SqlParameter("@APod2", IIf(ADrugo2 = "", System.DBNull.Value, Konv.ObjVoInt(ADrugo2))))
            .Parameters.Add(New SqlParameter("@APod3", IIf(ADrugo3 = "", System.DBNull.Value, Konv.ObjVoInt(ADrugo3))))
            .Parameters.Add(New SqlParameter("@APod4", IIf(ADrugo4 = "", System.DBNull.Value, Konv.ObjVoInt(ADrugo4))))
            .Parameters.Add(New SqlParameter("@APod5", IIf(ADrugo5 = "", System.DBNull.Value, Konv.ObjVoInt(ADrugo5))))
            .Parameters.Add(New SqlParameter("@APod6", IIf(ADrugo6 = "", System.DBNull.Value, Konv.ObjVoInt(ADrugo6))))
            .Parameters.Add(New SqlParameter("@APod7", IIf(ADrugo7 = "", System.DBNull.Value, Konv.ObjVoInt(ADrugo7))))
            ' Unlike most filters, KomercKako is sent as is even when empty; an empty string is
            ' not turned into NULL.
            .Parameters.Add(New SqlParameter("@KomercKako", KomercKako))
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(Divizija = "", System.DBNull.Value, Konv.ObjVoInt(Divizija))))

            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@Pod1", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            End If
            If Pod2 = "" Then
                .Parameters.Add(New SqlParameter("@Pod2", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlParameter("@Pod3", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            End If
            If Pod4 = "" Then
                .Parameters.Add(New SqlParameter("@Pod4", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            End If
            If Pod5 = "" Then
                .Parameters.Add(New SqlParameter("@Pod5", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            End If
            If Pod6 = "" Then
                .Parameters.Add(New SqlParameter("@Pod6", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod6", Konv.TxtVoInt16(Pod6)))
            End If
            If Pod7 = "" Then
                .Parameters.Add(New SqlParameter("@Pod7", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod7", Konv.TxtVoInt16(Pod7)))
            End If

            If FlaK1 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod1", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod1", FlaK1))
            End If
            If FlaK2 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod2", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod2", FlaK2))
            End If
            If FlaK3 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod3", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod3", FlaK3))
            End If
            If FlaK4 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod4", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod4", FlaK4))
            End If
            If FlaK5 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod5", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod5", FlaK5))
            End If
            If FlaK6 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod6", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod6", FlaK6))
            End If
            If FlaK7 = "" Then
                .Parameters.Add(New SqlParameter("@KFPod7", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFPod7", FlaK7))
            End If

            If SifTip = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tip", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If

            If VidProdObj = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_VPJ", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_VPJ", Konv.ObjVoInt(VidProdObj)))
            End If

            If KupOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KupOd))
            End If
            If KupDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KupDo))
            End If

            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@TipKup", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipKup", TipKup))
            End If

            If Gradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", Gradovi))
            End If
            If Regioni = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Regioni", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Regioni", Regioni))
            End If

            If KoiPat = "" Then
                .Parameters.Add(New SqlParameter("@KoiPat", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiPat", KoiPat))
            End If

            ' When empty, @GrKup and @GrArt are left out of the command entirely instead of being
            ' sent as DBNull.
            If GrKup <> "" Then
                .Parameters.Add(New SqlParameter("@GrKup", GrKup))
            End If

            If GrArt <> "" Then
                .Parameters.Add(New SqlParameter("@GrArt", GrArt))
            End If

            .Parameters.Add(New SqlParameter("@Sifra_Nivo", IIf(Nivo = "", System.DBNull.Value, Konv.ObjVoInt(Nivo))))
        End With
        ' Trim removes the leading vbCrLf left when the first items of either block were missing
        ' or failed their lookup.
        pregled = New IzvPreglKomerc(TableName, ProcKomerc, PredmetIme, VidProdObjIme.Trim, FlaK7a.Trim)
        ' Tells the report object to use the FlaOpisi description array that is assigned after
        ' PopolniOpisi.
        pregled.ImaFlaOpisi = True

        pregpar = New IzvPreglOpisi
        ' This is a long positional call, so shifting any argument moves every later meaning.
        ' FlaOpisi is declared without a value and assigned to the report at 374, so whatever this
        ' call leaves in it becomes the filter description. Pod1 to Pod5 are passed here with
        ' their Kontra flags, and article, customer and group filters have their exclusion flags
        ' fixed to DaNe.Ne.
        Call pregpar.PopolniOpisi(SifOrgEd, KoiOrgEd, "", "", "", "", "", "", "", "", "", _
                                    ArtOd, ArtDo, "", DaNe.Ne, KupOd, DaNe.Ne, KupDo, DaNe.Ne, _
                                    "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", "", DaNe.Ne, _
                                    TipKup, "", "", "", "", "", "", Brand, DaNe.Ne, "", _
                                    Pod1, KontraPod1, "", Pod2, KontraPod2, "", Pod3, KontraPod3, "", Pod4, KontraPod4, "", Pod5, KontraPod5, "", _
                                    "", DaNe.Ne, "", "", DaNe.Ne, KoiPat, Lokac, DaNe.Ne, Nivo, DaNe.Ne, "", DaNe.Ne, _
                                    Gradovi, "", DaNe.Ne, Regioni, ADrugo1, DaNe.Ne, "", ADrugo2, DaNe.Ne, "", ADrugo3, DaNe.Ne, "", ADrugo4, DaNe.Ne, "", ADrugo5, DaNe.Ne, "", "", DaNe.Ne, _
                                    "", "", DaNe.Ne, "", "", "", KomerKup_Obj, "", "", _
                                    KomercKako, "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")

        pregled.FlaOpisi = FlaOpisi
        pregled.Text = PredmetIme
        pregled.OutPutNa = EkranPrinter
        pregled.Orientacija = Orient
        ' The prepared command is handed over here and is not executed in this method. The calls
        ' that follow (PostTekRep, Prikazi, GrpBy, the Excel settings, then Startuvaj) keep the
        ' command before the display order and grouping, and all of these before the start.
        pregled.PostTekRep(Cmd)
        pregled.Prikazi(RedosledPrik)

        ' Grouping follows the customer/object choice made at 86.
        pregled.GrpBy(KomerKup_Obj)

        ' Excel settings: an existing template workbook is edited and saved under a different file
        ' name. Sheet 1 is the target, and clearing, writing and data placement all begin at cell
        ' A2.
        Dim ExcelParamStru1 As New ExcelGenerator.ExcelParamStru
        ExcelParamStru1.SakamIzmena = True
        ExcelParamStru1.FajlIzmena = "C:\Ib\Pivot.xlsx"
        ExcelParamStru1.FajlSave = "C:\Ib\TempPivot.xlsx"
        ExcelParamStru1.SheetZaIzmena = 1
        ExcelParamStru1.SkrijNslKolDali = True
        ExcelParamStru1.SkrijNslRepDali = True

        ExcelParamStru1.SkrijRamki = True
        ExcelParamStru1.KelijaBrisiOd = "A2"
        ExcelParamStru1.StartCell = "A2"
        ExcelParamStru1.StartCellData = "A2"
        pregled.ExcelParamOpc = ExcelParamStru1
        ' Startuvaj runs for every output code. The form is shown afterwards only for "E" or "G",
        ' so any other code, such as a printer code, produces output without opening the form.
        pregled.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then pregled.Show()

    End Sub

#End Region

#End Region


#End Region

End Class
