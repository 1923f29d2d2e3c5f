' Builds and launches a tariff-turnover report over material documents and orders, filtered by org
' unit, date ranges, document type and order type. PromTar turns the DaNe options into
' single-letter "D"/"N" codes. It uses direction and item detail to pick the report layout and
' main stored procedure, and fills two header texts from looked-up names. It then prepares
' SqlCommands on the shared connection cn and hands them to one IzvPreglMater in a fixed sequence:
' main command, option codes, subreports (which depend on direction), then Startuvaj and, for
' screen output, Show. Each filter left empty reaches every procedure as DBNull.
Partial Public Class IzvMater

    ''' <summary>
    ''' Every date argument is a string where empty means no bound; any non-empty date must parse
    ''' with Convert.ToDateTime, or the header or parameter code throws. OrgEd, TipDok and TipNal
    ''' are codes that are converted to integers before they are sent. EkranPrinter is passed to the
    ''' report as OutPutNa, and it also decides at the end whether the form is shown.
    ''' </summary>
    Public Shared Sub PromTar(ByVal EkranPrinter As String, ByVal VlIzl As VlezIzlez, ByVal DatOd As String, ByVal DatDo As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal TipDok As String, ByVal PromCeni As DaNe, ByVal Stavki As DaNe, ByVal Danok As DaNe, ByVal Datum As DaNe, ByVal PrikPod1 As DaNe, ByVal OrgEd As String, ByVal KoiOE As String, ByVal TipNal As String, ByVal Podr As Podreduvanje, ByVal KF_TipNal As DaNe)
        Dim cmdPromTarifi As New SqlClient.SqlCommand, cmdAnalTar As New SqlClient.SqlCommand
        Dim cmdProm_Tar_Razl As SqlClient.SqlCommand, cmdProm_Tar_Razl1 As SqlClient.SqlCommand

        Dim RepMtb As IzvPreglMater
        Dim Str1 As String = "", StrZagl As String = ""
        Dim gr As Greski
        Dim RepName, RepCaption As String
        ' Single-letter codes sent to the report and procedures, with "D"/"N" as yes/no. NabCIzl
        ' starts as "B" and becomes "D" only for ordering by document date. prRS and prPromCeni
        ' keep their "D" default if Stavki or PromCeni is neither Da nor Ne.
        Dim prRS As String = "D", prPromCeni As String = "D", DanokRazl As String = "D", DatumRazl As String = "D", PrometRazl As String = "P", PrikPod1RI As String = "N", NabCIzl As String = "B"
        ' "V" for entry and "I" for exit. This choice picks the report name and the whole set of
        ' subreports posted further down.
        Dim VlIzlStr As String = "V"
        Dim NazProc, KFPoTipNal As String
        ' Names of the two subreport procedures passed together to FormirajTabela in the entry
        ' branch. They match the CommandText of the two subreports posted just before that call.
        Dim NazSpoj1 As String = "sp_Anal_MatDok_PoTarifi", NazSpoj2 As String = "sp_PrometTarRazl"

        ' Defaults that the Stavki branch below overwrites. They remain only when Stavki is
        ' neither Da nor Ne.
        RepName = "crPromTarV"
        NazProc = "sp_PrometTarifi"
        RepCaption = "PROMET PO TARIFI"

        ''proverka za vnes na org ed
        If OrgEd = "" AndAlso KoiOE = "" Then
            ' Neither an org unit code nor an org unit list was given, so a message is shown under
            ' the key "VnOrgEd" and nothing is queried or displayed.
            Msg.Por("VnOrgEd")
            Exit Sub
        End If

        ' Any VlIzl other than Izlez keeps the entry code "V".
        If VlIzl = VlezIzlez.Izlez Then
            VlIzlStr = "I"
        End If

        ''poredelba na stored procedurata i sost raporti
        If Danok = DaNe.Ne Then
            ' DanokRazl reaches only RepMtb.PromTar. The tariff-difference subreport always sends
            ' @SoDanok as "D", whatever this option is.
            DanokRazl = "N"
        End If
        If Stavki = DaNe.Ne Then
            DatumRazl = "N"
        End If

        ' PrikPod1RI is the third code handed to RepMtb.PromTar.
        If PrikPod1 = DaNe.Da Then
            PrikPod1RI = "D"
        End If

        ' NabCIzl is sent as @Podred, but only to the item-level procedure, when Stavki is Da.
        If Podr = Podreduvanje.PoDatDok Then
            NabCIzl = "D"
        End If

        ' KFPoTipNal goes as @KFSifra_Nal to every command built below. It also switches the
        ' order-type header wording to "Bez tip na nal.".
        If KF_TipNal = DaNe.Da Then KFPoTipNal = "D" Else KFPoTipNal = "N"

        ' VlIzlStr must already be set here. Example: PromCeni Ne with exit direction and
        ' TekParam.PrikNabCIzl "D" still gives "D"; the same input with entry direction gives "N".
        ' The result goes as @SoNabavna (item level only) and to RepMtb.PromTar.
        If PromCeni = DaNe.Da Then
            prPromCeni = "D"
        ElseIf PromCeni = DaNe.Ne Then
            If TekParam.PrikNabCIzl = "D" AndAlso VlIzlStr = "I" Then
                prPromCeni = "D"
            Else
                prPromCeni = "N"
            End If
        End If

        ' Item level (Da) uses crPromTarV or crPromTarI with sp_PrometTarifi. Summary (Ne) uses
        ' the *Sum layouts with sp_PrometTarifiSum. prRS set here later chooses between
        ' sp_PrometTarRazlDatum and sp_PrometTarRazlSum.
        If Stavki = DaNe.Da Then
            prRS = "D"
            If VlIzlStr = "V" Then
                RepCaption = "PROMET PO TARIFI NA VLEZ"
                RepName = "crPromTarV"
            Else
                RepCaption = "PROMET PO TARIFI NA IZLEZ"
                RepName = "crPromTarI"
            End If
            NazProc = "sp_PrometTarifi"
        ElseIf Stavki = DaNe.Ne Then
            prRS = "N"
            If VlIzlStr = "V" Then
                RepCaption = "PROMET PO TARIFI NA VLEZ"
                RepName = "crPromTarVSum"
            Else
                RepCaption = "PROMET PO TARIFI NA IZLEZ"
                RepName = "crPromTarISum"
            End If
            NazProc = "sp_PrometTarifiSum"
        End If

        ' First line of the Str1 header. When an org unit code is given, the line appears only if
        ' Podigni finds that unit; a failed lookup drops the line but not the filter. Otherwise
        ' the raw KoiOE text is shown when it is not blank.
        If OrgEd <> "" Then
            Dim TabOrgEd As New BazaOrgEd
            If TabOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, gr) Then
                Str1 = "Org.ed.: " & OrgEd & " " & TabOrgEd.ImeOE & vbCrLf
            End If
        Else
            If KoiOE.Trim <> "" Then
                Str1 = "Org.ed.: " & KoiOE & vbCrLf
            End If
        End If

        ' A range line is added only when both ends are present. A one-sided range still filters
        ' the procedures as a parameter but does not appear in the header.
        If Not DatOd = "" And Not DatDo = "" Then
            Str1 = Str1 & "dokument od " & Convert.ToString(Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")) & " do " & Convert.ToString(Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy")) & vbCrLf
        End If

        ' This line has no trailing line break, so it is always the last line of Str1.
        If Not DatNalOd = "" And Not DatNalDo = "" Then
            Str1 = Str1 & "nalog od " & Convert.ToString(Format(Convert.ToDateTime(DatNalOd), "dd/MM/yyyy")) & " do " & Convert.ToString(Format(Convert.ToDateTime(DatNalDo), "dd/MM/yyyy"))
        End If

        ' StrZagl is a second header text, kept separate from Str1 and passed on its own to the
        ' IzvPreglMater constructor. As with the org unit, a code that fails its lookup leaves no
        ' header line.
        If TipDok <> "" Then
            Dim TabDok As New BazaTipDok
            If TabDok.Podigni(TipDok, PodigniOpcii.Postoecki, gr) Then
                StrZagl = StrZagl & "Tip na dok.: " & TipDok & " " & TabDok.ImeDok & vbCrLf
            End If
        End If

        ' The wording follows KF_TipNal, the same flag sent as @KFSifra_Nal, so the header matches
        ' the filter the procedures receive.
        If TipNal <> "" Then
            Dim TabNal As New BazaTipNal
            If TabNal.Podigni(TipNal, PodigniOpcii.Postoecki, gr) Then
                If KF_TipNal = DaNe.Da Then
                    StrZagl = StrZagl & "Bez tip na nal.: " & TipNal & " " & TabNal.ImeNal
                Else
                    StrZagl = StrZagl & "Tip na nal.: " & TipNal & " " & TabNal.ImeNal
                End If
            End If
        End If

        ''VO CRYSTAL

        '-----------------------------------
        With cmdPromTarifi
            ' All commands share the connection cn and the long timeout TekOpc.TimeOutGolem.
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazProc
            ' SqlClient binds stored procedure parameters by name, so the order of Add calls does
            ' not matter. Only the set of names must fit the chosen procedure: @Podred and
            ' @SoNabavna are added for sp_PrometTarifi only, never for the Sum variant.
            .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", VlIzlStr))
            If Stavki = DaNe.Da Then .Parameters.Add(New SqlClient.SqlParameter("@Podred", NabCIzl))
            If Stavki = DaNe.Da Then .Parameters.Add(New SqlClient.SqlParameter("@SoNabavna", prPromCeni))
            If DatNalOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", DBNull.Value))
            End If
            If DatNalDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DBNull.Value))
            End If
            If DatOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatOd)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
            End If
            If DatDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDo)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
            End If
            If TipDok <> "" Then
                ' Document and order type codes go through Konv.ObjVoInt. The org unit uses
                ' Konv.TxtVoInt16 here but Convert.ToInt32 in the later commands, and
                ' Convert.ToInt32 throws on non-numeric text.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Konv.ObjVoInt(TipDok)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", DBNull.Value))
            End If
            If TipNal <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.ObjVoInt(TipNal)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", DBNull.Value))
            End If
            If OrgEd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt16(OrgEd)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            End If
            If KoiOE <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@KFSifra_Nal", KFPoTipNal))
        End With
        '--------------------------------------

        RepMtb = New IzvPreglMater(RepName, NazProc, RepCaption, Str1, StrZagl)
        RepMtb.Text = RepCaption
        RepMtb.OutPutNa = EkranPrinter
        ' The main command is posted first. Then PromTar passes the tax, purchase-price and third
        ' option codes that the layout uses.
        RepMtb.PostTekRep(cmdPromTarifi)
        RepMtb.PromTar(DanokRazl, prPromCeni, PrikPod1RI)

        ' Subreport analysis by tariff, posted for both directions. Filters that this report never
        ' sets (customer, order and document numbers, and @Sifra_Za) are sent explicitly as
        ' DBNull. @PoTarifi and @PoKojDatum are fixed at "D".
        cmdProm_Tar_Razl = New SqlClient.SqlCommand
        With cmdProm_Tar_Razl
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = "sp_Anal_MatDok_PoTarifi"

            If TipNal <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.ObjVoInt(TipNal)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", DBNull.Value))
            End If
            If TipDok = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Konv.ObjVoInt(TipDok)))
            End If
            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
            End If
            If KoiOE <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Od", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Do", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Od", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Do", DBNull.Value))
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDo)))
            End If
            If DatNalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            End If
            If DatNalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", DBNull.Value))
            If VlIzlStr = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", VlIzlStr))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@PoTarifi", "D"))
            .Parameters.Add(New SqlClient.SqlParameter("@PoKojDatum", "D"))
            .Parameters.Add(New SqlClient.SqlParameter("@KFSifra_Nal", KFPoTipNal))
        End With
        ' The second argument names the subreport and repeats the CommandText, the same pairing
        ' used for every PostSubReport call below.
        RepMtb.PostSubReport(cmdProm_Tar_Razl, "sp_Anal_MatDok_PoTarifi")

        cmdProm_Tar_Razl1 = New SqlClient.SqlCommand
        ' For entry, two more subreports are posted, FormirajTabela is called, and then a dated or
        ' summed difference subreport is added. For exit, only sp_Promet_Tarifi_Podelba1 is added.
        ' The same cmdProm_Tar_Razl1 variable is configured differently in each branch.
        If VlIzlStr = "V" Then
            With cmdProm_Tar_Razl1
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .CommandText = "sp_PrometTarRazl"

                If OrgEd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
                End If
                If KoiOE <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
                End If
                ' This procedure takes a single @Datum_Od/@Datum_Do pair built from the document
                ' dates. Order dates are not passed to it.
                If DatOd <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
                End If
                If DatDo <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
                End If
                ' The article range is always open, @SoDanok is always "D" and @PoDatum is always
                ' "N", whatever options the user chose.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@SoDanok", "D"))
                .Parameters.Add(New SqlClient.SqlParameter("@PoDatum", "N"))
                .Parameters.Add(New SqlClient.SqlParameter("@KFSifra_Nal", KFPoTipNal))
            End With

            RepMtb.PostSubReport(cmdProm_Tar_Razl1, "sp_PrometTarRazl")
            ' FormirajTabela runs only after both procedures named in NazSpoj1 and NazSpoj2 have
            ' been posted as subreports. The cmdAnalTar subreport is posted after it.
            RepMtb.FormirajTabela(NazSpoj1, NazSpoj2)

            ' cmdAnalTar uses TekOpc.TimeOutGolem, like the other commands.
            With cmdAnalTar
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                ' prRS follows Stavki: item level gives the dated procedure and summary gives the
                ' summed one. Example: Stavki Ne makes prRS "N", so sp_PrometTarRazlSum is both
                ' the CommandText and the subreport name below.
                If prRS = "D" Then
                    .CommandText = "sp_PrometTarRazlDatum"
                Else
                    .CommandText = "sp_PrometTarRazlSum"
                End If
                .Parameters.Clear()
                If OrgEd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
                End If
                If KoiOE <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
                End If
                If DatOd <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
                End If
                If DatDo <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@KFSifra_Nal", KFPoTipNal))
            End With
            ' The subreport name must match the CommandText chosen above, so the same prRS test is
            ' repeated here.
            If prRS = "D" Then
                RepMtb.PostSubReport(cmdAnalTar, "sp_PrometTarRazlDatum")
            Else
                RepMtb.PostSubReport(cmdAnalTar, "sp_PrometTarRazlSum")
            End If

        Else
            With cmdProm_Tar_Razl1
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                ' The exit-side split procedure takes document and order date ranges separately,
                ' plus @Sifra_Pat, which the entry side never sends. It has @PoTarifi but no
                ' @PoKojDatum.
                .CommandText = "sp_Promet_Tarifi_Podelba1"

                If TipNal <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.ObjVoInt(TipNal)))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", DBNull.Value))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Od", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal_Do", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Od", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok_Do", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value))
                If TipDok = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Konv.ObjVoInt(TipDok)))
                End If
                If OrgEd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(OrgEd)))
                End If
                If KoiOE <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
                End If
                If DatOd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatOd)))
                End If
                If DatDo = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDo)))
                End If
                If DatNalOd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
                End If
                If DatNalDo = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
                End If
                If VlIzlStr = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", VlIzlStr))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@PoTarifi", "D"))
                .Parameters.Add(New SqlClient.SqlParameter("@KFSifra_Nal", KFPoTipNal))
            End With

            RepMtb.PostSubReport(cmdProm_Tar_Razl1, "sp_Promet_Tarifi_Podelba1")

        End If


        ' Startuvaj runs only after the main command and every subreport for the chosen direction
        ' have been posted.
        RepMtb.Startuvaj()

        ' Only "E" and "G" open the form here. Any other EkranPrinter value leaves the output to
        ' the OutPutNa setting given earlier.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            RepMtb.Show()
        End If


    End Sub


End Class
