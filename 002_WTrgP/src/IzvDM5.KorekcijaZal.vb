' Opens report forms. Each shared method turns the caller's filter choices into one or two header
' texts and a stored-procedure SqlCommand on the shared connection cn, then passes both to a new
' IzvPreglDM5 form. Every method follows the same order: choose the procedure, the title and the
' template key; build the header strings; set up the command and its parameters; create the form;
' set Text and OutPutNa; hand over the command with PostTekRep; run Startuvaj, sometimes with a
' layout key. The form is shown only for output "E" or "G", except in PreglFiskProm. Empty filters
' are either sent as DBNull or left out of the command, depending on the method.
Partial Public Class IzvDM5


    ''' <summary>
    ''' Opens the corrective stock-count report for one organisational unit. Each DaNe option
    ''' becomes a "D"/"N" flag parameter, and each option's date is sent to the procedure whether or
    ''' not its flag is on. An empty OrgEd stops the method before any query runs.
    ''' </summary>
    Public Shared Sub KorekcijaZal(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal PrikNegZal As DaNe, _
                          ByVal PrikNemaProd As DaNe, ByVal DatNemaProdDo As String, ByVal DatBileNaSostDo As String, ByVal DatBroeniPo As String, _
                          ByVal PrikNulaZal As DaNe, ByVal DatPromPo As String, _
                          ByVal PrikNaZalE As DaNe, ByVal DatNebroenPo As String, _
                          ByVal PrikNoviArt As DaNe, ByVal DatVlezPo As String)


        Dim cmd As New SqlClient.SqlCommand
        Dim rep As IzvPreglDM5
        Dim OpEdi As String
        Dim TestiGreska, TestiOdd As String
        Dim EkOpis, PomGreska As String
        Dim repIme As String
        Dim ProcName As String

        Dim Podzl As Greski

        ProcName = "sp_sm_KorektivnoBroenjeZaliha"
        repIme = resOpisi.GetStrRob("rt-korekcija-zaliha").ToUpper
        TestiOdd = "crKorekcijaZal"
        TestiGreska = ""
        EkOpis = ""
        OpEdi = ""

        ' Every flag starts as "N". Only the matching option switches it to "D", so the procedure
        ' always gets an explicit value for all five flags.
        Dim NegZal1, NemaProdPoDatum2, ImaPrometPoDatum3, NebroenPoDatum4, NoviArtPoDatum5 As String
        NegZal1 = "N" : NemaProdPoDatum2 = "N" : ImaPrometPoDatum3 = "N" : NebroenPoDatum4 = "N" : NoviArtPoDatum5 = "N"


        ' Shows the "VnOrgEd" message and returns with no form opened. Because of this guard, the
        ' integer conversion of OrgEd further down never sees an empty string.
        If OrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        If PrikNegZal = DaNe.Da Then NegZal1 = "D"

        Dim obj As New BazaOrgEd : Podzl = Nothing
        ' If the unit cannot be loaded, OpEdi stays empty. The date lines below then start with a
        ' line break, which the Trim in the form's constructor call removes.
        If obj.Podigni(OrgEd, PodigniOpcii.Postoecki, Podzl) Then
            OpEdi = OrgEd & " " & obj.ImeOE
        End If

        ' Za broeni
        If PrikNemaProd = DaNe.Da Then
            ' These three dates go into the first header only when the no-sales option is on.
            NemaProdPoDatum2 = "D"
            OpEdi = OpEdi & vbCrLf & resOpisi.GetStrRob("nema-prod-podatum") & Konv.ObjVoDate(DatNemaProdDo)
            OpEdi = OpEdi & vbCrLf & resOpisi.GetStrRob("bile-na-sost-na") & Konv.ObjVoDate(DatBileNaSostDo)
            OpEdi = OpEdi & vbCrLf & resOpisi.GetStrRob("iskl-broeni-po") & Konv.ObjVoDate(DatBroeniPo)
        End If
        ' Za prometot
        If PrikNulaZal = DaNe.Da Then
            ImaPrometPoDatum3 = "D"
            ' This assignment replaces EkOpis rather than appending to it. It is the first block
            ' that writes EkOpis, so nothing is lost. When this option is off, the appended lines
            ' below start with vbCrLf, and EkOpis.Trim strips that break.
            EkOpis = resOpisi.GetStrRob("ima-prom-po") & Konv.ObjVoDate(DatPromPo)
        End If
       
        ' Vo tabelac ima nulta zal pa debitiral na nekoja znazu ama ostanal neka partija do krajot na peridot
        If PrikNaZalE = DaNe.Da Then
            '  Za na ekran
            NebroenPoDatum4 = "D"
            EkOpis = EkOpis & vbCrLf & resOpisi.GetStrRob("nebroeni-po") & Konv.ObjVoDate(DatNebroenPo)
        End If

        ' Za novi artikli
        If PrikNoviArt = DaNe.Da Then
            '  Za na ekran
            NoviArtPoDatum5 = "D"
            EkOpis = EkOpis & vbCrLf & resOpisi.GetStrRob("vlez-po-datum") & Konv.ObjVoDate(DatVlezPo)
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ProcName
            ' OrgEd is converted to an integer. The guard above ensures it is not empty.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Konv.ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@NegZal1", NegZal1))
            '  PRIKAZ NA ARTIKLI BEZ PRODAZBA
            .Parameters.Add(New SqlClient.SqlParameter("@NaZalihaBezProd2", NemaProdPoDatum2))
            ' The date goes to the procedure even when its flag is "N". For example, with
            ' PrikNemaProd = Ne, @NaZalihaBezProd2 is "N" but @NemaProdPoDatum2 still carries
            ' Konv.ObjVoDate(DatNemaProdDo).
            .Parameters.Add(New SqlClient.SqlParameter("@NemaProdPoDatum2", Konv.ObjVoDate(DatNemaProdDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@BileNaSostNaDatum2", Konv.ObjVoDate(DatBileNaSostDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@IskluciBroeniPo2", Konv.ObjVoDate(DatBroeniPo)))

            '  Prikaz na artukli so prometot 0
            .Parameters.Add(New SqlClient.SqlParameter("@NulaZaliha3", ImaPrometPoDatum3))
            .Parameters.Add(New SqlClient.SqlParameter("@ImaPrometPoDatum3", Konv.ObjVoDate(DatPromPo)))

            '  Novi artikli po Datum
            .Parameters.Add(New SqlClient.SqlParameter("@NoviArtikli5", NoviArtPoDatum5))
            .Parameters.Add(New SqlClient.SqlParameter("@PrvVlezPoDatum5", Konv.ObjVoDate(DatVlezPo)))


            '  Prikaz na artikli vo tabelac ima zaliha ama nema debitiranje od nekoj  
            .Parameters.Add(New SqlClient.SqlParameter("@NaZalihaNeBroen4", NebroenPoDatum4))
            .Parameters.Add(New SqlClient.SqlParameter("@NeBroenPoDatum4", Konv.ObjVoDate(DatNebroenPo)))

        End With

        ' The form takes the template key, the procedure, the title, and then the two header
        ' texts. OpEdi holds the unit and no-sales dates; EkOpis holds the other option dates.
        rep = New IzvPreglDM5(TestiOdd, ProcName, repIme, OpEdi.Trim, EkOpis.Trim)
        rep.Text = repIme  ' prebacen zatoa sto gi zema i go snema krajniot dijalog
        rep.OutPutNa = EkranPrinter
        ' The command is handed over before Startuvaj. Every method in this class keeps this
        ' order.
        rep.PostTekRep(cmd)
        rep.Startuvaj()

        ' For any other output value, Startuvaj runs but the form is never shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If

    End Sub

    ''' <summary>
    ''' Opens the history of purchase-price changes. The article, the date range and the operator
    ''' are all optional. An empty article or operator, or SiteDatVnes = True, sends DBNull for that
    ''' filter.
    ''' </summary>
    Public Shared Sub PreglEffNabCeni(ByVal EkranPrinter As String, ByVal wSifArt As String, ByVal SiteDatVnes As _
                                      Boolean, ByVal DatVnesOd As DateTime, ByVal DatVnesDo As DateTime, ByVal KojOperator As String)

        Dim cmd As New SqlClient.SqlCommand
        Dim rep As IzvPreglDM5
        Dim OpEdi As String
        Dim TestiGreska, TestiOdd As String
        Dim EkOpis, PomGreska As String
        Dim repIme As String
        Dim ProcName As String

        ProcName = "sp_PregledCeniArtEff"
        repIme = "ISTORIJA NA PROMENA NA AKTUELNI NABAVNI CENI"
        TestiOdd = "crNemaTakov"
        TestiGreska = ""
        EkOpis = ""
        PomGreska = ""

        If wSifArt = "" Then
            OpEdi = ""
        Else
            ' The header shows the article code, and the name from BazaArtikl.ImeDaj on the next
            ' line.
            OpEdi = "Artikl: " & wSifArt & vbCrLf & BazaArtikl.ImeDaj(wSifArt)
        End If
        ' PomGreska carries the period text only when a range was chosen. With SiteDatVnes the
        ' second header stays empty.
        If SiteDatVnes = True Then
            PomGreska = ""
        Else
            PomGreska = "za period: " & DatVnesOd.ToShortDateString & " - " & DatVnesDo.ToShortDateString

        End If
       
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ProcName
            ' IIf evaluates both branches and returns Object. A DBNull or the actual value
            ' therefore reaches SqlParameter, which infers the type from it.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", IIf(wSifArt = "", DBNull.Value, wSifArt)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(SiteDatVnes = True, DBNull.Value, DatVnesOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(SiteDatVnes = True, DBNull.Value, DatVnesDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Operator", IIf(KojOperator = "", DBNull.Value, KojOperator)))
        End With
        rep = New IzvPreglDM5(TestiOdd, ProcName, repIme, OpEdi.Trim, PomGreska.Trim)
        rep.Text = repIme  ' prebacen zatoa sto gi zema i go snema krajniot dijalog
        rep.OutPutNa = EkranPrinter
        rep.PostTekRep(cmd)
        ' A single-article run uses layout key "1". A run over all articles uses the default
        ' layout.
        If wSifArt = "" Then
            rep.Startuvaj()
        Else
            rep.Startuvaj("1")
        End If
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If

    End Sub

    Public Shared Sub MaticArtKontrVnesDM5(ByVal EkranPrinter As String, ByVal SiteDatVnes As Boolean,
                                           ByVal DatVnesOd As Date, ByVal DatVnesDo As Date,
                                           ByVal SiteDatIzm As Boolean, ByVal DatIzmOd As Date, ByVal DatIzmDo As Date,
                                           ByVal PoDatVnes As Boolean, ByVal PoDatIzm As Boolean, ByVal KojOperator As String, ByVal wSkraten As Boolean,
                                           ByVal wDobav As String)

        Dim cmd As New SqlClient.SqlCommand
        Dim rep As IzvPreglDM5
        Dim OpEdi As String
        Dim TestiGreska, TestiOdd As String
        Dim EkOpis, PomGreska As String
        Dim repIme As String
        Dim ProcName As String

        ProcName = "sp_Matic_Artikli_KontrVnes_DM5"
        repIme = resOpisi.GetStrRob("rt-matic-art-dm5").ToUpper
        TestiOdd = "crNemaTakov"
        TestiGreska = ""
        EkOpis = ""
        PomGreska = ""

        ' Only PoDatVnes decides the header. When it is False, the change-date text and range are
        ' shown even if PoDatIzm is also False. For example, PoDatVnes = False with SiteDatIzm =
        ' True gives the "po-dat-izm" text and the "p-check" text.
        If PoDatVnes = True Then
            EkOpis = resTek.GetStrRob("po-dat-vnes")
            If SiteDatVnes = True Then
                PomGreska = resTek.GetStrRob("p-check")
            Else
                PomGreska = DatVnesOd.ToShortDateString & " - " & DatVnesDo.ToShortDateString
            End If
        Else
            EkOpis = resTek.GetStrRob("po-dat-izm")
            If SiteDatIzm = True Then
                PomGreska = resTek.GetStrRob("p-check")
            Else
                PomGreska = DatIzmOd.ToShortDateString & " - " & DatIzmDo.ToShortDateString
            End If
        End If

        ' A supplier line with its name from BazaKomint.ImeDaj is added only when a supplier code
        ' is given.
        If wDobav <> "" Then
            EkOpis = EkOpis & vbCrLf & "Dobav:" & wDobav & ": " & BazaKomint.ImeDaj(wDobav)
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ProcName
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Vnes_Od", IIf(SiteDatVnes = True, DBNull.Value, DatVnesOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Vnes_Do", IIf(SiteDatVnes = True, DBNull.Value, DatVnesDo)))
            ' Booleans become "D"/"N" strings, the same convention used by the other flag
            ' parameters in this class.
            .Parameters.Add(New SqlClient.SqlParameter("@PoDatVnes", IIf(PoDatVnes, "D", "N")))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Izm_Od", IIf(SiteDatIzm = True, DBNull.Value, DatIzmOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Izm_Do", IIf(SiteDatIzm = True, DBNull.Value, DatIzmDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@PoDatIzm", IIf(PoDatIzm, "D", "N")))
            .Parameters.Add(New SqlClient.SqlParameter("@Operator", IIf(KojOperator = "", DBNull.Value, KojOperator)))
            ' Without a supplier, @Kto is left out of the command entirely rather than sent as
            ' DBNull.
            If wDobav <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", wDobav))
            End If
        End With
        ' Here the date text PomGreska is the first header and the date-mode description is the
        ' second.
        rep = New IzvPreglDM5(TestiOdd, ProcName, repIme, PomGreska.Trim, EkOpis.Trim)
        rep.Text = repIme  ' prebacen zatoa sto gi zema i go snema krajniot dijalog
        rep.OutPutNa = EkranPrinter
        rep.PostTekRep(cmd)
        ' wSkraten selects the "skraten" layout. Otherwise Startuvaj runs with no key.
        If wSkraten = True Then
            rep.Startuvaj("skraten")
        Else
            rep.Startuvaj()
        End If

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If

    End Sub

    ''' <summary>
    ''' Opens the import commissioning check for one order number. The number is passed as given,
    ''' including an empty string, because there is no guard.
    ''' </summary>
    Public Shared Sub KontrKomis(ByVal EkranPrinter As String, ByVal wBrojDok As String)

        Dim cmd As New SqlClient.SqlCommand
        Dim rep As IzvPreglDM5
        Dim OpEdi As String
        Dim TestiGreska, TestiOdd As String
        Dim EkOpis, PomGreska As String
        Dim repIme As String
        Dim ProcName As String

        ProcName = "sp_sm_vm_kontrkomis"
        repIme = "KONTROLA KOMISIONIRANJA UVOZA PO ARTIKLIMA"
        TestiOdd = "crNemaTakov"
        TestiGreska = ""
        EkOpis = ""
        PomGreska = ""

        ' This replaces the empty value set just above. The order number is the only header
        ' content.
        PomGreska = "Po broju narudzbe: " & wBrojDok

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ProcName
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", wBrojDok))
        End With
        rep = New IzvPreglDM5(TestiOdd, ProcName, repIme, PomGreska.Trim, EkOpis.Trim)
        rep.Text = repIme  ' prebacen zatoa sto gi zema i go snema krajniot dijalog
        rep.OutPutNa = EkranPrinter
        rep.PostTekRep(cmd)
        rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If

    End Sub

    ''' <summary>
    ''' Opens the purchase-value review with optional dates, unit and supplier. Each empty filter is
    ''' sent as DBNull, and the loaded names are shown in the second header.
    ''' </summary>
    Public Shared Sub PreglNabVred(ByVal EkranPrinter As String, ByVal DatOd As String,
                                   ByVal DatDo As String, ByVal OrgEd As String,
                                   ByVal Dob As String)

        Dim cmd As New SqlClient.SqlCommand
        Dim rep As IzvPreglDM5
        Dim OpEdi As String
        Dim TestiGreska, TestiOdd As String
        Dim EkOpis, PomGreska As String
        Dim repIme As String
        Dim ProcName As String
        Dim Podzl As Greski

        ProcName = "nekoja procedura"
        repIme = resOpisi.GetStrRob("rt-preglnabvr_dm").ToUpper
        TestiOdd = "crNemaTakov"
        TestiGreska = ""
        EkOpis = ""
        PomGreska = ""

        ' The period text is built only when DatOd is set, but it also converts DatDo. DatDo is
        ' checked on its own only when the parameters are built.
        If DatOd <> "" Then PomGreska = resOpisi.GetStrRob("p-od") & Konv.ObjVoDate(DatOd) & resOpisi.GetStrRob("p-do") & Konv.ObjVoDate(DatDo)
        ' If the unit cannot be loaded, its line is left out. A supplier line then starts with
        ' vbCrLf, which EkOpis.Trim removes.
        If OrgEd <> "" Then
            Dim obj As BazaOrgEd
            obj = New BazaOrgEd : Podzl = Nothing
            If obj.Podigni(OrgEd, PodigniOpcii.Postoecki, Podzl) Then
                EkOpis = OrgEd & " " & obj.ImeOE
            End If
        End If
        If Dob <> "" Then
            Dim obj As BazaKomint
            obj = New BazaKomint : Podzl = Nothing
            If obj.Podigni(Dob, PodigniOpcii.Postoecki, Podzl) Then
                EkOpis = EkOpis & vbCrLf & Dob & " " & obj.ImeKup
            End If
        End If
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ProcName
            ' DatOd and DatDo are tested separately, so a range can be sent with only one end set
            ' and the other as DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dob", IIf(Dob = "", DBNull.Value, Dob)))
        End With
        rep = New IzvPreglDM5(TestiOdd, ProcName, repIme, PomGreska.Trim, EkOpis.Trim)
        rep.Text = repIme  ' prebacen zatoa sto gi zema i go snema krajniot dijalog
        rep.OutPutNa = EkranPrinter
        rep.PostTekRep(cmd)
        rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If

    End Sub

    ''' <summary>
    ''' Opens turnover by day, unit and payment method. It works like PreglNabVred, with the payment
    ''' method in place of the supplier. Both the unit code and the payment-method code are
    ''' converted to integers before sending.
    ''' </summary>
    Public Shared Sub PromDenOrgN(ByVal EkranPrinter As String, ByVal DatOd As String,
                                  ByVal DatDo As String, ByVal OrgEd As String,
                                  ByVal SifNac As String)

        Dim cmd As New SqlClient.SqlCommand
        Dim rep As IzvPreglDM5
        Dim OpEdi As String
        Dim TestiGreska, TestiOdd As String
        Dim EkOpis, PomGreska As String
        Dim repIme As String
        Dim ProcName As String
        Dim Podzl As Greski

        ProcName = "sp_Promet_Denovi_Org_NacPlak"
        repIme = resOpisi.GetStrRob("rt-prom-den-org-nac").ToUpper
        TestiOdd = "crPromDenOrgNacDM"
        TestiGreska = ""
        EkOpis = ""
        PomGreska = ""

        If DatOd <> "" Then PomGreska = resOpisi.GetStrRob("p-od") & Konv.ObjVoDate(DatOd) & resOpisi.GetStrRob("p-do") & Konv.ObjVoDate(DatDo)
        If OrgEd <> "" Then
            Dim obj As BazaOrgEd
            obj = New BazaOrgEd : Podzl = Nothing
            If obj.Podigni(OrgEd, PodigniOpcii.Postoecki, Podzl) Then
                EkOpis = OrgEd & " " & obj.ImeOE
            End If
        End If
        ' The payment-method name comes from BazaNacPlak. When the lookup fails, the line is
        ' skipped.
        If SifNac <> "" Then
            Dim obj As BazaNacPlak
            obj = New BazaNacPlak : Podzl = Nothing
            If obj.Podigni(SifNac, PodigniOpcii.Postoecki, Podzl) Then
                EkOpis = EkOpis & vbCrLf & SifNac & " " & obj.ImeNac
            End If
        End If
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ProcName
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nac", IIf(SifNac = "", DBNull.Value, Konv.ObjVoInt(SifNac))))
        End With
        rep = New IzvPreglDM5(TestiOdd, ProcName, repIme, PomGreska.Trim, EkOpis.Trim)
        rep.Text = repIme  ' prebacen zatoa sto gi zema i go snema krajniot dijalog
        rep.OutPutNa = EkranPrinter
        rep.PostTekRep(cmd)
        rep.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If

    End Sub

    Public Shared Sub AnalizaAkcii(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal GOrgEd As String,
                                   ByVal PrikPoObj As Boolean, ByVal DatOd As DateTime,
                                   ByVal DatDo As DateTime, ByVal SiteDat As Boolean, ByVal wAkcId As String, ByVal wDnevno As Boolean,
                                   ByVal OrgKoloniDali As Boolean, _
                                    ByVal aFLT As NasPanelPopUpArtikli.AFLTStru)

        Dim cmd, cmdF As New System.Data.SqlClient.SqlCommand
        Dim rep As IzvPreglDM5
        Dim OpEdi, TestiGreska, TestiOdd, repIme As String
        Dim EkOpis As String
        Dim ProcName As String
        Dim Orient As String
        Dim Firma As String

        Firma = TekParam.KojaFirma.Trim

        ProcName = "sp_sm_AnalizaAkcProd"
        ' wDnevno switches to the daily variant of the procedure. The parameters stay the same.
        If wDnevno = True Then ProcName = "sp_sm_AnalizaAkcProd_Dnevno"
        repIme = "ANALIZA AKCIJA"

        TestiOdd = "crAktivnosti"
        EkOpis = "" : TestiGreska = ""
        Orient = "L"

        ' The promotion ID goes into TestiGreska, which is passed as the second header text to the
        ' form.
        If wAkcId <> "" Then
            TestiGreska = "Akc.ID: " & wAkcId
        End If

        If SiteDat = False Then
            EkOpis = resOpisi.GetStrRob("p-od") & DatOd.ToShortDateString & resOpisi.GetStrRob("p-do") & DatDo.ToShortDateString
        End If

        If SifOrgEd <> "" Then
            EkOpis = EkOpis & vbCrLf & SifOrgEd & " " & BazaOrgEd.ImeDaj(SifOrgEd)
        End If
        If GOrgEd <> "" Then
            EkOpis = EkOpis & vbCrLf & GOrgEd & " " & BazaGrOrg.ImeDaj(GOrgEd)
        End If

        ' The aFLT filter is given the header strings before the command is built. The matching
        ' aFLT_Param call adds its parameters after the fixed ones.
        aFLT_Opisi(aFLT, TestiGreska, EkOpis)

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcName

            ' The command is new and never cleared, so these conditional Adds are the only
            ' parameters it gets, apart from those from aFLT_Param.
            If SifOrgEd <> "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Oe", SifOrgEd))
            End If
            If GOrgEd <> "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KoiOE", GOrgEd))
            End If

            If SiteDat = False Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Od", DatOd))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Do", DatDo))
            End If
            ' PoOrgEd is always sent, as "D" or "N", whichever filters are set.
            If PrikPoObj = True Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@PoOrgEd", "D"))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@PoOrgEd", "N"))
            End If

            If wAkcId <> "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@IgraLista", wAkcId))
            End If

            aFLT_Param(aFLT, cmd)
        End With

        ' EkOpis and TestiGreska are passed without Trim. If SiteDat is True and a unit is set,
        ' EkOpis keeps its leading line break.
        rep = New IzvPreglDM5(TestiOdd, ProcName, repIme, EkOpis, TestiGreska)
        rep.Text = repIme
        rep.OutPutNa = EkranPrinter
        rep.Orientacija = Orient
        rep.PostTekRep(cmd)
        Dim wTas As String = ""
        ' The column-per-unit option selects layout key "ctab". Otherwise an empty key is passed
        ' explicitly.
        If OrgKoloniDali = True Then wTas = "ctab"
        rep.Startuvaj(wTas)

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rep.Show()
        End If

    End Sub

    ''' <summary>
    ''' Opens the daily fiscal turnover review, with an optional period, till and unit. Empty
    ''' filters are left out of the command. The layout key is made from the PoDatumi and
    ''' DetaliKartici choices, and the form is always shown.
    ''' </summary>
    Public Shared Sub PreglFiskProm(ByVal EkranPrinter As String, ByVal SiteDat As Boolean, ByVal DatumOd As Date, ByVal DatumDo As Date, ByVal BrKasa As String, ByVal OrgEd As String,
                                    ByVal PoOrgEd As Boolean, ByVal PoDatumi As Boolean, ByVal DetaliKartici As Boolean)
        Dim cmd As New SqlClient.SqlCommand
        Dim rep As IzvPreglDM5
        Dim TestiOdd, TestiGreska, OpEdi As String
        Dim ProcName As String
        Dim EkOpis As String
        Dim repIme As String
        Dim OrientacijaL As String
        Dim poPrefix As String

        ProcName = "rk_pregl_fiskprom"
        TestiOdd = "crNemaTakov"
        repIme = "Pregled na dneven fiskalen promet"
        OpEdi = ""

        ' EkOpis is assigned only on this line, so it gets period text only when SiteDat is False.
        If SiteDat = False Then EkOpis = resOpisi.GetStrRob("p-od") & DatumOd.ToShortDateString & resOpisi.GetStrRob("p-do") & DatumDo.ToShortDateString

        If BrKasa <> "" Then
            OpEdi = OpEdi & "Kasa:" & BrKasa
        End If

        ' A line break is added before the unit only when the till text is already there, so OpEdi
        ' never starts with one.
        If OrgEd <> "" Then
            If OpEdi <> "" Then OpEdi = OpEdi & vbCrLf
            OpEdi = OpEdi & "Org.ed:" & OrgEd & "-" & BazaOrgEd.ImeDaj(OrgEd)
        End If
        ' CommandTimeout is not set here, so this command keeps SqlCommand's default timeout
        ' instead of TekOpc.TimeOutGolem.
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ProcName
            If SiteDat = False Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DatumOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DatumDo))
            End If
            If BrKasa <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@BrKasa", BrKasa))
            If OrgEd <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", OrgEd))
        End With

        rep = New IzvPreglDM5(TestiOdd, ProcName, repIme, OpEdi, EkOpis)
        rep.Text = repIme  ' prebacen zatoa sto gi zema i go snema krajniot dijalog
        rep.OutPutNa = EkranPrinter
        rep.PostTekRep(cmd)
        ' Builds the layout key. PoDatumi with DetaliKartici gives "Dat_Kart", PoDatumi alone
        ' gives "Dat", DetaliKartici alone gives "Kart", and neither gives an empty key.
        poPrefix = ""
        If PoDatumi = True Then
            poPrefix = "Dat"
            If DetaliKartici = True Then
                poPrefix &= "_Kart"
            End If
        Else
            If DetaliKartici = True Then
                poPrefix = "Kart"
            End If
        End If
        rep.Startuvaj(poPrefix)
        ' The form is shown whatever EkranPrinter holds, unlike the "E"/"G" check in the other
        ' methods.
        rep.Show()

    End Sub

End Class
