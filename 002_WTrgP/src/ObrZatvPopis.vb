' Closes a stock count for one organisational unit and can book its differences as two stock
' documents, "K" and "V". The form loads the latest count into the OE code and date fields, and
' the run starts in IzvrsiObrabotka. CistoKnizi first checks the count's state. If booking is on,
' it validates both document types through ProverkiTipDok, which also loads MojTipDokK and
' MojTipDokV. It then builds each document from the count lines with SmestiStavki and
' SmestiVoBazaDokr. Finally it saves the documents and calls sp_IzmeniPopis3 inside a single
' transaction that is committed only when every step succeeds.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Public Class ObrZatvPopis
    Inherits ObrOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        Me.InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

#Region "Deklaracii"

    ''' <summary>
    ''' Shared with txtSifOE; NacrtajEkran makes this form its container before the fields are laid
    ''' out.
    ''' </summary>
    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    'deklaraciii od pred-dizajn-vreme
    Dim lblSifOE As New System.Windows.Forms.Label
    Dim lblImeOE As New System.Windows.Forms.Label
    Dim lblDatum As New System.Windows.Forms.Label
    ''' <summary>
    ''' Receives lblImeOE and GreskaProv, the same label that NacrtajEkran places beside this box.
    ''' </summary>
    Dim WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)
    Dim WithEvents txtDatum As New DatumTextBox
    Dim grboxKnizi As New System.Windows.Forms.GroupBox
    Dim lblDatDok As New System.Windows.Forms.Label
    Dim WithEvents txtDatDok As New DatumTextBox
    Dim lblKnizi As New System.Windows.Forms.Label
    Dim WithEvents chkKnizi As New OpstCheckBox

    ''' <summary>
    ''' Filled only by ProverkiTipDok; SmestiStavki reads their Vl_Izl for every line, so the type
    ''' check has to run before the documents are built.
    ''' </summary>
    Dim MojTipDokK As New BazaTipDok
    Dim MojTipDokV As New BazaTipDok
    ''' <summary>
    ''' MojDokrK is built from the "K" count lines and MojDokrV from the "V" lines; both are filled
    ''' before the transaction opens and saved inside it.
    ''' </summary>
    Dim MojDokrK As New BazaDokr
    Dim MojDokrV As New BazaDokr

    ''' <summary>
    ''' When "D", the document's Sifra_Div is copied from the article on the document's first line.
    ''' </summary>
    Dim DaliDivizii As String = TekParam.ZemiStr("dalidivizii").Trim
    ''' <summary>
    ''' When "M", each built document gets the OE code as its Sifra_Pat.
    ''' </summary>
    Dim DivOdPat As String = TekParam.ZemiStr("DivOdPatZaAzur")

    ''' <summary>
    ''' Non-empty when the user is restricted to one OE; the OE box is then filled with this code
    ''' and made read-only.
    ''' </summary>
    Dim bFixOe As String = ""

#End Region 'Deklaracii

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        'incijalno nacrtuvanje
        OpstiPodatociForma("meni-rpopis", 380, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'oblast gornotlev (atribut-baza)

        NovContainer(pnlLev)


        'NOV BEZ GROUP 
        NovBezGroup()

        NadoluTekMe(0.1)
        ' OE code with its name label, then the count date, inside the group; the booking checkbox
        ' and document date follow after the group is closed.
        DodPoleOpisMe("p-OE", 3, lblSifOE, txtSifOE, lblImeOE, 30)
        DodPoleMe("m-datpopis", 8, lblDatum, txtDatum)

        ZavrsiNovBezGroup()
        DodPoleMe("prazen", 16, lblKnizi, chkKnizi)
        DodPoleMe("m-datdok", 8, lblDatDok, txtDatDok)


    End Sub

    Protected Overrides Sub DrugoLoad()

        'nazivi od resursi:
        chkKnizi.Text = resTek.GetStrRob("m-knizidok")

        ' Booking is on by default, so a plain run also builds and saves the documents.
        chkKnizi.Checked = True

        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)

        'za oe ...
        If Zemi.OgraniciSamoNaOrgedVns.Trim() <> "" Then
            bFixOe = Zemi.OgraniciSamoNaOrgedVns.Trim

            ' Locks the OE box before the date is loaded, so only the date can be changed.
            PopolniOrg()

            'priprema prv od najdocen popis datum za fix oe
            Dim PolnaRed As ZaglPopis = BazaPopis.NajdiPoslPopisZaOrg(modPrv.cn, bFixOe)
            ' Date of the latest count for the fixed OE; focus goes to the date because the OE
            ' cannot be edited.
            txtDatum.Value = PolnaRed.Datum
            Me.ActiveControl = txtDatum

        Else

            'najdi posleden popis
            Dim PolnaRed As ZaglPopis = BazaPopis.NajdiPoslPopis(modPrv.cn)
            ' Without a restriction, both the OE and the date come from the latest count overall.
            txtSifOE.Text = CType(PolnaRed.Sifra_OE, String)
            txtDatum.Value = PolnaRed.Datum

            Me.ActiveControl = txtSifOE

        End If

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        ' After each run, focus returns to the first editable field: the date when the OE is
        ' fixed, otherwise the OE code.
        CistoKnizi()

        'za oe ...
        If Zemi.OgraniciSamoNaOrgedVns.Trim() <> "" Then
            Me.ActiveControl = txtDatum
        Else
            Me.ActiveControl = txtSifOE
        End If
    End Sub

    ''' <summary>
    ''' Each early exit leaves a message in TekstPoraki; nothing is written before the transaction
    ''' starts, apart from what the document-building calls do themselves.
    ''' </summary>
    Private Sub CistoKnizi()
        Dim Uspesno As Boolean = True
        Dim MaD As New SqlClient.SqlCommand
        Dim broj_dokK, broj_dokV As Integer
        Dim VnesDokK, VnesDokV As Boolean
        Dim iSifOE As Int16
        Dim RedPopis As BazaPopis
        Dim IniTrans As Boolean = False
        RedPopis = New BazaPopis()
        Dim RedGreska As Greski = Nothing

        iSifOE = Konv.TxtVoInt16(txtSifOE.Text)
        ' An OE code below 1 stops the run before any count or database work.
        If iSifOE < 1 Then
            TekstPoraki.Text = resTek.GetStrRob("nevneseno") & " " & resTek.GetStrRob("p-OE")
            Exit Sub
        End If

        Dim trans As SqlTransaction = Nothing
        Try
            With RedPopis
                ' IDPopis, Zatvoren and Izmenet are read only after Datum and Sifra_OE are set;
                ' the run stops when there is no count, when it is already closed ("D"), or when
                ' Izmenet is anything other than "N".
                .Datum = txtDatum.Value
                .Sifra_OE = txtSifOE.Text

                If .IDPopis < 1 Then
                    TekstPoraki.Text = resTek.GetStrRob("nemapopis")
                    Exit Sub
                End If

                If .Zatvoren = "D" Then
                    TekstPoraki.Text = resTek.GetStrRob("zatvpopis")
                    Exit Sub
                End If

                If .Izmenet <> "N" Then
                    TekstPoraki.Text = resTek.GetStrRob("pustiobr")
                    Exit Sub
                End If

            End With

            ' Uspesno is True here, so this holds only when booking is checked; otherwise VnesDokK
            ' and VnesDokV stay False and the procedure receives 0 for both document numbers.
            If chkKnizi.Checked = Uspesno Then
                ' When SmestiStavki returns False because the count has no lines of that kind,
                ' that document is not saved and its number stays 0.
                If Not ProverkiTipDok(RedPopis.Sifra_dokK, RedPopis.Sifra_dokV) Then Exit Sub
                VnesDokK = SmestiStavki(MojDokrK, iSifOE, "K", RedPopis.Sifra_Kup)
                VnesDokV = SmestiStavki(MojDokrV, iSifOE, "V", RedPopis.Sifra_Kup)

            End If
            'pocetok transakcija.................
            trans = cn.BeginTransaction
            ' Tells the Catch block whether a rollback is still owed; it is cleared after each
            ' explicit rollback and after the commit.
            IniTrans = True
            If VnesDokK Then
                ' Set again just before saving, so the save creates a new document.
                MojDokrK.ForsNov = True
                If Not MojDokrK.Zacuvaj(RedGreska, trans) Then
                    Try
                        trans.Rollback()
                    Catch

                    End Try

                    IniTrans = False
                    TekstPoraki.Text &= resTek.GetStrRob("nemozedokkus") & vbNewLine
                    TekstPoraki.BackColor = Color.Red
                    Exit Sub
                End If

                ' The number held after a successful save is the one recorded against the count by
                ' sp_IzmeniPopis3.
                broj_dokK = Konv.ObjVoInt(MojDokrK.Broj_dok)
                TekstPoraki.Text &= resTek.GetStrRob("vnesendokkus") & vbNewLine
            End If


            If VnesDokV Then
                MojDokrV.ForsNov = True
                If Not MojDokrV.Zacuvaj(RedGreska, trans) Then
                    Try
                        trans.Rollback()
                    Catch

                    End Try

                    IniTrans = False
                    TekstPoraki.Text &= resTek.GetStrRob("nemozedokvis") & vbNewLine
                    TekstPoraki.BackColor = Color.Red
                    Exit Sub
                End If

                broj_dokV = Konv.ObjVoInt(MojDokrV.Broj_dok)
                TekstPoraki.Text &= resTek.GetStrRob("vnesendokvis") & vbNewLine
            End If

            ' Runs on the same transaction as both saves, so the count update and the documents
            ' are committed or rolled back together.
            With MaD
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_IzmeniPopis3"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@IDPopis", RedPopis.IDPopis))
                .Parameters.Add(New SqlParameter("@Broj_dokK", broj_dokK))
                .Parameters.Add(New SqlParameter("@Broj_dokV", broj_dokV))
                .Parameters.Add(New SqlParameter("@Sifra_OE", iSifOE))
                .Parameters.Add(New SqlParameter("@Datum", txtDatDok.Value))

                .Transaction = trans

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                ' The procedure's return value lands in @Greska; 0 counts as success, and any
                ' other value rolls back the documents saved above.
                .Parameters.Item("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                If CType(.Parameters("@Greska").Value, Int32) = 0 Then
                    TekstPoraki.Text &= vbNewLine & resTek.GetStrRob("uspesno")
                    TekstPoraki.ResetBackColor()
                Else
                    TekstPoraki.Text &= vbNewLine & resTek.GetStrRob("neuspesno")
                    Try
                        trans.Rollback()
                    Catch

                    End Try
                    Exit Sub

                End If
            End With

            ' Reached only after every save that ran and the procedure have all succeeded.
            trans.Commit()
            IniTrans = False


        Catch ex As Exception
            ' Rolls back only a transaction that is still open; a failing Rollback is swallowed so
            ' the error message is still shown.
            If IniTrans Then
                Try
                    trans.Rollback()
                Catch
                End Try
            End If

            TekstPoraki.BackColor = Color.Red
            TekstPoraki.ForeColor = Color.Black

            ' Appended, so the lines already reported for saved documents stay visible above the
            ' error.
            TekstPoraki.Text &= resTek.GetStrRob("neuspesno") & vbNewLine & ex.Message


        End Try


    End Sub

    ''' <summary>
    ''' Fills MojDokr with lines built from sp_Pregled_RPopis rows of the given kind, "K" or "V". It
    ''' returns True when at least one line was built and False for an empty result, and it passes
    ''' any error on to CistoKnizi.
    ''' </summary>
    Private Function SmestiStavki(ByVal MojDokr As BazaDokr, ByVal iSifOE As Int32, ByVal KusVis As String, ByVal wSifra_Kup As String) As Boolean
        Dim RedGreska As Greski = Nothing
        Dim DaliOpis As String = ""
        ' Capacity of RedSpecif, starting at 1001 slots (0 to 1000) and grown by 300 whenever k1
        ' passes it.
        Dim GolemRadOsnova As Integer = 1000
        Dim VkIzl As Decimal
        Dim RBr, k2, k3 As Integer
        Dim k1 As Integer = -1
        Dim pomS As String

        Dim rdr As SqlDataReader
        Dim MaD As New SqlCommand

        Dim Cena, d1, d2, d3 As Decimal, DanCena As String
        Dim wVaziLok As Boolean
        Dim DefSpec, SP_DefBoj, SP_DefVel As String
        Dim RedStavr() As Stavr
        Dim RedSpecif() As BazaMagStavr.MagStavrStav
        Dim MojArt As BazaArtikl

        Try
            'pocetno 
            VkIzl = 0
            d1 = 0
            d2 = 0
            ' RedStavr starts with 401 slots (0 to 400) and grows by 100; RBr is the last used
            ' index, so -1 means no line yet.
            k2 = 400

            MojDokr.Odnovo()
            RBr = -1
            ReDim RedStavr(k2)

            If TekParam.DaliPelveLin = "D" Then
                ReDim RedSpecif(GolemRadOsnova)
            End If

            'filuvanje stavki na popis...
            With MaD
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Pregled_RPopis"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", iSifOE))
                .Parameters.Add(New SqlParameter("@Datum", txtDatum.Value))
                ' The kind flag makes the procedure return only the rows for this one document.
                .Parameters.Add(New SqlParameter("@KusokVisok", KusVis))
            End With


            rdr = MaD.ExecuteReader
            While rdr.Read
                With rdr

                    pomS = CType(rdr("Sifra_art"), String)

                    d1 = Konv.ObjVoDec(rdr("popis"))
                    d2 = Konv.ObjVoDec(rdr("knigsost"))

                    Cena = Konv.ObjVoDec(rdr("CENA"))
                    d3 = Konv.ObjVoDec(rdr("POSN"))
                    DanCena = Konv.ObjVoStr(rdr("DANCENA"))


                End With

                ' Running value of the difference at price, e.g. count 8, book stock 10, price
                ' 12.50 gives round(-2 × 12.50, 2) = -25.00.
                VkIzl += System.Math.Round(((d1 - d2) * Cena), 2)

                ' With DaliPelveLin "D", lines are merged per article and rows with an empty code
                ' or no difference are skipped; any other value gives one line per row.
                If TekParam.DaliPelveLin = "D" Then
                    SP_DefBoj = Konv.ObjVoStr(rdr("Sifra_Boja"))
                    SP_DefVel = Konv.ObjVoStr(rdr("Sifra_Velic"))

                    If pomS <> "" Then

                        If (System.Math.Abs(d1 - d2) <> 0) Then
                            If SP_DefBoj = "" And SP_DefVel = "" Then
                                'nema default na specif
                            Else
                                'ima default na specif

                                DefSpec = BazaMagStavr.GenerirajLot(pomS, SP_DefBoj, SP_DefVel)

                                ' k1 is the index of the last specification row; the row is added
                                ' only when the article has a default colour or size.
                                k1 += 1
                                If k1 > GolemRadOsnova Then
                                    GolemRadOsnova += 300
                                    ReDim Preserve RedSpecif(GolemRadOsnova)
                                End If

                                With RedSpecif(k1)
                                    .STRbr = k1 + 1
                                    If KusVis = "K" Then
                                        .STVlIzl = MojTipDokK.Vl_Izl
                                    Else
                                        .STVlIzl = MojTipDokV.Vl_Izl
                                    End If

                                    .Sifra_Art = pomS
                                    .Kolic = System.Math.Abs(d1 - d2)
                                    .Paketi = 1
                                    .SpecOzn = DefSpec
                                    .LotBr = DefSpec
                                    .Lokacija = ""

                                    '30.9.2008
                                    .SifraKatPak = "1"
                                    .SifraKatStatus = "1"
                                    .RokRed = ""
                                    .WHMSys = ""

                                End With

                            End If

                            ' Linear search that merges repeated articles into one line; it scans
                            ' the whole capacity up to k2, but only filled slots carry an article
                            ' code, so only earlier lines can match the non-empty pomS.
                            wVaziLok = False
                            For k3 = 0 To k2
                                If RedStavr(k3).STSifra_Art = pomS Then
                                    wVaziLok = True
                                    Exit For
                                End If
                            Next k3


                            If Not wVaziLok Then
                                RBr += 1
                                If RBr > k2 Then
                                    k2 += 100
                                    ReDim Preserve RedStavr(k2)
                                End If
                                ' k3 points at the line, new or found, that receives this row's
                                ' quantity below.
                                k3 = RBr

                                With RedStavr(RBr)
                                    .STRBr = RBr + 1
                                    If KusVis = "K" Then
                                        .STVlIzl = MojTipDokK.Vl_Izl
                                    Else
                                        .STVlIzl = MojTipDokV.Vl_Izl
                                    End If

                                    .STSifra_Art = pomS
                                    ' A new line starts at 0; the absolute difference is added
                                    ' below for both new and found lines, e.g. two rows differing
                                    ' by 3 and -2 give 5.
                                    .STKolic = 0
                                    .STDokCena = Cena
                                    .STMagCena = Cena
                                    .STPOsn = d3
                                    .STPOsnPren = d3
                                    .STPTar = CType(rdr("Sifra_tar"), String)
                                    .STUces = 0
                                    .STUcesOsn = 0
                                    .STUcesKol = 0
                                    .STUcesDod = 0
                                    .STDanDokCena = DanCena
                                    .STDanMagCena = DanCena

                                    ' With "N" the purchase price equals the price; otherwise tax
                                    ' is removed, e.g. price 118 at 18% gives round(118 / 1.18, 4)
                                    ' = 100.0000.
                                    If .STDanMagCena = "N" Then
                                        .STNabCena = Cena
                                    Else
                                        .STNabCena = System.Math.Round(Cena / (1 + d3 / 100), 4)
                                    End If

                                    .STCenaIznos = "N"
                                    .STKod_Danok = "D"
                                    .STKontrSer = ""
                                    .STTros = ""
                                    .STDobav = ""
                                    .STImeMat = ""
                                    .STEdMera = ""


                                End With

                            End If

                            With RedStavr(k3)
                                .STKolic += System.Math.Abs(d1 - d2)
                            End With

                            ' Links the specification row just added to its item line through that
                            ' line's number as text, e.g. the third line gives "3".
                            If Not (SP_DefBoj = "") Or Not (SP_DefVel = "") Then
                                'updejt lokacija
                                RedSpecif(k1).Lokacija = RedStavr(k3).STRBr.ToString

                            End If

                        End If

                    End If

                Else

                    ' One line per returned row, with no merging and no skipping of rows whose
                    ' difference is zero.
                    RBr += 1
                    If RBr > k2 Then
                        k2 += 100
                        ReDim Preserve RedStavr(k2)
                    End If

                    With RedStavr(RBr)
                        .STRBr = RBr + 1
                        .STSifra_Art = pomS
                        .STKolic = System.Math.Abs(d1 - d2)
                        .STDanDokCena = DanCena
                        .STDanMagCena = DanCena

                        .STDokCena = Cena
                        .STMagCena = Cena

                        '18.6.2010
                        If .STDanMagCena = "N" Then
                            .STNabCena = Cena
                        Else
                            .STNabCena = System.Math.Round(Cena / (1 + d3 / 100), 4)
                        End If

                        If KusVis = "K" Then
                            .STVlIzl = MojTipDokK.Vl_Izl
                        Else
                            .STVlIzl = MojTipDokV.Vl_Izl
                        End If
                        .STPTar = CType(rdr("Sifra_tar"), String)
                        .STPOsn = d3
                        .STPOsnPren = d3

                        .STDobav = ""

                        '20.12.2005
                        .STCenaIznos = "N"

                        .STKod_Danok = "D"
                        .STKontrSer = ""
                        .STTros = ""
                        .STImeMat = ""
                        .STEdMera = ""

                        .STUces = 0

                        '18.9.2009
                        .STKontrSer = Konv.ObjVoStr(rdr("KontrSer"))

                    End With


                End If
            End While

            rdr.Close()
            ' Trims the array to the lines actually used; with no rows RBr is -1, which leaves an
            ' empty array, and False is returned.
            ReDim Preserve RedStavr(RBr)

            If RBr >= 0 Then

                If KusVis = "K" Then

                    '25.8.2006
                    VkIzl = System.Math.Abs(VkIzl)

                    ' The "K" total is made positive, while the "V" total is passed with its
                    ' summed sign. The price flags come from the last row read.
                    SmestiVoBazaDokr(MojDokr, MojTipDokK, iSifOE.ToString(), txtDatDok.Value, VkIzl, DanCena, DanCena, wSifra_Kup)
                Else
                    SmestiVoBazaDokr(MojDokr, MojTipDokV, iSifOE.ToString(), txtDatDok.Value, VkIzl, DanCena, DanCena, wSifra_Kup)
                End If

                ' The division is taken only from the first line's article, and only if that
                ' article can be loaded.
                If DaliDivizii = "D" Then

                    MojArt = New BazaArtikl

                    If MojArt.Podigni(RedStavr(0).STSifra_Art, PodigniOpcii.Postoecki, RedGreska) Then
                        DaliOpis = MojArt.Sifra_div
                        MojDokr.Sifra_Div = DaliOpis
                    End If
                End If

                ' The lines must be assigned before NajdiSmestiZbirovi so the totals are computed
                ' from them.
                MojDokr.Stavki = RedStavr
                MojDokr.NajdiSmestiZbirovi(DanCena, DanCena, "")

                'dodadeno 21.3.2002
                If TekParam.DaliPelveLin = "D" Then
                    ' Specification rows are trimmed to k1; DokrAzMagStavr is set to "D" only when
                    ' at least one row exists.
                    ReDim Preserve RedSpecif(k1)
                    MojDokr.DokrMagStavr = RedSpecif
                    If k1 > -1 Then
                        MojDokr.DokrAzMagStavr = "D"
                    End If
                End If

                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' Any error, including one from ExecuteReader, is passed on to the caller, unlike an
            ' empty list. If rdr was never opened, Close fails and its message is appended.
            Try
                rdr.Close()
            Catch ex1 As Exception
                TekstPoraki.Text &= ex1.Message
            End Try

            ' Rethrows the original exception to CistoKnizi, whose Catch shows it and rolls back
            ' only if the transaction is already open.
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Fills the document header with fixed defaults plus the OE, date, total, partner and price
    ''' flags given by SmestiStavki.
    ''' </summary>
    Private Sub SmestiVoBazaDokr(ByVal KojDokr As BazaDokr, ByVal KojTipDok As BazaTipDok, ByVal SifOE As String, ByVal DatRaskn As Date, ByVal Iznos As Decimal, ByVal wDanMagCena As String, ByVal wDanDokCena As String, ByVal Sifra_kup As String)
        Dim KoeKtoSet() As String
        ' Split with no arguments splits on whitespace, so the first token becomes the account; an
        ' empty KoeKto gives a single empty string.
        KoeKtoSet = KojTipDok.KoeKto.Trim.Split
        With KojDokr
            .ForsNov = True
            .Sifra_oe = SifOE
            .Sifra_dok = KojTipDok.Sifra_Dok.ToString
            ' The next document number is taken here, while building, before CistoKnizi opens the
            ' transaction.
            .Broj_dok = .SledenBroj()
            .Sifra_prim = ""
            .Imadodatna = ""

            .Broj_nal = 0
            .Identif_Br = "POPIS"

            .Ispratnica = ""
            .Opis = ""
            .Sifra_Kup = Sifra_kup
            .Sifra_Obj = ""
            .Datum_dok = DatRaskn
            .Uces = 0
            .Kasa = 0
            .KasaPoDDV = 0
            .Rok = 0
            .Sifra_Pat = ""

            If DivOdPat = "M" Then
                .Sifra_Pat = SifOE
            End If
            .SerBr = ""
            .Kto = KoeKtoSet(0)
            .Kurs = 1
            .KojaVal = ""
            ' The line total from SmestiStavki, made positive for "K" and signed as summed for
            ' "V".
            .Toc200 = Iznos
            .Marza = 0

            .Magvr = 0
            .MagVrDan = 0
            .Danok1 = 0
            .Danok2 = 0
            .Pdanok1 = 0
            .Pdanok2 = 0
            .PTrosok = 0

            .DanDokCena = wDanDokCena
            .DanMagCena = wDanMagCena
            .CenaIznos = ""

            .ProcMarza = 0
            .TekstPosle = ""
            .TekstPred = ""
            .Kod_Danok = ""

        End With


    End Sub


    ''' <summary>
    ''' Loads both document types into MojTipDokK and MojTipDokV and checks that their signs fit.
    ''' For "K", Vl_Izl "I" must not have "-" and "V" must not have "+"; the "V" type has the
    ''' opposite rule. Any other Vl_Izl passes without a sign check.
    ''' </summary>
    Private Function ProverkiTipDok(ByVal SifDokK As String, ByVal SifDokV As String) As Boolean
        Dim RedGreska As Greski = Nothing
        If Not MojTipDokK.Podigni(SifDokK, PodigniOpcii.Postoecki, RedGreska) Then
            TekstPoraki.Text = resTek.GetStrRob("nepostoi") & " " & resTek.GetStrRob("m-TipDok") & " " & SifDokK
            Return False
        End If

        If MojTipDokK.Vl_Izl = "I" Then
            If MojTipDokK.Plus_Minus = "-" Then
                TekstPoraki.Text = SifDokK & " " & resTek.GetStrRob("trebapoz")
                Return False
            End If
        End If
        If MojTipDokK.Vl_Izl = "V" Then
            If MojTipDokK.Plus_Minus = "+" Then
                TekstPoraki.Text = SifDokK & " " & resTek.GetStrRob("trebaneg")
                Return False
            End If
        End If


        'se dodadeni 20.7.2003


        If Not MojTipDokV.Podigni(SifDokV, PodigniOpcii.Postoecki, RedGreska) Then
            TekstPoraki.Text = resTek.GetStrRob("nepostoi") & " " & resTek.GetStrRob("m-TipDok") & " " & SifDokV
            Return False
        End If

        If MojTipDokV.Vl_Izl = "I" Then
            If MojTipDokV.Plus_Minus = "+" Then
                TekstPoraki.Text = SifDokV & " " & resTek.GetStrRob("trebaneg")
                Return False
            End If
        End If
        If MojTipDokV.Vl_Izl = "V" Then
            If MojTipDokV.Plus_Minus = "-" Then
                TekstPoraki.Text = SifDokV & " " & resTek.GetStrRob("trebapoz")
                Return False
            End If
        End If
        Return True
    End Function

    Private Sub chkKnizi_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkKnizi.CheckedChanged
        ' Keeps the document date editable only while booking is on.
        If chkKnizi.Checked = True Then
            txtDatDok.Enabled = True
        Else
            txtDatDok.Enabled = False
        End If
    End Sub

    Private Sub txtDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum.Validated
        ' Each validation of the count date copies it into the document date, replacing any date
        ' typed there earlier.
        txtDatDok.Value = txtDatum.Value
    End Sub

    Private Sub PopolniOrg()
        ' Used only when bFixOe is set; the locked box keeps CistoKnizi working on that OE.
        txtSifOE.Text = bFixOe
        txtSifOE.ReadOnly = True
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-lpopis", "a-od-scanpal", "a-art_popis", "a-art_vo_popis", _
                             "a-lista_popis", "a-sostart", "a-tekzal", "a-kartart"}

    End Function
End Class
