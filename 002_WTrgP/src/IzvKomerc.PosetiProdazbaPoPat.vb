' Turns a set of string filters into a single report run. PosetiProdazbaPoPat looks up names for a
' few filter codes to build header text, then fills a stored-procedure command for
' sp_ProdZalArtPoPatnici with every filter. It hands that command to an IzvPreglKomerc form bound
' to the crPosProdPoPatn layout. Throughout, an empty string means no filter and becomes a
' database NULL. Filter descriptions come from IzvPreglOpisi.PopolniOpisi and are attached to the
' form before it starts, and the form is shown only for the E and G output targets.
Partial Public Class IzvKomerc

#Region "Prodazba po patnici"

    Public Shared Sub PosetiProdazbaPoPat(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal Dat As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, _
             ByVal KupOd As String, ByVal KupDo As String, ByVal Dobav As String, ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, ByVal Brand As String, _
             ByVal Pod1 As String, ByVal Pod2 As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal Pod6 As String, ByVal Pod7 As String, ByVal TipKup As String, _
             ByVal Gradovi As String, ByVal Regioni As String, ByVal Pat As String, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, _
             ByVal Drugo6 As String, ByVal Drugo7 As String)
        Dim gp As New SqlClient.SqlCommand
        Dim clsReport As IzvPreglKomerc
        Dim clsOpisi As IzvPreglOpisi
        Dim strOpisProd As String
        Dim strNaslov As String
        Dim flaOpisi() As String
        Dim lGr As Greski
        Dim StrReport, strOpisKupDob, StrReport1 As String
        ' StrReport names the report layout and StrReport1 the stored procedure; both go to the
        ' IzvPreglKomerc constructor, and StrReport1 is also the command text.
        StrReport = "crPosProdPoPatn"
        StrReport1 = "sp_ProdZalArtPoPatnici"
        strNaslov = "PREGLED NA POSETI I PRODA@BA PO PATNICI"
        ' Both description strings start empty and grow only through the lookups below. Each added
        ' line is prefixed with vbCrLf, and Trim removes the leading break when the text is passed
        ' to the form.
        strOpisProd = ""
        strOpisKupDob = ""

        ' Each lookup runs only for a non-empty code and adds a line only when Podigni returns
        ' True, so an unknown code still filters the data but leaves no header line. For example,
        ' Pod6 "12" found with name "Alfa" adds CrLf & "12  Alfa" with two spaces, while the Drugo
        ' lines use one space.
        If Pod6 <> "" Then
            Dim clsPod6 As New BazaKDrugo6
            If clsPod6.Podigni(Pod6, PodigniOpcii.Postoecki, lGr) Then
                strOpisProd &= vbCrLf & Pod6 & "  " & clsPod6.Ime
            End If
        End If
        If Pod7 <> "" Then
            Dim clsPod7 As New BazaKDrugo7
            If clsPod7.Podigni(Pod7, PodigniOpcii.Postoecki, lGr) Then
                strOpisProd &= vbCrLf & Pod7 & "  " & clsPod7.Ime
            End If
        End If
        ' The two Drugo lookups share the BazaDrugoX class and differ only in KoeDrugo, which is
        ' set to "6" or "7" before Podigni is called.
        If Drugo6 <> "" Then
            Dim clsDrugo6 As New BazaDrugoX
            clsDrugo6.KoeDrugo = "6"
            If clsDrugo6.Podigni(Drugo6, PodigniOpcii.Postoecki, lGr) Then
                strOpisProd &= vbCrLf & Drugo6 & " " & clsDrugo6.Ime
            End If
        End If
        If Drugo7 <> "" Then
            Dim clsDrugo7 As New BazaDrugoX
            clsDrugo7.KoeDrugo = "7"
            If clsDrugo7.Podigni(Drugo7, PodigniOpcii.Postoecki, lGr) Then
                strOpisProd &= vbCrLf & Drugo7 & " " & clsDrugo7.Ime
            End If
        End If
        ' The Dobav code goes into the separate strOpisKupDob text, prefixed by the fa-dob
        ' resource string, and is also sent below as the @Kto parameter.
        If Dobav <> "" Then
            Dim clsKom As New BazaKomint
            If clsKom.Podigni(Dobav, PodigniOpcii.Postoecki, lGr) Then
                strOpisKupDob &= vbCrLf & modPrv.resOpisi.GetStrRob("fa-dob") & Dobav & " " & clsKom.ImeKup
            End If
        End If

        ' Parameter names must match those of sp_ProdZalArtPoPatnici. Each empty filter becomes
        ' DBNull.Value; numeric codes go through Konv.ObjVoInt, dates through Konv.ObjVoDate, and
        ' the rest pass as strings. IIf evaluates both branches, so the conversion also runs on an
        ' empty value and its result is then discarded.
        With gp
            .Connection = cn
            ' The timeout comes from TekOpc.TimeOutGolem rather than the connection default.
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StrReport1
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(Dat = "", DBNull.Value, Konv.ObjVoDate(Dat))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", IIf(KupOd = "", DBNull.Value, KupOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", IIf(KupDo = "", DBNull.Value, KupDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            .Parameters.Add(New SqlClient.SqlParameter("@Kto", IIf(Dobav = "", DBNull.Value, Dobav)))
            .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", IIf(Lokac = "", DBNull.Value, Lokac)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", IIf(Brand = "", DBNull.Value, Konv.ObjVoInt(Brand))))
            .Parameters.Add(New SqlClient.SqlParameter("@Pod1", IIf(Pod1 = "", DBNull.Value, Konv.ObjVoInt(Pod1))))
            .Parameters.Add(New SqlClient.SqlParameter("@Pod2", IIf(Pod2 = "", DBNull.Value, Konv.ObjVoInt(Pod2))))
            .Parameters.Add(New SqlClient.SqlParameter("@Pod3", IIf(Pod3 = "", DBNull.Value, Konv.ObjVoInt(Pod3))))
            .Parameters.Add(New SqlClient.SqlParameter("@Pod4", IIf(Pod4 = "", DBNull.Value, Konv.ObjVoInt(Pod4))))
            .Parameters.Add(New SqlClient.SqlParameter("@Pod5", IIf(Pod5 = "", DBNull.Value, Konv.ObjVoInt(Pod5))))
            .Parameters.Add(New SqlClient.SqlParameter("@Pod6", IIf(Pod6 = "", DBNull.Value, Konv.ObjVoInt(Pod6))))
            .Parameters.Add(New SqlClient.SqlParameter("@Pod7", IIf(Pod7 = "", DBNull.Value, Konv.ObjVoInt(Pod7))))
            .Parameters.Add(New SqlClient.SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
            ' Regioni and Gradovi are added in the reverse of their argument order, which is
            ' harmless because a stored-procedure command binds parameters by name.
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", IIf(Regioni = "", DBNull.Value, Regioni)))
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", IIf(Gradovi = "", DBNull.Value, Gradovi)))
            .Parameters.Add(New SqlClient.SqlParameter("@KoiPat", IIf(Pat = "", DBNull.Value, Pat)))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", IIf(Drugo1 = "", DBNull.Value, Konv.ObjVoInt(Drugo1))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", IIf(Drugo2 = "", DBNull.Value, Konv.ObjVoInt(Drugo2))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", IIf(Drugo3 = "", DBNull.Value, Konv.ObjVoInt(Drugo3))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", IIf(Drugo4 = "", DBNull.Value, Konv.ObjVoInt(Drugo4))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", IIf(Drugo5 = "", DBNull.Value, Konv.ObjVoInt(Drugo5))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", IIf(Drugo6 = "", DBNull.Value, Konv.ObjVoInt(Drugo6))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", IIf(Drugo7 = "", DBNull.Value, Konv.ObjVoInt(Drugo7))))
        End With

        ' The form receives the layout and procedure names, the title, and both description texts
        ' with their leading line break trimmed.
        clsReport = New IzvPreglKomerc(StrReport, StrReport1, strNaslov, strOpisProd.Trim, strOpisKupDob.Trim)
        clsReport.ImaFlaOpisi = True
        clsOpisi = New IzvPreglOpisi
        ' PopolniOpisi takes a long positional list, and most slots are empty strings or DaNe.Ne
        ' for filters this report does not use. Putting a value in the wrong slot shifts every
        ' later argument. flaOpisi is passed in unassigned, and the array it holds afterward is
        ' attached to the form.
        Call IzvPreglOpisi.PopolniOpisi(OrgEd, KoiOE, "", Dat, "", "", "", "", "", "", "", ArtOd, ArtDo, "", DaNe.Ne, KupOd, DaNe.Ne, KupDo, DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, _
            Grupa, "", DaNe.Ne, Podgr, "", DaNe.Ne, TipKup, "", "", "", "", "", "", Brand, DaNe.Ne, "", Pod1, DaNe.Ne, "", Pod2, DaNe.Ne, "", Pod3, DaNe.Ne, _
            "", Pod4, DaNe.Ne, "", Pod5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, Pat, Lokac, DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, Gradovi, "", DaNe.Ne, Regioni, Drugo1, _
            DaNe.Ne, "", Drugo2, DaNe.Ne, "", Drugo3, DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", _
            "", "", "", "", "", "", "", DaNe.Ne, "", flaOpisi, "", "")
        clsReport.FlaOpisi = flaOpisi
        clsReport.Text = strNaslov
        clsReport.OutPutNa = EkranPrinter
        clsReport.Orientacija = "L"
        ' PostTekRep receives the command only after every parameter is added, and it must be
        ' called before Startuvaj.
        clsReport.PostTekRep(gp)
        clsReport.Startuvaj()
        ' Show is called only for the output targets "E" and "G"; any other EkranPrinter value
        ' runs Startuvaj without showing the form.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then clsReport.Show()
    End Sub

#End Region

End Class
