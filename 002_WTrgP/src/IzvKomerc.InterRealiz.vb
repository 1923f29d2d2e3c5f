' Builds a monthly realization report from a stored procedure and hands it to an IzvPreglKomerc
' report window. It first checks that the required document types and organizational units are
' present. It then picks either the monthly internal-realization procedure or the combined
' external/internal one, and maps each blank filter to DBNull on the command. The filled command,
' the title, the parameter text, the supplier line and the flag descriptions from
' IzvPreglOpisi.PopolniOpisi are passed to the report, which is configured, started and shown on
' screen for output "E" or "G". All state is held in locals, apart from the shared connection cn
' and the TekOpc timeout.
Partial Public Class IzvKomerc


    ''' <summary>
    ''' Takes every filter as a string or a DaNe flag and converts the flags to the "D"/"N" codes
    ''' the procedures expect; a missing required input shows a message through Msg.Por and returns
    ''' without building anything.
    ''' </summary>
    Public Shared Sub InterRealiz(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal GOrgEd As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Konto As String, ByVal Grupa As String, ByVal Podgrupa As String, _
    ByVal Lokacija As String, ByVal KFLok As DaNe, ByVal Brand As String, ByVal ZbBrand As String, ByVal PrikIskl As DaNe, ByVal Drugo1 As String, _
    ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal SifTar As String, ByVal God As String, _
    ByVal Mes As String, ByVal Danok As DaNe, ByVal TipDokInt As String, ByVal TipDokExt As String, ByVal GrpBy As GrupirajPo, ByVal MesRealiz As DaNe)

        Dim cmd As New SqlClient.SqlCommand
        Dim Izv As IzvPreglKomerc
        Dim IzvOpisi As IzvPreglOpisi
        Dim SqlSoDDV As String
        Dim FlagOpisi(), TipD, DoKonto, Iskluci, KFLokacija, GrupiranoPo, SqlProcName, RepName, IzvTit, Parametri As String
        Dim Greski As Greski
        ' These defaults hold unless a flag below changes them: exclusion is "N", prices include
        ' tax ("D"), and grouping is "P" unless per-article grouping is chosen.
        Iskluci = "N"
        SqlSoDDV = "D"
        KFLokacija = ""
        GrupiranoPo = "P"

        ' These names, the title and the "P" orientation belong to the monthly internal mode, and
        ' the MesRealiz = Ne branch below overwrites all four.
        RepName = "crInternaRealiz_ZV"

        SqlProcName = "sp_ZV_InternaRealizacija_Mesecna"
        IzvTit = "Interna realizacija za " & Mes & "/" & God
        DoKonto = ""
        Parametri = ""
        TipD = "P"

        '=====================Oldestvuvanje za TipDokInternal=================================
        If TipDokInt = "" Then
            ' The internal document type is required in both modes, because @TipDokProdInt is
            ' always sent.
            Msg.Por("VnTipDok")
            Exit Sub
        Else
            Parametri = Parametri & "Tip na dok. interno: " & TipDokInt
        End If

        '=====================Oldestvuvanje za TipDokExterna=================================
        If MesRealiz = DaNe.Ne Then
            ' The external document type is required only outside monthly mode, since only that
            ' mode sends @TipDokProdExt.
            If TipDokExt = "" Then
                Msg.Por("VnTipDok")
                Exit Sub
            End If
        End If
        ' This is appended in both modes, so in monthly mode the parameter text can show an empty
        ' external type.
        Parametri = Parametri & vbCrLf & "Tip na dok. eksterno: " & TipDokExt
        '================Oldestvuvanje za Interna organizaciona edinica===================
        If OrgEd.Trim = "" And GOrgEd.Trim = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If


        ' In non-monthly mode the report switches to the external/internal layout, with a title
        ' such as "Realizacija za 5_2023" and "L" orientation.
        If MesRealiz = DaNe.Ne Then
            RepName = "crRealizExtInt_ZV"
            SqlProcName = "sp_ZV_Realizacija"
            IzvTit = "Realizacija za " & Mes & "_" & God
            TipD = "L"

        End If

        If PrikIskl = DaNe.Ne Then
            Iskluci = "D"
        End If
        If KFLok = DaNe.Da Then
            KFLokacija = "D"
        End If
        If Danok = DaNe.Ne Then
            SqlSoDDV = "N"
        End If
        ' Only PoArtkl gives "A"; every other GrupirajPo value keeps "P".
        If GrpBy = GrupirajPo.PoArtkl Then
            GrupiranoPo = "A"
        End If

        If Konto <> "" Then
            Dim BazaK As New BazaKomint
            ' The supplier line is added only when the lookup succeeds; otherwise DoKonto stays
            ' empty and the report simply has no supplier heading.
            If BazaK.Podigni(Konto, PodigniOpcii.Postoecki, Greski) Then
                DoKonto = "Dobavuva~: " & Konto & " " & BazaK.ImeKup & vbCrLf
            End If
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SqlProcName
            .Parameters.Add(New SqlClient.SqlParameter("@TipDokProdInt", TipDokInt))

            ' Monthly mode sends tax and grouping codes, while the other mode sends the external
            ' document type in their place.
            If MesRealiz = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@SoDDV", SqlSoDDV))
                .Parameters.Add(New SqlClient.SqlParameter("@VratiSto", GrupiranoPo))

            Else
                .Parameters.Add(New SqlClient.SqlParameter("@TipDokProdExt", TipDokExt))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Mesec", Mes))
            .Parameters.Add(New SqlClient.SqlParameter("@Godina", God))
            ' Each blank filter is sent as DBNull rather than an empty string, and the same
            ' pattern repeats for every optional filter below.
            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' The single unit is converted to an integer with Konv.ObjVoInt, whereas the group
                ' list @KoiOE is passed as text.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If GOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", GOrgEd))
            End If

            If ArtOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            End If

            If ArtDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
            End If

            If Konto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
            End If

            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If

            If Podgrupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgrupa))
            End If

            If SifTar = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", SifTar))
            End If

            If Lokacija = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokacija))
            End If



            ' This parameter is only ever "D" or DBNull, never "N".
            If KFLokacija = "D" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFLokacija", KFLokacija))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFLokacija", DBNull.Value))
            End If


            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                ' Convert.ToInt32 raises FormatException on a non-numeric brand before the report
                ' object exists.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
            End If

            If ZbBrand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
            End If
            ' Iskluci is always sent as "D" or "N", never DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@Iskluci", Iskluci))
            If Drugo1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If
            If Drugo2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If

            If Drugo3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If

            If Drugo4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If

            If Drugo5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If

        End With



        ' Trim strips the vbCrLf that ends DoKonto and any leading break in Parametri.
        Izv = New IzvPreglKomerc(RepName, SqlProcName, IzvTit, Parametri.Trim, DoKonto.Trim)

        Izv.ImaFlaOpisi = True
        IzvOpisi = New IzvPreglOpisi
        ' Arguments are positional, so the order must match PopolniOpisi exactly; SqlSoDDV and
        ' SifTar sit near the end, just before FlagOpisi.
        IzvPreglOpisi.PopolniOpisi(OrgEd, , GOrgEd, , , , , , , , , ArtOd, ArtDo, , DaNe.Ne, , DaNe.Ne, , DaNe.Ne, , DaNe.Ne, , Grupa, DaNe.Ne, , , DaNe.Ne, Podgrupa, , DaNe.Ne, , , , , , , , Brand, DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , ZbBrand, DaNe.Ne, , , DaNe.Ne, , Lokacija, KFLok, , DaNe.Ne, , DaNe.Ne, , , DaNe.Ne, , Drugo1, DaNe.Ne, , Drugo2, DaNe.Ne, , Drugo3, DaNe.Ne, , Drugo4, DaNe.Ne, , Drugo5, DaNe.Ne, , , DaNe.Ne, , , DaNe.Ne, , , , , , , , , , , , SqlSoDDV, SifTar, DaNe.Ne, , FlagOpisi)
        Izv.FlaOpisi = FlagOpisi
        Izv.Text = IzvTit
        Izv.OutPutNa = EkranPrinter
        Izv.Orientacija = TipD
        ' The command is handed over only after every parameter has been added, so the report runs
        ' with the complete filter set.
        Izv.PostTekRep(cmd)


        Izv.FixniColVoExcel = True

        ' Excel column width is fixed at 4000 once FixniColVoExcel is set.
        Izv.FixSirKolExcel = 4000

        ' Grouping code "P" or "A" tells the report which layout to display.
        Izv.Prikazi(GrupiranoPo)

        Izv.Startuvaj()

        ' Only screen-type outputs "E" and "G" open the window; any other value calls Startuvaj
        ' without Show.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Izv.Show()
        Exit Sub

    End Sub

End Class
