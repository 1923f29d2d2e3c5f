' Builds and launches four reports, each of which runs one stored procedure through a shared
' report viewer. Each method turns its filter arguments into readable header text and fills a
' stored-procedure SqlCommand on the shared connection cn, using the long timeout
' TekOpc.TimeOutGolem and mapping empty optional filters to DBNull. Both the header text and the
' command are handed to an IzvPreglOpst. The viewer calls follow a fixed order: construct with
' report name, procedure name, title and two header parts, set Text and OutPutNa, pass the command
' to PostTekRep, call Startuvaj, then call Show only when the output target is "E" or "G".
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports WTrgP.Konv
Imports WTrgP.StrUtil


Partial Public Class IzvMater

    ''' <summary>
    ''' Runs sp_LorreRen_Lorreto_Izv with up to twenty filters. Header text goes into two parts.
    ''' PrNasl gets the price basis, dates, customer/object, article range, Patnik, group, subgroup
    ''' and Kto lines. ImeF1 gets the seven KDrugo codes. A code whose Podigni lookup fails adds no
    ''' header line, but it still reaches the procedure as the raw string, so the data is filtered
    ''' even when the header says nothing.
    ''' </summary>
    Public Shared Sub IzvestaiLorreto(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, _
                                       ByVal KupOd As String, ByVal KupDo As String, ByVal KojIzv As String, ByVal Gr As String, ByVal Podg As String, _
                                       ByVal Kto As String, ByVal Pod1 As String, ByVal Pod2 As String, ByVal Pod3 As String, ByVal Pod4 As String, _
                                       ByVal Pod5 As String, ByVal Pod6 As String, ByVal Pod7 As String, ByVal KojaCena As String, _
                                       ByVal Objekt As String, ByVal Patnik As String)
        Dim PrNasl As String
        Dim sdb As New SqlClient.SqlCommand
        Dim Izv As IzvPreglOpst
        Dim ImeF1, PNasl As String
        Dim Greska As Greski
        Dim ProcName As String
        ' This name only seeds the viewer's constructor; the layout actually used is picked from
        ' KojIzv further down and passed to Startuvaj.
        Dim ImeRepDefault As String = "crNemaTakov"
        ProcName = "sp_LorreRen_Lorreto_Izv"
        PNasl = "PRODA@BA PO ARTIKLI"
        ImeF1 = ""
        PrNasl = ""

        ' Only "1" selects the with-VAT label; any other value, empty included, gets the
        ' without-VAT label, while the raw value still goes to @KojaCena unchanged.
        If KojaCena = "1" Then
            PrNasl = PrNasl & "Ceni so DDV"
        Else
            PrNasl = PrNasl & "Ceni bez DDV"
        End If

        Dim Patn As BazaPatnici
        Dim Grupa As BazaGrupi
        Dim Podgr As BazaPodgrupi
        Dim Komint As BazaKomint

        Dim pod1a As BazaKDrugo1
        Dim pod2a As BazaKDrugo2
        Dim pod3a As BazaKDrugo3
        Dim pod4a As BazaKDrugo4
        Dim pod5a As BazaKDrugo5
        Dim pod6a As BazaKDrugo6
        Dim pod7a As BazaKDrugo7

        ' The period line appears only when DatOd is filled and prints both bounds as dd.MM.yyyy;
        ' the labels come from resTek.GetStrRob resource keys.
        If DatOd <> "" Then
            PrNasl = PrNasl + Chr(13) & Chr(10) + resTek.GetStrRob("od") + " " + Konv.ObjVoDate(DatOd).ToString("dd.MM.yyyy") + " " + resTek.GetStrRob("do") + " " + Konv.ObjVoDate(DatDo).ToString("dd.MM.yyyy")
        End If


        If KupOd <> "" Then
            PrNasl = PrNasl & Chr(13) & Chr(10) & resTek.GetStrRob("p-kup-od") & " " & KupOd
            ' Choosing an object narrows the customer range to the single customer KupOd. For
            ' example, KupOd "120", KupDo "150" and Objekt "3" turn KupDo into "120", so the
            ' procedure gets 120..120.
            If Objekt <> "" Then
                PrNasl = PrNasl & " " & resTek.GetStrRob("m-obj") & " " & Objekt
                KupDo = KupOd
            End If
            ' The upper bound is printed only when it differs from KupOd, so a collapsed
            ' single-customer range shows just one code.
            If KupDo <> "" And KupDo <> KupOd Then
                PrNasl = PrNasl & resTek.GetStrRob("do") & " " & KupDo
            End If
        End If

        If ArtOd <> "" Then
            PrNasl = PrNasl & Chr(13) & Chr(10) & resTek.GetStrRob("p-art_od") & " " & ArtOd
            If ArtDo <> "" Then
                PrNasl = PrNasl & resTek.GetStrRob("do") & " " & ArtDo
            End If
        End If

        ' Each lookup below follows the same pattern: create the Baza object, load the code with
        ' PodigniOpcii.Postoecki, and on success append "label: code name" wrapped in line breaks.
        If Patnik <> "" Then
            Patn = New BazaPatnici
            If Patn.Podigni(Patnik, PodigniOpcii.Postoecki, Greska) Then
                PrNasl = PrNasl & Chr(13) & Chr(10) & resTek.GetStrRob("m-patnik") & ": " & Patnik & " " & Patn.Ime & Chr(13) & Chr(10)
            End If
        End If

        If Gr <> "" Then
            Grupa = New BazaGrupi
            If Grupa.Podigni(Gr, PodigniOpcii.Postoecki, Greska) Then
                PrNasl = PrNasl & Chr(13) & Chr(10) & resTek.GetStrRob("Grupa") & ": " & Gr & " " & Grupa.ImeGrupa & Chr(13) & Chr(10)
            End If
        End If
        If Podg <> "" Then
            Podgr = New BazaPodgrupi
            If Podgr.Podigni(Podg, PodigniOpcii.Postoecki, Greska) Then
                PrNasl = PrNasl & Chr(13) & Chr(10) & resTek.GetStrRob("Podgrupa") & ": " & Podg & " " & Podgr.ImePodGr & Chr(13) & Chr(10)
            End If
        End If
        If Kto <> "" Then
            Komint = New BazaKomint
            If Komint.Podigni(Kto, PodigniOpcii.Postoecki, Greska) Then
                PrNasl = PrNasl & Chr(13) & Chr(10) & resTek.GetStrRob("m-dobavuvac") & ": " & Kto & " " & Komint.ImeKup & Chr(13) & Chr(10)
            End If
        End If

        ' The seven KDrugo codes are described in ImeF1 rather than PrNasl, so they land in the
        ' other header part passed to IzvPreglOpst; the header shows only the code and Ime, with
        ' no label.
        If Pod1 <> "" Then
            pod1a = New BazaKDrugo1
            If pod1a.Podigni(Pod1, PodigniOpcii.Postoecki, Greska) Then
                ImeF1 = ImeF1 & Chr(13) & Chr(10) & Pod1 & " " & pod1a.Ime & Chr(13) & Chr(10)
            End If
        End If


        If Pod2 <> "" Then
            pod2a = New BazaKDrugo2
            If pod2a.Podigni(Pod2, PodigniOpcii.Postoecki, Greska) Then
                ImeF1 = ImeF1 & Chr(13) & Chr(10) & Pod2 & " " & pod2a.Ime & Chr(13) & Chr(10)
            End If
        End If


        If Pod3 <> "" Then
            pod3a = New BazaKDrugo3
            If pod3a.Podigni(Pod3, PodigniOpcii.Postoecki, Greska) Then
                ImeF1 = ImeF1 & Chr(13) & Chr(10) & Pod3 & " " & pod3a.Ime & Chr(13) & Chr(10)
            End If
        End If


        If Pod4 <> "" Then
            pod4a = New BazaKDrugo4
            If pod4a.Podigni(Pod4, PodigniOpcii.Postoecki, Greska) Then
                ImeF1 = ImeF1 & Chr(13) & Chr(10) & Pod4 & " " & pod4a.Ime & Chr(13) & Chr(10)
            End If
        End If


        If Pod5 <> "" Then
            pod5a = New BazaKDrugo5
            If pod5a.Podigni(Pod5, PodigniOpcii.Postoecki, Greska) Then
                ImeF1 = ImeF1 & Chr(13) & Chr(10) & Pod5 & " " & pod5a.Ime & Chr(13) & Chr(10)
            End If
        End If

        If Pod6 <> "" Then
            pod6a = New BazaKDrugo6
            If pod6a.Podigni(Pod6, PodigniOpcii.Postoecki, Greska) Then
                ImeF1 = ImeF1 & Chr(13) & Chr(10) & Pod6 & " " & pod6a.Ime & Chr(13) & Chr(10)
            End If
        End If

        If Pod7 <> "" Then
            pod7a = New BazaKDrugo7
            If pod7a.Podigni(Pod7, PodigniOpcii.Postoecki, Greska) Then
                ImeF1 = ImeF1 & Chr(13) & Chr(10) & Pod7 & " " & pod7a.Ime & Chr(13) & Chr(10)
            End If
        End If

        ' Parameter names must match those of the stored procedure. Clearing first keeps the list
        ' to exactly the parameters added here.
        With sdb
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ProcName

            ' KojIzv is sent as given, with no empty-to-null mapping, so the procedure receives
            ' the same selector that later picks the layout.
            .Parameters.Add(New SqlClient.SqlParameter("@KojIzv", KojIzv))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", IIf(KupOd = "", DBNull.Value, KupOd)))
            ' KupDo may already have been replaced by KupOd when an object was chosen.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", IIf(KupDo = "", DBNull.Value, KupDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", IIf(Gr = "", DBNull.Value, Gr)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(Podg = "", DBNull.Value, Podg)))
            .Parameters.Add(New SqlClient.SqlParameter("@Kto", IIf(Kto = "", DBNull.Value, Kto)))
            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo1", IIf(Pod1 = "", DBNull.Value, Pod1)))
            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo2", IIf(Pod2 = "", DBNull.Value, Pod2)))
            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo3", IIf(Pod3 = "", DBNull.Value, Pod3)))
            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo4", IIf(Pod4 = "", DBNull.Value, Pod4)))
            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo5", IIf(Pod5 = "", DBNull.Value, Pod5)))
            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo6", IIf(Pod6 = "", DBNull.Value, Pod6)))
            .Parameters.Add(New SqlClient.SqlParameter("@KDrugo7", IIf(Pod7 = "", DBNull.Value, Pod7)))
            .Parameters.Add(New SqlClient.SqlParameter("@KojaCena", KojaCena))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", IIf(Objekt = "", DBNull.Value, Objekt)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", IIf(Patnik = "", DBNull.Value, Patnik)))
        End With

        ' The two header parts are passed with ImeF1 before PrNasl.
        Izv = New IzvPreglOpst(ImeRepDefault, ProcName, PNasl, ImeF1, PrNasl)

        Izv.Text = PNasl
        Izv.OutPutNa = EkranPrinter
        Izv.PostTekRep(sdb)

        Dim ImeRep As String = ""

        ' Each KojIzv value from "1" to "7" maps to one layout name; any other value leaves ImeRep
        ' empty and that is what Startuvaj receives.
        If KojIzv = "1" Then
            ImeRep = "AKG"
        ElseIf KojIzv = "2" Then
            ImeRep = "A"
        ElseIf KojIzv = "3" Then
            ImeRep = "KAKG"
        ElseIf KojIzv = "4" Then
            ImeRep = "KA"
        ElseIf KojIzv = "5" Then
            ImeRep = "ZA"
        ElseIf KojIzv = "6" Then
            ImeRep = "ZKA"
        ElseIf KojIzv = "7" Then
            ImeRep = "KOAKG"
        End If

        Izv.Startuvaj(ImeRep)
        ' The window is shown only for these two targets; for other values Startuvaj alone handles
        ' the output.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Runs sp_PresmNabCenaGotProiz for one organisational unit and an optional range of work-order
    ''' numbers. The dates are typed Date, so they are always sent. The report is forced to
    ''' landscape.
    ''' </summary>
    Public Shared Sub PreglNabCenaGotProiz(ByVal EkranPrinter As String, ByVal Sifra_Oe As String, _
                                           ByVal BrojRabN_Od As String, ByVal BrojRabN_Do As String, ByVal Datum_Od As Date, ByVal Datum_Do As Date, _
                                           ByVal SoVrednost As String)

        Dim sdb As New SqlClient.SqlCommand
        Dim ImeRep As String = "CrPresmNabCen"
        Dim ProcName As String = "sp_PresmNabCenaGotProiz"
        Dim Naslov As String = "PREGLED NA NAB. CENA NA GOTOV PROIZVOD"
        Dim Del1 As String = ""
        Dim Del2 As String = ""

        Dim Izv As IzvPreglOpst

        ' Header example: Sifra_Oe "5" with BrojRabN_Od "10" and BrojRabN_Do "20" yields the
        ' period line and then "5/10 - 5/20". With only the upper bound set, the line becomes " -
        ' 5/20".
        Del1 = Del1 & Datum_Od.ToString("dd.MM.yyyy") & " - " & Datum_Do.ToString("dd.MM.yyyy")
        Del1 = Del1 & Chr(13) & Chr(10)
        ' The header checks use trimmed text, but the parameter checks below compare untrimmed
        ' strings. A blank-only number therefore adds no header text, yet it is still passed to
        ' Konv.ObjVoInt.
        If BrojRabN_Od.Trim <> "" Then
            Del1 = Del1 & Sifra_Oe & "/" & BrojRabN_Od
        End If

        If BrojRabN_Do.Trim <> "" Then
            Del1 = Del1 & " - " & Sifra_Oe & "/" & BrojRabN_Do
        End If

        ' "D" labels the report as showing values; anything else labels it as showing prices.
        If SoVrednost = "D" Then
            Del1 = Del1 & Chr(13) & Chr(10)
            Del1 = Del1 & resTek.GetStrRob("p-prik_vredn")
        Else
            Del1 = Del1 & Chr(13) & Chr(10)
            Del1 = Del1 & resTek.GetStrRob("p-prik_cena")
        End If

        With sdb
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ProcName

            ' The unit and both numbers are sent as integers through Konv.ObjVoInt, or as DBNull
            ' when empty.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OeRab", IIf(Sifra_Oe = "", DBNull.Value, Konv.ObjVoInt(Sifra_Oe))))
            .Parameters.Add(New SqlClient.SqlParameter("@BrojRabN_Od", IIf(BrojRabN_Od = "", DBNull.Value, Konv.ObjVoInt(BrojRabN_Od))))
            .Parameters.Add(New SqlClient.SqlParameter("@BrojRabN_Do", IIf(BrojRabN_Do = "", DBNull.Value, Konv.ObjVoInt(BrojRabN_Do))))
            ' @SamoPregl is always "D" from this method.
            .Parameters.Add(New SqlClient.SqlParameter("@SamoPregl", "D"))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Datum_Od))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Datum_Do))
            ' Only "D" is forwarded; every other SoVrednost becomes DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@SoVrednost", IIf(SoVrednost = "D", SoVrednost, DBNull.Value)))

        End With

        Izv = New IzvPreglOpst(ImeRep, ProcName, Naslov, Del1, Del2)

        Izv.Text = Naslov
        Izv.OutPutNa = EkranPrinter
        ' The orientation is set before PostTekRep and Startuvaj, so it is in place when the
        ' report starts.
        Izv.Orientacija = "L"
        Izv.PostTekRep(sdb)
        ' Unlike IzvestaiLorreto, no layout name is given here, so the one from the constructor
        ' applies.
        Izv.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izv.Show()
        End If


    End Sub

    ''' <summary>
    ''' Runs sp_PodigniPodOperac with no parameters and empty header parts, so the report lists
    ''' whatever the procedure returns.
    ''' </summary>
    Public Shared Sub PreglPodOperac(ByVal EkranPrinter As String)
        Dim sdb As New SqlClient.SqlCommand
        Dim Izv As IzvPreglOpst
        Dim Naslov, Del1, Del2, ProcName As String
        Dim ImeRep As String = "crNemaTakov"
        ProcName = "sp_PodigniPodOperac"
        Naslov = "PREGLED NA PODOPERACII"
        Del1 = ""
        Del2 = ""

        With sdb
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ProcName
        End With

        Izv = New IzvPreglOpst(ImeRep, ProcName, Naslov, Del1, Del2)

        Izv.Text = Naslov
        Izv.OutPutNa = EkranPrinter
        Izv.PostTekRep(sdb)
        Izv.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izv.Show()
        End If
    End Sub

    ''' <summary>
    ''' Runs sp_PodigniPlanTrosM. Year and harvest number go into Del1, while cost centre, division
    ''' and organisational unit go into Del2 together with their names from the DajIme/ImeDaj
    ''' lookups.
    ''' </summary>
    Public Shared Sub PregledPlanTrosMesto(ByVal EkranPrinter As String, ByVal Godina As String, ByVal RbrZetva As String, _
                                     ByVal TrosM As String, ByVal Div As String, ByVal OrgEd As String)


        Dim sdb As New SqlClient.SqlCommand
        Dim Izv As IzvPreglOpst
        Dim Naslov, Del1, Del2, ProcName As String
        Dim ImeRep As String = "crNemaTakov"
        ProcName = "sp_PodigniPlanTrosM"
        Naslov = "PREGLED NA PLAN ZA RABOTA PO TRO[KOVNI MESTA"
        Del1 = ""
        Del2 = ""

        ' Each filled filter adds a line starting with a line break, so a non-empty Del1 or Del2
        ' always begins with an empty line.
        If Godina <> "" Then
            Del1 = Del1 & Chr(13) & Chr(10) & "Godina: " & Godina
        End If
        If RbrZetva <> "" Then
            Del1 = Del1 & Chr(13) & Chr(10) & "Broj na `etva: " & RbrZetva
        End If
        If TrosM <> "" Then
            Del2 = Del2 & Chr(13) & Chr(10) & "Tro{kovno mesto: " & TrosM & " " & BazaTrosokMesto.DajIme(TrosM)
        End If
        If Div <> "" Then
            Del2 = Del2 & Chr(13) & Chr(10) & "Nositel na tro{ok: " & Div & " " & BazaDivizii.DajIme(Div)
        End If
        If OrgEd <> "" Then
            Del2 = Del2 & Chr(13) & Chr(10) & "Org.Ed.: " & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
        End If

        With sdb
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = ProcName

            ' All five filters are converted with Konv.ObjVoInt, so each non-empty value must be
            ' convertible to an integer; empty ones become DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@Godina", IIf(Godina = "", DBNull.Value, Konv.ObjVoInt(Godina))))
            .Parameters.Add(New SqlClient.SqlParameter("@RbrZetva", IIf(RbrZetva = "", DBNull.Value, Konv.ObjVoInt(RbrZetva))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", IIf(TrosM = "", DBNull.Value, Konv.ObjVoInt(TrosM))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(Div = "", DBNull.Value, Konv.ObjVoInt(Div))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
        End With

        Izv = New IzvPreglOpst(ImeRep, ProcName, Naslov, Del1, Del2)

        Izv.Text = Naslov
        Izv.OutPutNa = EkranPrinter
        Izv.PostTekRep(sdb)
        Izv.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izv.Show()
        End If
    End Sub

End Class
