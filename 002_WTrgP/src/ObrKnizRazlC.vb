' Turns per-item price differences, read from the database, into line rows of nalozi, each
' identified by a Sifra_Nal/Broj_Nal pair, and stamps every source record with the nalog it went
' into. IzvrsiObrabotka calls AzurDokumenti once for the chosen OE or once per member of an OE
' group. AzurDokumenti checks the nalog number (Proverki) and builds the document-type list and
' the expanded rule table (OdrSifNal). It then runs AzurDok, either directly or through
' PustajSoKontrola, which filters by per-OE configuration. AzurDok reserves and locks a nalog per
' OE, builds rows with NapraviGStav/DodajGstavkiOdDok, writes each source record's rows in one
' transaction, releases the lock, and finally deletes zero rows and optionally closes the nalozi.
' All database work uses the shared connection cn, and progress and errors are appended to the
' message text box passed down the chain.
Imports System.Data.SqlClient

''' <summary>
''' Processing form built on a base class that supplies the hooks overridden below (screen layout,
''' load, run, after-confirm) and the shared TekstPoraki message box.
''' </summary>
Public Class ObrKnizRazlC

    Private Shared ProcDDV1 As Decimal = 18
    Private Shared ProcDDV2 As Decimal = 5
    Dim iGreska As Integer

    ''' <summary>
    ''' One expanded posting rule for a single OE and document type, built in OdrSifNal. It holds
    ''' the target account Kto_Anal, the side DP, which amount to take (KojIznos), the sign
    ''' (PlusMinus) and an optional POsn rate filter. DaliOrg, DaliKupuv and DaliDev are copied
    ''' afterwards from the account's BazaAnal record.
    ''' </summary>
    Public Structure AvtKontOE
        Public Sifra_OE As String
        Public Sifra_Dok As String
        Public Sifra_Prim As String
        Public Sifra_Nal As String
        Public Broj_Nal As String
        Public Datum_Nal As Date
        Public Kto_Anal As String
        Public DP As String
        Public Kumul As String
        Public FillRazl As String
        Public OrgEd_OdPrima As String
        Public Kto_OdDok As String
        Public POsn As Decimal
        Public KojIznos As String
        Public PlusMinus As String
        Public DaliOrg As String
        Public DaliKupuv As String
        Public DaliDev As String
        Public Knizi_VoOE As String
    End Structure

    ''' <summary>
    ''' One line row ready to be written by BazaGStav.ZacuvajProveriGstavSlobodni; DodajGstavkiOdDok
    ''' fills it and AzurDok saves it inside a transaction.
    ''' </summary>
    Public Structure GStavki
        Public Sifra_Nal As String
        Public Broj_nal As String
        Public Datum_Nal As Date
        Public Kto As String
        Public Datum_dok As Date
        Public Dolzi As Decimal
        Public Pobaruva As Decimal
        Public Dev_Dolzi As Decimal
        Public Dev_Pobaruva As Decimal
        Public KojaVal As String
        Public Sifra_OE As String
        Public AnID As Integer
        Public Opis As String
        Public Opis2 As String
        Public RbrNalog As Integer
        Public DaliOrg As String
        Public DaliKup As String
        Public DaliDev As String
        Public MoraNova As String
        Public DokrID As Integer
        Public DokrZbID As Integer
    End Structure

    Public Structure GlavaDok
        Public DokrID As Integer
        Public Sifra_OE As Integer
        Public Sifra_Dok As Integer
        Public Broj_Dok As Integer
    End Structure

    ''' <summary>
    ''' Working state for one document type. iSifNal/iBrNal identify the target nalog, VoRed becomes
    ''' True only after OdrediBrNal finds an open nalog, TekRbr is the last row ordinal used in that
    ''' nalog, and OrgEdinici is a space-separated list of the OE codes that have rules.
    ''' </summary>
    Private Structure Knizi
        Public iTipDok As Integer
        Public iSifNal As String
        Public iBrNal As Integer
        Public VoAnalKupDob As String
        Public Konto As String
        Public DatNal As Date
        Public BrojRek As Integer
        Public SifGrDok As String
        Public AvtKont As String
        Public OrgEdinici As String
        Public TekRbr As Integer
        Public Dev As String
        Public VlIzl As String
        Public ImaDanok As String
        Public VoRed As Boolean
        Public DaliZbiren As String
    End Structure

    ''' <summary>
    ''' One price-difference record from sp_DajRazlCenaZaAzur. The difference is Kolic times (KrCena
    ''' minus PocCena). DanKrCena/DanPocCena equal to "N" mean the price excludes tax at rate POsn
    ''' percent; any other value means it includes that tax.
    ''' </summary>
    Private Structure MatDokumenti
        Public RDokID As Integer
        Public sOEDok As String
        Public sBrDok As String
        Public dDatDok As Date
        Public Kolic As Decimal
        Public PocCena As Decimal
        Public KrCena As Decimal
        Public POsn As Decimal
        Public DanPocCena As String
        Public DanKrCena As String
        Public Sif_GrDok As String
        Public Datum_Dok As Date
        Public Sifra_Div As String
    End Structure

    ''' <summary>
    ''' Passes an empty first argument and the option code to the base constructor before the
    ''' designer builds the controls.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Title string handed to the base class for this processing; kept as stored text.
    ''' </summary>
    Protected Overrides Function ImeObrabotka() As String
        ImeObrabotka = "A@URIRAWE RAZLIKI VO CENI"

    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        ImaDodOpc = True
    End Function

    ''' <summary>
    ''' Lays out the left panel with the OE, OE group, document code, original document code, date
    ''' range, nalog number and close-nalog check box, and the right panel with the cmdOtv button.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        ' The width 880 and the height from TocnaVisina (550) size the form.
        OpstiPodatociForma("meni-azurdok", TocnaVisina, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        DodPoleOpisMe("p-gr_orged", 6, lblGrOrgEd, txtGrOrgEd, lblImeGrOrgEd, 10)

        DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 30)
        DodPoleOpisMe("m-orig_dok", 3, lblOrigSifDok, txtOrigSifDok, lblOrigImeDok, 30)
        DodPoleMe("datum", 8, lblDatOd, txtDatOd)
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)

        DodLabelaMe("prazen", lblPrazen)
        DodPoleMe("m-brnal", 6, lblBrNal, txtBrNal)
        DodPoleMe("m-zatvnalog", 1, lblZatvNal, chZatvNal)

        NovContainer(pnlDesen)
        NovGroup(grboxOtv, "prazen")
        DodButton("meni-otvkniz", 12, cmdOtv)

        DefContainer()
    End Sub

    ''' <summary>
    ''' Sets the defaults after loading. The nalog number stays read-only until txtSifDok_Validated
    ''' sees a document code, and the date range defaults to the start of the current year through
    ''' yesterday.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        With cmdOtv
            .Height += 30
        End With
        txtBrNal.ReadOnly = True
        With lblDatOd
            .Text = .Text & " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")
        End With
        ' Day and month are both 01, so the string gives the first of January whether the culture
        ' reads day-first or month-first.
        txtDatOd.Value = _
            CDate("01/01/" & CStr(Year(Date.Today)))
        txtDatDo.Value = _
            Date.Today.AddDays(-1)
        chZatvNal.Text = resTek.GetStrRob("m-zatvnalog")
        ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 550
    End Function

    ''' <summary>
    ''' Runs the posting. A non-empty OE group takes precedence: each member OE gets its own
    ''' AzurDokumenti call with the same filters. Otherwise a single call is made with txtOrgEd,
    ''' which may be empty.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim brGrOE, nPrv As Integer
        Dim NizaOE() As String
        Dim ZatvNal As Boolean = False
        ' The check box decides whether AzurDok closes every nalog it touched at the end.
        If chZatvNal.Checked Then ZatvNal = True

        Dim greska As Greski
        If txtGrOrgEd.Text <> "" Then
            Dim BazaGrOrg As New BazaGrOrg
            ' If the group cannot be loaded, brGrOE stays -1, the loop below does not run, and
            ' nothing is posted and no message is written.
            brGrOE = -1
            With BazaGrOrg
                If .Podigni(txtGrOrgEd.Text, PodigniOpcii.Postoecki, greska) Then
                    brGrOE = UBound(.OrgEdinici)
                    ReDim NizaOE(brGrOE)
                    NizaOE = .OrgEdinici
                End If
            End With
            For nPrv = 0 To brGrOE
                AzurDokumenti(NizaOE(nPrv), txtSifDok.Text, txtDatOd.Value, txtDatDo.Value, txtBrNal.Text, TekstPoraki, ZatvNal, txtOrigSifDok.Text)
            Next
        Else
            AzurDokumenti(txtOrgEd.Text, txtSifDok.Text, txtDatOd.Value, txtDatDo.Value, txtBrNal.Text, TekstPoraki, ZatvNal, txtOrigSifDok.Text)
        End If
    End Sub

    ''' <summary>
    ''' Shared entry point for the whole run. It returns False when Proverki rejects the nalog
    ''' number or OdrSifNal finds no document types or an unusable nalog. Otherwise it returns True,
    ''' even when no rows were posted. MatDok is passed empty; AzurDok fills it.
    ''' </summary>
    Public Shared Function AzurDokumenti(ByVal SifOrgEd As String, _
                                        ByVal SifDok As String, _
                                        ByVal DatumOd As Date, _
                                        ByVal DatumDo As Date, _
                                        ByVal BrNalog As String, _
                                        ByVal txtZaPoraki As OpstTextBox, _
                                        ByVal bZatvNal As Boolean, ByVal OrigSifDok As String) As Boolean

        If Not Proverki(BrNalog) Then Return False
        Dim MatDok() As MatDokumenti
        Dim Nalozi() As Knizi
        Dim SAvtKont() As AvtKontOE
        If Not OdrSifNal(Nalozi, SifDok, BrNalog, txtZaPoraki, SAvtKont, SifOrgEd) Then
            Return False
        End If

        ' With a blank TekParam.ImeOvojObj, every document type is posted for the given OE.
        ' Otherwise PustajSoKontrola decides per OE and document type from configuration.
        If TekParam.ImeOvojObj.Trim = "" Then

            AzurDok(Nalozi, MatDok, txtZaPoraki, SifOrgEd, DatumOd, DatumDo, SAvtKont, bZatvNal, OrigSifDok)
        Else
            PustajSoKontrola(Nalozi, MatDok, txtZaPoraki, SifOrgEd, DatumOd, DatumDo, SAvtKont, bZatvNal, OrigSifDok)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds the list of OE codes to handle: the given one, or all OEs with OrgDaliFin = 'D' when
    ''' none is given. Then, for each OE and each document type, it reads the "DOKR" configuration
    ''' and calls AzurDok with a one-element Nalozi and that single OE. As a result, AzurDok's final
    ''' cleanup, closing and "nothing posted" check run separately for each pair.
    ''' </summary>
    Private Shared Sub PustajSoKontrola(ByVal Nalozi() As Knizi, ByVal MatDok() As MatDokumenti, ByRef txtZaPor As OpstTextBox, ByVal SifOrgEd As String, ByRef DatOd As Date, ByVal DatDo As Date, ByRef SAvtKont() As AvtKontOE, ByVal bZatvNal As Boolean, ByVal OrigSifDok As String)

        Dim TekKom As New SqlClient.SqlCommand
        Dim wMaxDr As Integer
        Dim TekSifOrg() As String
        If SifOrgEd <> "" Then
            wMaxDr = 0
            ReDim TekSifOrg(wMaxDr)
            TekSifOrg(0) = SifOrgEd
        Else
            With TekKom
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT Sifra_OE FROM OrgEd WHERE OrgDaliFin = 'D'"
                Dim TekDRdr As SqlDataReader = .ExecuteReader
                Dim brojOe As Integer = -1
                ' Starts with 21 slots and grows by 10; for example, the 22nd row (brojOe 21 > 20)
                ' grows the array to 31 slots.
                wMaxDr = 20
                ReDim Preserve TekSifOrg(wMaxDr)
                With TekDRdr
                    While .Read
                        brojOe = brojOe + 1
                        If brojOe > wMaxDr Then
                            wMaxDr = wMaxDr + 10
                            ReDim Preserve TekSifOrg(wMaxDr)
                        End If
                        TekSifOrg(brojOe) = Convert.ToString(.Item("Sifra_OE"))
                    End While
                    .Close()
                End With

                ' Trims to the rows actually read. With no rows, wMaxDr becomes -1, the array is
                ' empty and the outer loop below does not run.
                wMaxDr = brojOe
                ReDim Preserve TekSifOrg(wMaxDr)

            End With
        End If
        Dim SDokr As SrvKonfObj.NasKonfDokObj
        Dim bSoIzvor As Boolean
        Dim TekNalog() As Knizi
        Dim TmpMinDok, TmpMaxDok As Integer
        For TmpMinDok = 0 To wMaxDr
            For TmpMaxDok = 0 To UBound(Nalozi)
                ' Looks up the configuration for this OE (converted with Konv.TxtVoInt) and
                ' document type. When nothing is found, bSoIzvor is False and the pair is skipped.
                bSoIzvor = SrvKonfObj.NajdiOdKonfObj("DOKR", Konv.TxtVoInt(TekSifOrg(TmpMinDok)), Nalozi(TmpMaxDok).iTipDok, 0, SDokr)
                If bSoIzvor Then
                    ' AndAlso binds tighter than OrElse, so this reads (source is this object and
                    ' Azur_Izvor = "D") or (source is another object and Azur_Drug = "D").
                    If SDokr.Izvor = TekParam.ImeOvojObj AndAlso SDokr.Azur_Izvor = "D" OrElse _
                    SDokr.Izvor <> TekParam.ImeOvojObj AndAlso SDokr.Azur_Drug = "D" Then
                        ReDim TekNalog(0)
                        TekNalog(0) = Nalozi(TmpMaxDok)
                        AzurDok(TekNalog, MatDok, txtZaPor, TekSifOrg(TmpMinDok), DatOd, DatDo, SAvtKont, bZatvNal, OrigSifDok)
                    End If
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' After confirmation, focus returns to the OE field.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Core posting loop. For each document type it reads the difference records and splits them by
    ''' their own OE. For each OE it picks the nalog code from the rules, reserves and locks the
    ''' nalog, and posts each record's rows in its own transaction. It then unlocks the nalog and
    ''' remembers it in NizaNalog. After all types, it deletes zero rows, optionally closes the
    ''' nalozi, and reports when nothing was posted.
    ''' </summary>
    Private Shared Sub AzurDok(ByRef Nalozi() As Knizi, _
                                ByRef MatDok() As MatDokumenti, _
                                ByRef txtZaPor As OpstTextBox, _
                                ByRef SifOrgEd As String, _
                                ByRef DatOd As Date, ByRef DatDo As Date, _
                                ByRef SAvtKont() As AvtKontOE, _
                                ByVal bZatvNal As Boolean, _
                                ByVal OrigSifDok As String)

        Dim TekKom As New SqlClient.SqlCommand
        Dim IzmKom As New SqlClient.SqlCommand
        Dim GStavkiOdDok() As GStavki
        Dim TekNalog() As Knizi

        Dim nPrv, nVtor, nVtor1, nVtor2, nTrt, nBrs As Integer
        Dim ImaDok As Boolean
        Dim ImaVtorDok As Boolean
        Dim NizaDokNal() As String
        Dim DrDr As SqlClient.SqlDataReader
        ' When "D", a record whose document month/year differs from the nalog date is skipped with
        ' a message instead of posted.
        Dim ZabraniRazlDatDokNal As String = TekParam.ZemiStr("ZabraniRazlDatDokNal")
        Dim NeAzurBezAvtKont As String
        Dim TekOpisRazlCena As String

        NeAzurBezAvtKont = TekParam.ZemiStr("NeAzurBezAvtKont")
        ' Passed on as KnizZbRazlCeni; the value "N" makes DodajGstavkiOdDok append the document
        ' type to each row description.
        TekOpisRazlCena = TekParam.ZemiStr("KnizZbRazlCeni")


        Dim btrans As SqlTransaction
        Dim bsemi As Boolean
        ' Starts empty; collects each distinct nalog (code plus number) that was locked, for the
        ' cleanup and closing passes at the end.
        Dim NizaNalog(-1) As Knizi
        Dim ima As Boolean

        Dim WinStavki As Integer

        ''OPIS OD Azur razlika za 01.08.2004 
        Dim OD As String = DatOd.Day.ToString
        Dim Crta As String = "/"
        Dim MD As String
        MD = OD & Crta & DatOd.Month.ToString
        If DatOd <> DatDo Then
            MD = MD & " do " & CStr(DatDo.Day) & _
                      Crta & DatDo.Month.ToString
        End If

        Dim BroiDokvoNalog As Integer
        Dim BrojOEnovNal As Integer

        TekKom.Connection = cn
        IzmKom.Connection = cn

        ' Counts committed source records across all document types and OEs in this call; zero
        ' triggers the final message.
        BrojOEnovNal = 0

        Dim ctr As Integer
        For ctr = 0 To UBound(Nalozi)
            ' Buffer of 101 records, grown by 100 as needed, then trimmed after reading.
            WinStavki = 100
            ReDim MatDok(WinStavki)
            With TekKom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajRazlCenaZaAzur"
                .Parameters.Clear()
                ' IIf yields Object, so an empty OE or original-document code goes to the
                ' procedure as DBNull rather than an empty string.
                .Parameters.Add(New SqlParameter("@Sifra_oe", IIf(SifOrgEd = "", DBNull.Value, SifOrgEd)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Nalozi(ctr).iTipDok))
                .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
                .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
                .Parameters.Add(New SqlParameter("@Orig_Dok", IIf(OrigSifDok.Trim = "", DBNull.Value, OrigSifDok)))

                Dim TekDR As SqlDataReader = .ExecuteReader
                nPrv = -1
                With TekDR
                    While .Read
                        nPrv = nPrv + 1
                        If nPrv > WinStavki Then
                            WinStavki = WinStavki + 100
                            ReDim Preserve MatDok(WinStavki)
                        End If
                        MatDok(nPrv).RDokID = Convert.ToInt32(.Item("RDokID"))
                        MatDok(nPrv).sOEDok = Convert.ToString(.Item("Sifra_OE"))
                        MatDok(nPrv).sBrDok = Convert.ToString(.Item("Orig_Broj"))
                        MatDok(nPrv).dDatDok = Convert.ToDateTime(.Item("Datum_Dok"))
                        MatDok(nPrv).Kolic = Convert.ToDecimal(.Item("Kolic"))
                        MatDok(nPrv).POsn = Convert.ToDecimal(.Item("POsn"))
                        MatDok(nPrv).KrCena = Convert.ToDecimal(.Item("KrCena"))
                        MatDok(nPrv).PocCena = Convert.ToDecimal(.Item("PocCena"))
                        MatDok(nPrv).DanKrCena = Konv.ObjVoStr(.Item("DanKrCena"))
                        MatDok(nPrv).DanPocCena = Konv.ObjVoStr(.Item("DanPocCena"))
                        MatDok(nPrv).Sif_GrDok = Konv.ObjVoStr(.Item("Sif_GrDok"))
                        MatDok(nPrv).Datum_Dok = Konv.ObjVoDate(.Item("Datum_dok"))
                    End While
                    .Close()
                End With
                WinStavki = nPrv
                ' With no records, nPrv is -1 and MatDok becomes empty, so the loops below over
                ' WinStavki do not run for this document type.
                ReDim Preserve MatDok(WinStavki)
                If nPrv > -1 Then ImaDok = True

                ''Reormiram niza za naloz
                ImaVtorDok = False
                ' Collects the distinct sOEDok values in order of first appearance; for example,
                ' records from OEs 5, 7, 5 give NizaDokNal = {5, 7}. Each distinct OE gets its own
                ' nalog handling below.
                Dim BrOEdok As Integer = -1
                ReDim NizaDokNal(WinStavki)
                For nPrv = 0 To WinStavki
                    ImaVtorDok = False
                    For nVtor = 0 To BrOEdok
                        If NizaDokNal(nVtor) = MatDok(nPrv).sOEDok Then
                            ImaVtorDok = True
                            Exit For
                        End If
                    Next
                    If Not ImaVtorDok Then
                        BrOEdok = BrOEdok + 1
                        NizaDokNal(BrOEdok) = MatDok(nPrv).sOEDok
                    End If

                Next

                ReDim Preserve NizaDokNal(BrOEdok)

                For nVtor = 0 To BrOEdok

                    BroiDokvoNalog = 0

                    ' Knizi is a structure, so this is a copy: the nalog code and number resolved
                    ' for one OE do not change Nalozi(ctr). The next OE starts again from the
                    ' user-entered number.
                    ReDim TekNalog(0)
                    TekNalog(0) = Nalozi(ctr)

                    ' The first rule matching this document type and OE sets the nalog code.
                    ' Without a match, the code read from sp_DajTipDokZaAzur stays.
                    For nTrt = 0 To UBound(SAvtKont)
                        If SAvtKont(nTrt).Sifra_Dok = TekNalog(0).iTipDok.ToString And _
                        SAvtKont(nTrt).Sifra_OE = NizaDokNal(nVtor) Then
                            TekNalog(0).iSifNal = SAvtKont(nTrt).Sifra_Nal
                            Exit For
                        End If
                    Next
                    'Na ova mesto ke go zemam broj na nalogot
                    OdrediBrNal(TekNalog, txtZaPor, "D")
                    ' VoRed stays False when the nalog could not be created, loaded, or is closed;
                    ' OdrediBrNal has already written the reason, and this OE is skipped.
                    If TekNalog(0).VoRed Then

                        ' Locks the nalog against other stations; on failure JaviNemozeNalog
                        ' writes the reason and this OE is skipped without unlocking.
                        If ZafatiNalog(txtZaPor, TekNalog(0).iSifNal, TekNalog(0).iBrNal.ToString) Then

                            ''AJDE NAJDI VO NIZA
                            For nBrs = 0 To WinStavki

                                ' Only records of the current OE are posted in this pass; the rest
                                ' of MatDok is skipped here and handled under their own OE.
                                If MatDok(nBrs).sOEDok = NizaDokNal(nVtor) Then
                                    ImaVtorDok = True
                                Else
                                    ImaVtorDok = False
                                End If

                                GStavkiOdDok = Nothing
                                Dim LocTekOd As String = ""

                                If ImaVtorDok Then
                                    ' Rows are built only if the OE appears in the space-separated
                                    ' OE list that OdrSifNal built for this document type.
                                    If ImaAvtKont(TekNalog(0).OrgEdinici, MatDok(nBrs).sOEDok) Then
                                        NapraviGStav(GStavkiOdDok, SAvtKont, _
                                        MatDok(nBrs), TekNalog(0), TekOpisRazlCena, MD)
                                        If ZabraniRazlDatDokNal = "D" AndAlso Not GStavkiOdDok Is Nothing Then ''TOA STO DA SE ZABRANE RAZLIKITE DATUMISNADOKUMENT
                                            Dim KomBaraj1 As New BazaNalozi
                                            Dim UlovReplace1 As Greski
                                            ' Loads the nalog named by the first generated row to
                                            ' compare its date with the document date.
                                            If KomBaraj1.Podigni(GStavkiOdDok(0).Sifra_Nal, Konv.TxtVoInt(GStavkiOdDok(0).Broj_nal), PodigniOpcii.Postoecki, UlovReplace1) Then
                                                ' Both month and year must match; for example, same
                                                ' month in different years is still rejected.
                                                If KomBaraj1.Datum_Nal.Month <> MatDok(nBrs).Datum_Dok.Month OrElse _
                                                 KomBaraj1.Datum_Nal.Year <> MatDok(nBrs).Datum_Dok.Year Then
                                                    txtZaPor.Text = txtZaPor.Text & "dok. " & UnvFormat.OeDokBroj(MatDok(nBrs).sOEDok, TekNalog(0).iTipDok.ToString, MatDok(nBrs).sBrDok)
                                                    If TekParam.Drzava = "HR" OrElse TekParam.Drzava = "SR" OrElse TekParam.Drzava = "CG" Then
                                                        txtZaPor.Text = txtZaPor.Text & "nije azuriran posto datum naloga je iz drugog meseca" & vbNewLine
                                                    Else
                                                        txtZaPor.Text = txtZaPor.Text & "ne e a`uriran bidejki datumot na nalogot e vo drug mesec" & vbNewLine
                                                    End If
                                                    ImaVtorDok = False
                                                End If
                                            End If

                                        End If

                                    End If
                                End If
                                ' No generated rows (no matching rule, or every amount zero) means
                                ' nothing to write for this record.
                                If GStavkiOdDok Is Nothing Then ImaVtorDok = False

                                If ImaVtorDok Then
                                    Dim TekStav1 As Integer
                                    bsemi = True
                                    Try
                                        ' One transaction per source record: all its rows and the
                                        ' RDokID stamp commit together or not at all.
                                        btrans = cn.BeginTransaction
                                        ima = True
                                        For TekStav1 = 0 To UBound(GStavkiOdDok)

                                            Dim TekStav As Integer = 0
                                            Dim Poraka As String = ""
                                            ' A failed save rolls back this record's rows, adds
                                            ' the account and the returned Poraka to the messages,
                                            ' and stops this record. The loop moves on to the next
                                            ' record in the same nalog.
                                            If Not BazaGStav.ZacuvajProveriGstavSlobodni(GStavkiOdDok(TekStav1).Sifra_Nal, GStavkiOdDok(TekStav1).Broj_nal, GStavkiOdDok(TekStav1).Datum_Nal, _
                                                GStavkiOdDok(TekStav1).RbrNalog, GStavkiOdDok(TekStav1).Kto, GStavkiOdDok(TekStav1).Datum_dok, _
                                                "", GStavkiOdDok(TekStav1).Sifra_OE, _
                                                GStavkiOdDok(TekStav1).Dolzi, GStavkiOdDok(TekStav1).Pobaruva, GStavkiOdDok(TekStav1).KojaVal, _
                                                 GStavkiOdDok(TekStav1).Dev_Dolzi, GStavkiOdDok(TekStav1).Dev_Pobaruva, GStavkiOdDok(TekStav1).Opis, _
                                                 GStavkiOdDok(TekStav1).Opis2, "", TekStav, btrans, Poraka, TekOpisRazlCena) Then
                                                Try
                                                    btrans.Rollback()
                                                    txtZaPor.Text = txtZaPor.Text & "Gre{ka pri vnes vo glk-konto " & _
                                                    GStavkiOdDok(TekStav1).Kto & Poraka & vbNewLine

                                                Catch

                                                End Try
                                                bsemi = False
                                                ima = False
                                                Exit For

                                            End If

                                        Next

                                        ' Reached only when every row saved; the stamp is written
                                        ' inside the same transaction before commit.
                                        If bsemi Then
                                            With IzmKom
                                                .CommandType = CommandType.StoredProcedure
                                                .CommandText = "sp_ZapisiBrNalVoRazlCeni"
                                                .Transaction = btrans
                                                .Parameters.Clear()
                                                .Parameters.Add(New SqlParameter("@RDokID", MatDok(nBrs).RDokID))
                                                .Parameters.Add(New SqlParameter("@Sifra_Nal", TekNalog(0).iSifNal))
                                                .Parameters.Add(New SqlParameter("@Broj_Nal", TekNalog(0).iBrNal))
                                                .ExecuteNonQuery()
                                            End With

                                            btrans.Commit()

                                            ' Cleared after commit so the Catch below does not try
                                            ' to roll back a finished transaction.
                                            ima = False
                                            BroiDokvoNalog = BroiDokvoNalog + 1
                                        Else
                                            If ima Then
                                                Try
                                                    btrans.Rollback()
                                                Catch

                                                End Try
                                                ima = False
                                            End If
                                        End If

                                    Catch ex As Exception
                                        If ima Then
                                            Try
                                                btrans.Rollback()
                                            Catch

                                            End Try
                                            ima = False
                                        End If
                                        txtZaPor.text = txtZaPor.text & ex.message & vbnewline
                                        txtZaPor.BackColor = Color.Red
                                    End Try
                                End If

                            Next

                            ' Unlocks the nalog after all of this OE's records, whether or not any
                            ' were committed.
                            OslobTekNalog(TekNalog(0).iSifNal.ToString, TekNalog(0).iBrNal.ToString)
                            ' BroiDokvoNalog counts committed records for this OE only; it is
                            ' reset for each OE at the top of the loop.
                            If BroiDokvoNalog > 0 Then
                                BrojOEnovNal = BrojOEnovNal + BroiDokvoNalog

                                txtZaPor.text = txtZaPor.text & "A`urirano za dokument " & NizaDokNal(nVtor) & "/" & TekNalog(0).iTipDok & " - " & BroiDokvoNalog & " stavki vo nalog " & TekNalog(0).iSifNal.ToString & "/" & TekNalog(0).iBrNal.ToString & vbNewLine


                            End If

                            ImaVtorDok = False
                            ' Adds the nalog to NizaNalog unless the same code and number are
                            ' already listed. This happens after a successful lock even when
                            ' nothing was committed.
                            nVtor1 = UBound(NizaNalog)
                            For nVtor2 = 0 To nVtor1
                                If NizaNalog(nVtor2).iSifNal = TekNalog(0).iSifNal AndAlso _
                                NizaNalog(nVtor2).iBrNal = TekNalog(0).iBrNal Then
                                    ImaVtorDok = True
                                    Exit For
                                End If
                            Next

                            If Not ImaVtorDok Then
                                ReDim Preserve NizaNalog(nVtor1 + 1)
                                NizaNalog(nVtor1 + 1).iSifNal = TekNalog(0).iSifNal
                                NizaNalog(nVtor1 + 1).iBrNal = TekNalog(0).iBrNal
                                NizaNalog(nVtor1 + 1).DatNal = TekNalog(0).DatNal
                            End If
                        End If
                    End If
                Next

            End With
        Next
        Dim MaxRBR As SqlCommand
        MaxRBR = New SqlCommand

        ' Calls sp_BrisiGstavSo0Iznos for each nalog touched in this call, after all posting is
        ' done.
        For nPrv = 0 To UBound(NizaNalog)
            With MaxRBR
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_BrisiGstavSo0Iznos"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Nal", NizaNalog(nPrv).iSifNal))
                .Parameters.Add(New SqlParameter("@Broj_Nal", NizaNalog(nPrv).iBrNal))
                .ExecuteNonQuery()
            End With
        Next

        ' Each row returned by sp_ZatvNalozi names a nalog that the procedure reports as having a
        ' balance; each one is listed in the messages.
        If bZatvNal Then


            For nPrv = 0 To UBound(NizaNalog)
                With MaxRBR
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_ZatvNalozi"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_Nal", NizaNalog(nPrv).iSifNal))
                    .Parameters.Add(New SqlParameter("@Broj_Nal", NizaNalog(nPrv).iBrNal))
                    .Parameters.Add(New SqlParameter("@Broj_NalDo", NizaNalog(nPrv).iBrNal))
                    .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@Sts_Kniz", "D"))

                    DrDr = .ExecuteReader
                    With DrDr
                        While .Read
                            Dim TekSifNal As String = Konv.ObjVoStr(.Item("Sifra_Nal"))
                            Dim TekBrNal As String = Konv.ObjVoStr(.Item("Broj_Nal"))
                            txtZaPor.text = txtZaPor.text & "Nal " & TekSifNal & "/" & TekBrNal & " ima saldo i ne e zatvoren" & vbNewLine
                        End While
                        .Close()
                    End With
                End With
            Next


        End If

        ' Reported only when ImeOvojObj is blank; in the PustajSoKontrola path this summary is not
        ' written.
        If BrojOEnovNal = 0 AndAlso TekParam.ImeOvojObj = "" Then
            txtZaPor.text = txtZaPor.text & vbNewLine & "NE SE A@URIRA NI EDEN DOKUMENT"

            If SifOrgEd <> "" Then
                txtZaPor.text = txtZaPor.text & " ZA Org." & SifOrgEd & vbNewLine
            End If
        End If

    End Sub

    ''' <summary>
    ''' Resolves an open nalog for each entry. When iBrNal is below 1, it takes the current number
    ''' from BazaBrNal, or creates nalog 1 dated today with Sts_kniz "N" if none exists. It then
    ''' loads the nalog and, unless it is closed (Sts_kniz "D"), copies its date, number and
    ''' Broj_rek and sets VoRed. With DaliAvtKont "D", it also fetches the starting row ordinal.
    ''' </summary>
    Private Shared Sub OdrediBrNal(ByRef Nalozi() As Knizi, ByRef txtZaPor As OpstTextBox, ByVal DaliAvtKont As String)
        Dim bVoRed As Boolean = True
        Dim WinNal As Integer = UBound(Nalozi)
        Dim DrBrNal As New BazaBrNal
        Dim DrNalozi As New BazaNalozi
        Dim Postoi As Boolean
        Dim UlovReplace As Greski


        ''PRIPREMA za azurirane!!


        Postoi = False
        Dim bprivnum, BrNalog As Integer
        With DrNalozi
            For bprivnum = 0 To WinNal

                If Nalozi(bprivnum).iBrNal < 1 Then
                    DrBrNal.Sifra_Nal = Nalozi(bprivnum).iSifNal
                    If Not DrBrNal.Podigni(True, PodigniOpcii.Postoecki, UlovReplace) Then

                        With DrNalozi
                            .Odnovo()
                            .Sifra_Nal = Nalozi(bprivnum).iSifNal
                            .Broj_Nal = 1
                            .Datum_Nal = Date.Today
                            .Sts_kniz = "N"
                            .VleguvaVoRekap = "D"
                            ' Zacuvaj's result is compared with True, so a failed save leaves
                            ' VoRed False and writes a message.
                            If .Zacuvaj(UlovReplace) = bVoRed Then
                                Nalozi(bprivnum).iBrNal = 1
                                Nalozi(bprivnum).DatNal = Date.Today
                                Nalozi(bprivnum).VoRed = True
                                Postoi = True
                            Else
                                txtZaPor.Text = txtZaPor.Text & "NE E NAPRAVEN NALOG 1 ZA TIP NALOG " & Nalozi(bprivnum).iSifNal & vbNewLine
                            End If
                        End With

                    Else
                        BrNalog = Convert.ToInt32(DrBrNal.Broj_nal)
                    End If
                Else
                    BrNalog = Nalozi(bprivnum).iBrNal
                End If

                ' Skipped after a fresh nalog 1 is created, because that entry already has its
                ' number, date and VoRed.
                If Not Postoi Then
                    With DrNalozi
                        .Odnovo()
                        .Sifra_Nal = Nalozi(bprivnum).iSifNal
                        .Broj_Nal = BrNalog
                        If Not .Podigni(True, PodigniOpcii.Postoecki, UlovReplace) Then
                            ' Failure is shown both in a message box and in the message text;
                            ' VoRed stays False.
                            MsgBox("NE MO@E DA SE PODIGNE NALOGOT " & Nalozi(bprivnum).iSifNal & "/" & Convert.ToString(.Broj_Nal))
                            txtZaPor.Text = txtZaPor.Text & "NE MO@E DA SE PODIGNE NALOGOT " & Nalozi(bprivnum).iSifNal & "/" & Convert.ToString(.Broj_Nal) & vbNewLine
                        Else
                            If .Sts_kniz = "D" Then
                                txtZaPor.Text = txtZaPor.Text & "NALOGOT " & _
                                Nalozi(bprivnum).iSifNal & "/" & _
                                Convert.ToString(.Broj_Nal) & _
                                " E ZATVOREN I NE E IZVRSENO AZURIRANJE ZA OVOJ TIP" & vbNewLine
                            Else
                                Nalozi(bprivnum).DatNal = .Datum_Nal
                                Nalozi(bprivnum).iBrNal = .Broj_Nal
                                Nalozi(bprivnum).BrojRek = .Broj_rek
                                Nalozi(bprivnum).VoRed = True
                            End If
                        End If
                    End With
                End If
            Next
        End With

        If DaliAvtKont = "D" Then
            Dim AvtDrNalozi As New SqlClient.SqlCommand

            With AvtDrNalozi
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_MaxRbrZaNalog"
                Dim BrojRBR As Integer
                For BrojRBR = 0 To UBound(Nalozi)
                    If Nalozi(BrojRBR).VoRed = bVoRed Then
                        With AvtDrNalozi
                            .Parameters.Clear()
                            ' iSifNal must be numeric text in Int16 range, or Convert.ToInt16
                            ' throws.
                            .Parameters.Add(New SqlParameter("@Sifra_Nal", Convert.ToInt16(Nalozi(BrojRBR).iSifNal)))
                            .Parameters.Add(New SqlParameter("@Broj_Nal", Nalozi(BrojRBR).iBrNal))
                            .Parameters.Add(New SqlParameter("@Max1", SqlDbType.Int))
                            .Parameters("@Max1").Direction = ParameterDirection.Output
                            .Parameters("@Max1").Value = 0
                            .Parameters.Add(New SqlParameter("@Max2", SqlDbType.Int))
                            .Parameters("@Max2").Direction = ParameterDirection.Output
                            .Parameters("@Max2").Value = 0
                            .ExecuteNonQuery()
                            ' TekRbr becomes the larger of the two outputs; for example, Max1 12
                            ' and Max2 15 give 15, so the next row gets ordinal 16.
                            Nalozi(BrojRBR).TekRbr = Konv.ObjVoInt(AvtDrNalozi.Parameters("@Max1").Value)
                            If Konv.ObjVoInt(AvtDrNalozi.Parameters("@Max2").Value) > Nalozi(BrojRBR).TekRbr Then
                                Nalozi(BrojRBR).TekRbr = Konv.ObjVoInt(AvtDrNalozi.Parameters("@Max2").Value)
                            End If
                        End With
                    End If
                Next

            End With
        End If
        ' Lets the form repaint the messages appended so far.
        Application.DoEvents()
    End Sub

#Region "OdrediSifra"

    ''' <summary>
    ''' Builds the document-type list from sp_DajTipDokZaAzur (optionally one SifDok), each with the
    ''' user's nalog number. It then expands the posting rules into SAvtKont. For each document type
    ''' with a Sif_GrDok, it multiplies OE groups, receiver groups, their member OEs and BazaAvtKont
    ''' rule rows into one entry each. It returns False when no types exist, or when a rule's
    ''' different nalog is missing or closed.
    ''' </summary>
    Private Shared Function OdrSifNal(ByRef Nalozi() As Knizi, _
                                        ByRef SifDok As String, _
                                        ByRef BrNal As String, _
                                        ByRef txtZaPor As OpstTextBox, _
                                        ByRef SAvtKont() As AvtKontOE, _
                                        ByVal Sifra_OE As String _
                                        ) As Boolean

        Dim BazaTipDok As New BazaTipDok
        Dim BazaNalozi As New BazaNalozi
        Dim Komanda As New SqlClient.SqlCommand
        Dim UlovReplace As Greski
        Dim TekDel1, TekDel2 As Integer
        Dim nPrv, waut As Integer
        Dim Broj As Integer

        Dim i As Integer = -1
        ' Starts with 61 slots and grows by 50.
        Dim WinNalozi As Integer = 60
        ReDim Nalozi(WinNalozi)
        With Komanda
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_DajTipDokZaAzur"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_dok", IIf(SifDok = "", DBNull.Value, SifDok)))
            ' The code list is passed as one comma-separated string parameter, and the procedure
            ' does the filtering.
            .Parameters.Add(New SqlParameter("@KoiSifri", "902,903,904"))
            Dim DrNal1 As SqlClient.SqlDataReader = .ExecuteReader
            With DrNal1
                While .Read
                    i = i + 1
                    If i > WinNalozi Then

                        WinNalozi = WinNalozi + 50
                        ReDim Preserve Nalozi(WinNalozi)
                    End If
                    Nalozi(i).iTipDok = Convert.ToInt32(.Item("Sifra_dok"))
                    Nalozi(i).iSifNal = Convert.ToString(.Item("Sifra_Nal")).Trim
                    Nalozi(i).iBrNal = Konv.TxtVoInt(BrNal)
                    Nalozi(i).SifGrDok = Konv.ObjVoStr(.Item("Sif_GrDok"))
                    Nalozi(i).VlIzl = Konv.ObjVoStr(.Item("Vl_Izl"))
                    Nalozi(i).ImaDanok = Konv.ObjVoStr(.Item("ImaDanok"))
                    Nalozi(i).VoRed = False
                End While

                .Close()
            End With
            ' Trims to the rows read; with none, i is -1 and the function reports and returns
            ' False below.
            ReDim Preserve Nalozi(i)

            ''nema sop nalog 
            If i = -1 Then
                If TekParam.Drzava = "HR" OrElse TekParam.Drzava = "SR" OrElse TekParam.Drzava = "CG" Then
                    txtZaPor.Text = "NEMA TIPOVA DOKUMENTA ZA AZURIRANJE"
                Else
                    txtZaPor.Text = "NEMA TIPOVI DOKUMENTI ZA KOI E PREDVIDENO AZURIRANJE"
                End If
                Return False
            End If

            Broj = -1
            Dim WinAvtKontOE As Integer = 200
            ReDim SAvtKont(WinAvtKontOE)
            Dim KoiNal As Integer
            For KoiNal = 0 To UBound(Nalozi)
                If Nalozi(KoiNal).SifGrDok.Trim <> "" Then

                    Dim TekKomanda As New SqlClient.SqlCommand
                    Dim WinAvtKont As Integer = -1
                    Dim WinBrWinOE As Integer = 30
                    Dim WinAvtWinOE As Integer = -1
                    Dim BrStavkiOE As Integer = -1
                    Dim TekPrObj() As String
                    Dim TekOrgOb() As String
                    Dim BrojOE As Integer = 0
                    Dim TekStav As Integer
                    Dim TekSifOE As String = ""
                    ReDim TekPrObj(WinBrWinOE)
                    ReDim TekOrgOb(WinBrWinOE)
                    With TekKomanda
                        .Connection = cn
                        .CommandType = CommandType.StoredProcedure
                        ' Reads the OE-group codes that have rules for this document group,
                        ' optionally narrowed to Sifra_OE; any row marks the type with AvtKont
                        ' "D".
                        .CommandText = "sp_AvtKontZaGrDok"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@Sif_GrDok", Nalozi(KoiNal).SifGrDok))
                        .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(Sifra_OE = "", DBNull.Value, Sifra_OE)))
                        .Parameters.Add(New SqlParameter("@Sif_GrOrg", DBNull.Value))
                        Dim TekDR As SqlDataReader = .ExecuteReader
                        With TekDR
                            While .Read
                                Nalozi(KoiNal).AvtKont = "D"
                                WinAvtKont = WinAvtKont + 1
                                If WinAvtKont > WinBrWinOE Then
                                    WinBrWinOE = WinBrWinOE + 10
                                    ReDim Preserve TekPrObj(WinBrWinOE)
                                End If
                                TekPrObj(WinAvtKont) = Konv.ObjVoStr(.Item("Sif_GrOrg"))
                            End While
                            .Close()
                        End With
                        ReDim Preserve TekPrObj(WinAvtKont)
                    End With

                    ''AVT KONT ZA PRIMENIOT OE!
                    With TekKomanda
                        .Connection = cn
                        .CommandType = CommandType.StoredProcedure
                        ' Reads the receiver-group codes for the same document group; they
                        ' multiply the rule entries below.
                        .CommandText = "sp_AvtKontPrimZaGrDok"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@Sif_GrDok", Nalozi(KoiNal).SifGrDok))
                        Dim TekDR As SqlDataReader = .ExecuteReader
                        WinBrWinOE = 30
                        With TekDR
                            While .Read
                                WinAvtWinOE = WinAvtWinOE + 1
                                If WinAvtWinOE > WinBrWinOE Then
                                    WinBrWinOE = WinBrWinOE + 10
                                    ReDim Preserve TekOrgOb(WinBrWinOE)
                                End If
                                TekOrgOb(WinAvtWinOE) = Konv.ObjVoStr(.Item("Sif_GrOrg_Prima"))
                            End While
                            .Close()
                        End With
                        ' A single row with an empty receiver code is treated as no receivers.
                        ' With no rows at all, the index is -1 and the array becomes empty.
                        If WinAvtWinOE = 0 And TekOrgOb(0) = "" Then
                            ReDim TekOrgOb(-1)
                            WinAvtWinOE = -1
                        Else
                            ReDim Preserve TekOrgOb(WinAvtWinOE)
                        End If

                        BrStavkiOE = WinAvtWinOE
                        ' BrojOE is the upper bound of the receiver loop; it stays 0 for zero or
                        ' one receivers, so the loop runs once, with TekSifOE "" when there are
                        ' none.
                        If WinAvtWinOE > 0 Then BrojOE = WinAvtWinOE

                    End With
                    If WinAvtKont > -1 Then
                        For TekStav = 0 To UBound(TekPrObj)
                            Dim TGrOrg As New BazaGrOrg
                            Dim grk As Greski
                            If TGrOrg.Podigni(TekPrObj(TekStav), PodigniOpcii.Postoecki, grk) Then

                                ' Appends the group's OE list plus a space; commas are removed at
                                ' the end of the type, so ImaAvtKont can split on whitespace.
                                Nalozi(KoiNal).OrgEdinici = Nalozi(KoiNal).OrgEdinici & _
                                TGrOrg.DajNizaOrgEd & " "
                                For TekDel1 = 0 To BrojOE
                                    If WinAvtWinOE = -1 Then
                                        TekSifOE = ""
                                    Else
                                        TekSifOE = TekOrgOb(TekDel1)
                                    End If
                                    Dim TekAvtKont As New BazaAvtKont
                                    With TekAvtKont
                                        .Sif_GrDok = Nalozi(KoiNal).SifGrDok
                                        .Sif_GrOrg = TekPrObj(TekStav)
                                        .Sif_GrOrg_Prima = TekSifOE
                                    End With
                                    Dim TekBHodni() As AvtKont = TekAvtKont.Stavki
                                    Dim BrStavGrOE As Integer
                                    BrStavGrOE = -1
                                    Dim BrStav As Integer = 0
                                    Dim TekGrOE() As String = TGrOrg.OrgEdinici
                                    Dim GrOrgEdOdPrima() As String
                                    ReDim GrOrgEdOdPrima(-1)
                                    ' Without a receiver, BrStav stays 0, so the loops run once
                                    ' and Sifra_Prim is "". If the receiver group cannot be
                                    ' loaded, its member list is empty, BrStav is -1 and no
                                    ' entries are made for it.
                                    If TekSifOE <> "" Then
                                        Dim CitajGrOrgEdOdPrima As New BazaGrOrg
                                        With CitajGrOrgEdOdPrima
                                            If .Podigni(TekSifOE, PodigniOpcii.Postoecki, grk) Then
                                                GrOrgEdOdPrima = .OrgEdinici
                                            End If
                                        End With
                                        BrStav = UBound(GrOrgEdOdPrima)
                                        BrStavGrOE = BrStav
                                    End If
                                    ' Entries made = receiver OEs × OEs in the group × rule rows;
                                    ' for example, 2 × 3 × 4 gives 24 SAvtKont entries.
                                    For TekDel2 = 0 To BrStav
                                        For waut = 0 To UBound(TekGrOE)
                                            For nPrv = 0 To UBound(TekBHodni)

                                                Broj = Broj + 1
                                                ' SAvtKont starts with 201 slots and grows by 100;
                                                ' Broj is shared across all document types.
                                                If Broj > WinAvtKontOE Then
                                                    WinAvtKontOE = WinAvtKontOE + 100
                                                    ReDim Preserve SAvtKont(WinAvtKontOE)
                                                End If
                                                SAvtKont(Broj).Sifra_OE = TekGrOE(waut)
                                                SAvtKont(Broj).Sifra_Dok = Nalozi(KoiNal).iTipDok.ToString

                                                If BrStavGrOE = -1 Then
                                                    SAvtKont(Broj).Sifra_Prim = ""
                                                Else
                                                    SAvtKont(Broj).Sifra_Prim = GrOrgEdOdPrima(TekDel2)
                                                End If

                                                SAvtKont(Broj).Sifra_Nal = TekBHodni(nPrv).SifNal.Trim
                                                SAvtKont(Broj).Kto_Anal = TekBHodni(nPrv).Kto
                                                SAvtKont(Broj).DP = TekBHodni(nPrv).DP
                                                SAvtKont(Broj).Kumul = TekBHodni(nPrv).Kumul
                                                SAvtKont(Broj).FillRazl = TekBHodni(nPrv).FillRazl
                                                SAvtKont(Broj).POsn = TekBHodni(nPrv).POsn
                                                SAvtKont(Broj).KojIznos = TekBHodni(nPrv).KojIznos.Trim
                                                SAvtKont(Broj).PlusMinus = TekBHodni(nPrv).PlusMinus
                                                SAvtKont(Broj).OrgEd_OdPrima = TekBHodni(nPrv).OrgEd_OdPrima
                                                SAvtKont(Broj).Kto_OdDok = TekBHodni(nPrv).Kto_OdDok
                                                SAvtKont(Broj).Knizi_VoOE = TekBHodni(nPrv).Knizi_VoOE

                                                ' A rule routed to a different nalog code takes the
                                                ' user-entered number if above 0, otherwise the
                                                ' current one from BazaBrNal. It then checks that
                                                ' the nalog exists and is open and stores its date.
                                                ' Any failure aborts the whole setup.
                                                If SAvtKont(Broj).Sifra_Nal <> Nalozi(KoiNal).iSifNal _
                                                And SAvtKont(Broj).Sifra_Nal <> "" Then
                                                    If Konv.TxtVoInt(BrNal) > 0 Then
                                                        SAvtKont(Broj).Broj_Nal = BrNal
                                                    Else
                                                        Dim DrBrNal As New BazaBrNal
                                                        DrBrNal.Sifra_Nal = SAvtKont(Broj).Sifra_Nal
                                                        If Not DrBrNal.Podigni(True, PodigniOpcii.Postoecki, UlovReplace) Then
                                                            MessageBox.Show("NEMA TEKOVEN NALOG ZA TIP NALOG " & SAvtKont(Broj).Sifra_Nal)
                                                            Return False
                                                        Else
                                                            SAvtKont(Broj).Broj_Nal = DrBrNal.Broj_nal
                                                        End If
                                                    End If
                                                    Dim BazaBrNalozi As New BazaNalozi
                                                    With BazaBrNalozi
                                                        .Sifra_Nal = SAvtKont(Broj).Sifra_Nal
                                                        .Broj_Nal = Konv.TxtVoInt(SAvtKont(Broj).Broj_Nal)
                                                        If Not .Podigni(True, PodigniOpcii.Postoecki, UlovReplace) Then
                                                            MessageBox.Show("NE POSTOI NALOG " & SAvtKont(Broj).Sifra_Nal & "/" & SAvtKont(Broj).Broj_Nal & vbCr & "PRVO OTVORI GO NALOGOT")
                                                            Return False
                                                        Else
                                                            If .Sts_kniz = "D" Then
                                                                If TekParam.Drzava = "HR" OrElse TekParam.Drzava = "SR" OrElse TekParam.Drzava = "CG" Then
                                                                    txtZaPor.Text = "NALOGOT JE ZATVOREN"
                                                                Else
                                                                    txtZaPor.Text = "NALOGOT E VEKE PROKNIZAN"
                                                                End If
                                                                Return False
                                                            Else
                                                                SAvtKont(Broj).Datum_Nal = .Datum_Nal
                                                            End If

                                                        End If
                                                    End With
                                                End If
                                            Next
                                        Next
                                    Next
                                Next
                            End If

                        Next
                    End If
                End If
                ' Removes commas so the list keeps only space-separated OE codes.
                Nalozi(KoiNal).OrgEdinici = Replace(Nalozi(KoiNal).OrgEdinici, ",", "")
            Next

            ' Trims to the entries built; with none, SAvtKont is empty and no rows can be
            ' generated later.
            ReDim Preserve SAvtKont(Broj)

            Dim DrBrAnal As New BazaAnal
            If Broj > -1 Then

                WinAvtKontOE = Broj
                ' Broj is reused as the loop index. Accounts that BazaAnal cannot load keep empty
                ' DaliDev/DaliKupuv/DaliOrg, so DodajGstavkiOdDok will not set an OE on their
                ' rows.
                For Broj = 0 To UBound(SAvtKont)
                    With DrBrAnal
                        .Odnovo()
                        If .Podigni(SAvtKont(Broj).Kto_Anal, PodigniOpcii.Postoecki, UlovReplace) Then
                            SAvtKont(Broj).DaliDev = .DaliDev
                            SAvtKont(Broj).DaliKupuv = .DaliKupuv
                            SAvtKont(Broj).DaliOrg = .DaliOrg
                        End If
                    End With
                Next


            End If
        End With

        Return True

    End Function

    ''' <summary>
    ''' Computes the quantity-weighted difference without tax (IznDolz) and with tax (IznPoba). It
    ''' then appends one row per matching rule with a non-zero amount. For example, Kolic 2, KrCena
    ''' 100 net, PocCena 94.4 gross and POsn 18: the net prices 100 and 80 give IznDolz 40, the
    ''' gross prices 118 and 94.4 give IznPoba 47.2, and dok-ddv gives 7.2.
    ''' </summary>
    Private Shared Sub NapraviGStav(ByRef GstavkiOdDok() As GStavki, ByRef MAvtKont() As AvtKontOE, _
    ByVal TekMatDok As MatDokumenti, ByRef TekNalog As Knizi, ByVal KnizZbRazlCeni As String, ByVal OpisGstav As String)

        Dim tekBezDanok, tekSoDanok, StaraBezDanok, StaraSoDanok As Decimal
        Dim IznDolz, IznPoba As Decimal
        Dim i, TmpSif As Integer
        Dim IznVoSoma, IznNaStav As Decimal
        Dim ZbirnaNasoka() As String
        ReDim ZbirnaNasoka(-1)
        GstavkiOdDok = Nothing
        If TekMatDok.DanKrCena = "N" Then
            tekBezDanok = TekMatDok.KrCena
            tekSoDanok = TekMatDok.KrCena * (1 + TekMatDok.POsn / 100)
        Else
            tekSoDanok = TekMatDok.KrCena
            tekBezDanok = TekMatDok.KrCena / (1 + TekMatDok.POsn / 100)
        End If
        If TekMatDok.DanPocCena = "N" Then
            StaraBezDanok = TekMatDok.PocCena
            StaraSoDanok = TekMatDok.PocCena * (1 + TekMatDok.POsn / 100)
        Else
            StaraSoDanok = TekMatDok.PocCena
            StaraBezDanok = TekMatDok.PocCena / (1 + TekMatDok.POsn / 100)
        End If
        ' Each total is rounded to 2 decimals separately, so the tax part (IznPoba - IznDolz) is
        ' the difference of two rounded values.
        IznDolz = Math.Round(TekMatDok.Kolic * (tekBezDanok - StaraBezDanok), 2)
        IznPoba = Math.Round(TekMatDok.Kolic * (tekSoDanok - StaraSoDanok), 2)

        ' A rule applies when its document type and OE match. A rule POsn of 0 accepts any rate;
        ' otherwise the rate must equal the record's POsn.
        For i = 0 To UBound(MAvtKont)
            If MAvtKont(i).Sifra_Dok = TekNalog.iTipDok.ToString _
            And MAvtKont(i).Sifra_OE = TekMatDok.sOEDok Then

                IznNaStav = 0
                TmpSif = 0
                If MAvtKont(i).POsn = 0 OrElse MAvtKont(i).POsn = TekMatDok.POsn Then
                    ' The KojIznos suffix chooses the amount. Any other suffix leaves 0, and zero
                    ' amounts produce no row.
                    If MAvtKont(i).KojIznos.EndsWith("dok-netobezddv") Then
                        IznNaStav = IznDolz
                    ElseIf MAvtKont(i).KojIznos.EndsWith("dok-zadolz") Then
                        IznNaStav = IznPoba
                    ElseIf MAvtKont(i).KojIznos.EndsWith("dok-ddv") Then
                        IznNaStav = IznPoba - IznDolz
                    End If
                    ' A "-" rule flips the sign, so a price drop with a "-" rule yields a positive
                    ' amount.
                    If MAvtKont(i).PlusMinus = "-" Then
                        IznNaStav = IznNaStav * -1
                    End If
                    If IznNaStav <> 0 Then
                        DodajGstavkiOdDok(GstavkiOdDok, MAvtKont(i), _
                        TekMatDok, TekNalog, IznNaStav, KnizZbRazlCeni, OpisGstav)
                    End If
                End If

            End If

            TekNalog.TekRbr = TekNalog.TekRbr
        Next
    End Sub


    ''' <summary>
    ''' Appends one row, starting the array when it is Nothing. TekNalog is passed ByRef down from
    ''' AzurDok, so incrementing TekRbr numbers rows consecutively across all records of the same OE
    ''' and nalog.
    ''' </summary>
    Private Shared Sub DodajGstavkiOdDok(ByRef GstavkiOdDok() As GStavki, ByRef MAvtKont As AvtKontOE, _
    ByVal TekMatDok As MatDokumenti, ByRef TekNalog As Knizi, _
    ByVal Izn As Decimal, ByVal KnizZbRazlCeni As String, ByVal OpisGstav As String)
        Dim SifNalozi As String

        Dim BrojNedozv, TekBrStav As Integer
        Dim lOpis As String = OpisGstav
        If KnizZbRazlCeni = "N" Then lOpis = lOpis & " " & TekNalog.iTipDok.ToString
        BrojNedozv = 0

        If GstavkiOdDok Is Nothing Then
            TekBrStav = 0
            ReDim GstavkiOdDok(TekBrStav)
        Else
            TekBrStav = UBound(GstavkiOdDok) + 1
            ReDim Preserve GstavkiOdDok(TekBrStav)
        End If

        GstavkiOdDok(TekBrStav).DaliKup = "N"
        GstavkiOdDok(TekBrStav).Sifra_OE = ""
        GstavkiOdDok(TekBrStav).AnID = 0
        GstavkiOdDok(TekBrStav).DokrID = 0
        GstavkiOdDok(TekBrStav).Opis = lOpis
        GstavkiOdDok(TekBrStav).Opis2 = ""
        GstavkiOdDok(TekBrStav).KojaVal = ""

        TekNalog.TekRbr = TekNalog.TekRbr + 1
        GstavkiOdDok(TekBrStav).RbrNalog = TekNalog.TekRbr
        SifNalozi = MAvtKont.Sifra_Nal.Trim

        ' The row goes into the nalog held in TekNalog, not the nalog code stored on the rule.
        GstavkiOdDok(TekBrStav).Sifra_Nal = TekNalog.iSifNal.ToString
        GstavkiOdDok(TekBrStav).Broj_nal = TekNalog.iBrNal.ToString
        GstavkiOdDok(TekBrStav).Datum_Nal = TekNalog.DatNal
        GstavkiOdDok(TekBrStav).Datum_dok = TekMatDok.dDatDok

        GstavkiOdDok(TekBrStav).Kto = MAvtKont.Kto_Anal
        ' An OE is attached only when the account requires it: the rule's Knizi_VoOE if set,
        ' otherwise the document's own OE.
        If MAvtKont.DaliOrg = "D" Then
            If MAvtKont.Knizi_VoOE <> "" Then
                GstavkiOdDok(TekBrStav).Sifra_OE = MAvtKont.Knizi_VoOE
            Else
                GstavkiOdDok(TekBrStav).Sifra_OE = TekMatDok.sOEDok
            End If

        End If

        ' DP "D" puts the amount on Dolzi, any other value on Pobaruva; the amount may be
        ' negative.
        If MAvtKont.DP = "D" Then
            GstavkiOdDok(TekBrStav).Dolzi = Izn
            GstavkiOdDok(TekBrStav).Dev_Dolzi = 0
        Else
            GstavkiOdDok(TekBrStav).Pobaruva = GstavkiOdDok(TekBrStav).Pobaruva + Izn
            GstavkiOdDok(TekBrStav).Dev_Pobaruva = GstavkiOdDok(TekBrStav).Dev_Pobaruva + 0
        End If


    End Sub

    ''' <summary>
    ''' Returns True when OE, trimmed, equals one of the whitespace-separated codes in OrgEdinici.
    ''' It returns False for Nothing or a blank list.
    ''' </summary>
    Private Shared Function ImaAvtKont(ByVal OrgEdinici As String, ByVal OE As String) As Boolean
        Dim NizaOrgEd() As String

        Dim br As Integer
        ReDim NizaOrgEd(50)
        If OrgEdinici Is Nothing Then Return False

        If OrgEdinici.Trim <> "" Then
            NizaOrgEd = OrgEdinici.Trim.Split()

            For br = 0 To UBound(NizaOrgEd)

                If OE.Trim = NizaOrgEd(br).Trim Then Return True

            Next
        End If
        Return False

    End Function
#End Region
#Region "Proverki"

    ''' <summary>
    ''' Rejects a missing or non-positive nalog number only when the setting moraazsobrnal is "D";
    ''' otherwise any value passes.
    ''' </summary>
    Private Shared Function Proverki(ByVal TekBrNal As String) As Boolean
        Dim BrNal As Integer = Konv.TxtVoInt(TekBrNal)

        If BrNal < 1 Then
            Dim TekDet As String = TekParam.ZemiStr("moraazsobrnal")

            If TekDet = "D" Then
                Msg.Por("MoraBrNal") : Return False
            End If

        End If

        Return True

    End Function

    ''' <summary>
    ''' Entering an OE clears the OE group, since IzvrsiObrabotka would otherwise use the group. It
    ''' also clears and recolors the message box after a previous red error.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated

        If txtOrgEd.Text <> "" Then
            txtGrOrgEd.Text = ""
        End If

        TekstPoraki.Text = ""
        TekstPoraki.BackColor = SystemColors.ControlLightLight

    End Sub

    ''' <summary>
    ''' The nalog number can be typed only when a document code is given. The label then gets the
    ''' type's nalog code and current number appended, when a current number exists.
    ''' </summary>
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        If txtSifDok.Text.Trim = "" Then
            txtBrNal.ReadOnly = True
        Else
            txtBrNal.ReadOnly = False
            Dim KomandaOpis As New SqlClient.SqlCommand
            Dim VraknaDRBrNal As SqlClient.SqlDataReader
            Dim BrojNAl As String
            With KomandaOpis
                .Connection = cn
                .CommandType = CommandType.Text
                ' The LEFT OUTER JOIN still returns the type row when no current number exists;
                ' Broj_Nal is then DBNull, and the label is left unchanged.
                .CommandText = "SELECT T.Sifra_Nal, B.Broj_Nal FROM TipDok T LEFT OUTER JOIN BrNal B ON T.Sifra_Nal = B.Sifra_Nal WHERE T.Sifra_Dok=@Sifra_Dok"
                .Parameters.Add(New SqlParameter("@Sifra_Dok", txtSifDok.Text))
                VraknaDRBrNal = .ExecuteReader
            End With
            With VraknaDRBrNal
                If .Read Then
                    BrojNAl = Konv.ObjVoStr(.Item("Broj_Nal"))
                    If BrojNAl <> "" Then

                        With lblImeDok
                            .Text = _
                            .Text & "  nal." & Convert.ToString(VraknaDRBrNal.Item("Sifra_Nal")) & "/" & BrojNAl
                        End With
                    End If
                End If

                .Close()
            End With


        End If
    End Sub
    ''' <summary>
    ''' Tries to lock the nalog through SrvGlk. The Greska and Zafaten results are reported and
    ''' return False; any other status counts as locked.
    ''' </summary>
    Private Shared Function ZafatiNalog(ByRef txtZaPor As OpstTextBox, ByVal Sifra_Nal As String, ByVal Broj_Nal As String) As Boolean
        Dim wStatus As SrvGlk.ZafatenNalog
        ' Repaints the form before the possibly slow lock call.
        Application.DoEvents()
        wStatus = SrvGlk.Proveri_I_Zafati_Nalog(Sifra_Nal, Broj_Nal)
        If wStatus = SrvGlk.ZafatenNalog.Greska OrElse _
        wStatus = SrvGlk.ZafatenNalog.Zafaten Then

            JaviNemozeNalog(txtZaPor, wStatus, Sifra_Nal, Broj_Nal)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Writes a message for the two failure statuses; other statuses add nothing.
    ''' </summary>
    Private Shared Sub JaviNemozeNalog(ByRef txtZaPor As OpstTextBox, ByVal wStatus As SrvGlk.ZafatenNalog, ByVal Sifra_Nal As String, ByVal Broj_Nal As String)
        If wStatus = SrvGlk.ZafatenNalog.Zafaten Then
            txtZaPor.Text = txtZaPor.Text & "Nalogot " & Sifra_Nal & "/" & Broj_Nal & " e zafaten od druga stanica" & vbNewLine
        ElseIf wStatus = SrvGlk.ZafatenNalog.Greska Then
            txtZaPor.Text = txtZaPor.Text & "Greska pri proverka na zafatenost na nalog " & Sifra_Nal & "/" & Broj_Nal & vbNewLine
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of ZafatiNalog; AzurDok calls it after each locked OE pass.
    ''' </summary>
    Private Shared Sub OslobTekNalog(ByVal Sifra_nal As String, ByVal Broj_Nal As String)
        SrvGlk.Oslobodi_Nalog(Sifra_nal, Broj_Nal)
    End Sub

    ''' <summary>
    ''' Entering a group clears the single OE, keeping the two filters mutually exclusive.
    ''' </summary>
    Private Sub txtGrOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrOrgEd.Validated
        If txtGrOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Calls sp_OtvAzurRazlCena with the same OE, group, document and date filters. Empty fields
    ''' are sent as DBNull, and a country-dependent message is shown; any exception is shown in a
    ''' message box.
    ''' </summary>
    Private Sub cmdOtv_Click(sender As Object, e As EventArgs) Handles cmdOtv.Click
        ' Both dates must share month and year; for example, months 1 and 2 of one year are
        ' rejected, and so is the same month in two different years.
        If txtDatOd.Value.Month <> txtDatDo.Value.Month OrElse _
    txtDatOd.Value.Year <> txtDatDo.Value.Year Then
            MessageBox.Show(" NE MOZE DA SE OTVARAAT RAZLIKI ZA POVEKE OD 1 MESEC")
            Exit Sub
        End If


        Dim TekKom As New SqlClient.SqlCommand
        Try
            With TekKom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_OtvAzurRazlCena"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_oe", IIf(txtOrgEd.Text = "", DBNull.Value, txtOrgEd.Text)))
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", IIf(txtGrOrgEd.Text = "", DBNull.Value, txtGrOrgEd.Text)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", IIf(txtSifDok.Text = "", DBNull.Value, txtSifDok.Text)))
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatDo.Value))
                .ExecuteNonQuery()
                If TekParam.Drzava = "HR" OrElse TekParam.Drzava = "SR" OrElse TekParam.Drzava = "CG" Then
                    TekstPoraki.Text = "Dokumenti su otvoreni"
                Else
                    TekstPoraki.Text = "Otvoreni se dokumentite"
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


#End Region

End Class
