' Two shared report launchers. Each builds a stored-procedure command on the shared connection cn,
' passes it to a report form and starts the report. ProdKategKup turns a long list of string
' filters into parameters, sending an empty string as database NULL. It also builds a second
' heading from the names of the APod6 and APod7 codes and adds a set of filter descriptions.
' PreglAnalAkt passes only SifPat and a date range. In both, the form is shown only when the
' output target is E or G.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource

Partial Public Class IzvKomerc


#Region "ProdKategKup"
    ''' <summary>
    ''' Every filter arrives as a string, and an empty string means no filter. Numeric codes go
    ''' through Konv.ObjVoInt, the two dates go through Konv.ObjVoDate, and the remaining codes are
    ''' sent as text.
    ''' </summary>
    Public Shared Sub ProdKategKup(ByVal EkranPrinter As String, ByVal OrgEd As String, _
 ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, _
 ByVal ArtOd As String, ByVal ArtDo As String, _
 ByVal Kup As String, ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, _
 ByVal TipDokProd As String, ByVal Brand As String, _
 ByVal ZBrand As String, ByVal APod1 As String, ByVal APod2 As String, ByVal APod3 As String, _
 ByVal APod4 As String, ByVal APod5 As String, _
 ByVal KPod1 As String, ByVal KPod2 As String, ByVal KPod3 As String, ByVal KPod4 As String, _
 ByVal KPod5 As String, ByVal KPod6 As String, ByVal KPod7 As String, ByVal Gradovi As String, ByVal Regioni As String, _
 ByVal SifTip As String, _
 ByVal Tipkup As String, ByVal SifPat As String, ByVal KomercKako As String, ByVal Nivo As String, _
 ByVal APod6 As String, ByVal APod7 As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim RepSet As IzvPreglMater
        Dim flaOpisi() As String
        Dim NazlPod2 As String
        Dim OpiIzv As IzvPreglOpisi

        Dim CrDBSetName As String = "crProdKategKup"
        Dim cmdSQL As String = "sp_ProdazbaKategorizacijaKup"
        Dim TitlIzv As String = "PRODA@BA PO KATEGORIZACIJA NA KUPUVA^I"
        Dim Pom As String
        Dim Greski As Greski

        ' NazlPod2 becomes the report's second heading; it stays empty unless the APod6 or APod7
        ' code is found.
        NazlPod2 = ""

        'Primer:
        'strTitle = "Pri prodazba da nema nula"
        'NazlPod2 = "Ja ima momentalno na zaliha vo: " + cmbDrg.Text + ", " + cmbLokac.Text
        Pom = ""

        Dim KaMater As BazaDrugoX
        ' Each code is looked up with Podigni, and when it is found its code, two spaces and its
        ' name are appended. If both codes are found, the two parts are joined by CR LF. If only
        ' APod7 is found, the heading begins with that line break.
        If APod6 <> "" Then
            KaMater = New BazaDrugoX
            KaMater.KoeDrugo = "6"
            If KaMater.Podigni(APod6, PodigniOpcii.Postoecki, Greski) Then NazlPod2 = APod6 + "  " + KaMater.Ime
        End If
        If APod7 <> "" Then
            KaMater = New BazaDrugoX
            KaMater.KoeDrugo = "7"
            If KaMater.Podigni(APod7, PodigniOpcii.Postoecki, Greski) Then NazlPod2 = NazlPod2 + Chr(13) + Chr(10) + APod7 + "  " + KaMater.Ime
        End If


        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = cmdSQL
            ' IIf evaluates both branches, so the conversion still runs when the input is empty;
            ' only the empty case picks DBNull. The chosen value is passed as Object, so the
            ' parameter type follows the value.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(OrgEd = "", System.DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", IIf(KoiOE = "", System.DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", IIf(DatOd = "", System.DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", IIf(DatDo = "", System.DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", IIf(TipDokProd = "", System.DBNull.Value, TipDokProd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(Kup = "", System.DBNull.Value, Kup)))


            ' KPod1 to KPod7 are converted to integers, and each empty one becomes NULL.
            .Parameters.Add(New SqlClient.SqlParameter("@KPod1", IIf(KPod1 = "", System.DBNull.Value, Konv.ObjVoInt(KPod1))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod2", IIf(KPod2 = "", System.DBNull.Value, Konv.ObjVoInt(KPod2))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod3", IIf(KPod3 = "", System.DBNull.Value, Konv.ObjVoInt(KPod3))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod4", IIf(KPod4 = "", System.DBNull.Value, Konv.ObjVoInt(KPod4))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod5", IIf(KPod5 = "", System.DBNull.Value, Konv.ObjVoInt(KPod5))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod6", IIf(KPod6 = "", System.DBNull.Value, Konv.ObjVoInt(KPod6))))
            .Parameters.Add(New SqlClient.SqlParameter("@KPod7", IIf(KPod7 = "", System.DBNull.Value, Konv.ObjVoInt(KPod7))))
            ' Gradovi and Regioni are passed as text, unchanged.
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", IIf(Gradovi = "", System.DBNull.Value, Gradovi)))
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", IIf(Regioni = "", System.DBNull.Value, Regioni)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", IIf(SifTip = "", System.DBNull.Value, Konv.ObjVoInt(SifTip))))

            .Parameters.Add(New SqlClient.SqlParameter("@TipKup", IIf(Tipkup = "", System.DBNull.Value, Tipkup)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", IIf(Nivo = "", System.DBNull.Value, Nivo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", IIf(SifPat = "", System.DBNull.Value, SifPat)))
            .Parameters.Add(New SqlClient.SqlParameter("@KomercKako", IIf(KomercKako = "", System.DBNull.Value, KomercKako)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", System.DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", System.DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", IIf(Lokac = "", System.DBNull.Value, Lokac)))

            ' APod6 and APod7 go to the procedure as integers, in addition to feeding the heading
            ' built above.
            .Parameters.Add(New SqlClient.SqlParameter("@APod1", IIf(APod1 = "", System.DBNull.Value, Konv.ObjVoInt(APod1))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod2", IIf(APod2 = "", System.DBNull.Value, Konv.ObjVoInt(APod2))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod3", IIf(APod3 = "", System.DBNull.Value, Konv.ObjVoInt(APod3))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod4", IIf(APod4 = "", System.DBNull.Value, Konv.ObjVoInt(APod4))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod5", IIf(APod5 = "", System.DBNull.Value, Konv.ObjVoInt(APod5))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod6", IIf(APod6 = "", System.DBNull.Value, Konv.ObjVoInt(APod6))))
            .Parameters.Add(New SqlClient.SqlParameter("@APod7", IIf(APod7 = "", System.DBNull.Value, Konv.ObjVoInt(APod7))))

            ' Brand is sent as @Sifra_Drg and ZBrand as @Sifra_Drg1, while Grupa and Podgr stay
            ' text.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", IIf(Brand = "", System.DBNull.Value, Konv.ObjVoInt(Brand))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg1", IIf(ZBrand = "", System.DBNull.Value, Konv.ObjVoInt(ZBrand))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", IIf(Grupa = "", System.DBNull.Value, Grupa)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(Podgr = "", System.DBNull.Value, Podgr)))



        End With

        ' The form receives the Crystal dataset name, the procedure name, the title, the APod
        ' heading and an empty Pom.
        RepSet = New IzvPreglMater(CrDBSetName, cmdSQL, TitlIzv, NazlPod2, Pom)
        RepSet.ImaFlaOpisi = True

        OpiIzv = New IzvPreglOpisi
        ' Arguments are positional, so moving one shifts every later filter into the wrong slot.
        ' Most filters are paired with DaNe.Ne, and many slots are left empty. flaOpisi has no
        ' value before this call and is assigned to the form right after it, so the form gets
        ' whatever the call leaves in it.
        Call IzvPreglOpisi.PopolniOpisi(OrgEd, _
                                        "", KoiOE, _
                                            DatOd, _
                                            DatDo, "", "", "", "", "", "", _
                                            ArtOd, ArtDo, _
                                            Kup, DaNe.Ne, _
                                            "", DaNe.Ne, "", DaNe.Ne, _
                                            "", DaNe.Ne, "", "", DaNe.Ne, _
                                            Grupa, "", DaNe.Ne, _
                                            Podgr, Tipkup, DaNe.Ne, _
                                            "", "", "", _
                                            TipDokProd, "", "", "", _
                                            Brand, DaNe.Ne, "", KPod1, DaNe.Ne, "", KPod2, DaNe.Ne, "", KPod3, DaNe.Ne, "", KPod4, DaNe.Ne, "", KPod5, DaNe.Ne, "", ZBrand, DaNe.Ne, "", SifPat, DaNe.Ne, "", Lokac, DaNe.Ne, Nivo, DaNe.Ne, "", DaNe.Ne, Gradovi, Regioni, DaNe.Ne, "", APod1, DaNe.Ne, "", APod2, DaNe.Ne, "", APod3, DaNe.Ne, "", APod4, DaNe.Ne, "", APod5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", KomercKako, "", "", "", "", "", "", DaNe.Ne, _
                                            "", _
                                            flaOpisi, _
                                            "", "")
        With RepSet

            .FlaOpisi = flaOpisi

            .Text = TitlIzv
            .OutPutNa = EkranPrinter
            ' The report uses portrait orientation. PostTekRep hands over the command before
            ' Startuvaj runs the report.
            .Orientacija = "P"
            .PostTekRep(cmd)
            .Startuvaj()
            ' Only E and G show the form; for any other target the form is not shown after
            ' Startuvaj.
            If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
        End With
    End Sub
#End Region

#Region "PreglAnalAkt"

    ''' <summary>
    ''' The title and headings are empty. Unlike ProdKategKup, this sets no orientation and no
    ''' filter descriptions.
    ''' </summary>
    Public Shared Sub PreglAnalAkt(ByVal EkranPrinter As String, _
                            ByVal SifPat As String, _
                            ByVal DatOd As Date, ByVal DatDo As Date)
        Dim cmd As New SqlClient.SqlCommand
        Dim RepSet As IzvPreglKomerc
        Dim CrDBSetName As String = "crPodgNaracPecati"
        Dim cmdSQL As String = "sp_PreglAktivnostiAnaliza"
        Dim TitlIzv As String = ""
        Dim NazlPod2 As String = ""
        Dim Podnaslov As String = ""
        Dim Podn1 As String = ""
        Dim Podn2 As String = ""

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = cmdSQL
            ' An empty SifPat becomes NULL, while the two Date values are always sent.
            If SifPat = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", SifPat))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DatOd))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DatDo))

        End With

        ' This report uses IzvPreglKomerc with the crPodgNaracPecati dataset rather than
        ' IzvPreglMater.
        RepSet = New IzvPreglKomerc(CrDBSetName, cmdSQL, TitlIzv, NazlPod2, Podnaslov)
        With RepSet
            .Text = TitlIzv
            .OutPutNa = EkranPrinter

            .PostTekRep(cmd)
            .Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then .Show()
        End With
    End Sub
#End Region

End Class
