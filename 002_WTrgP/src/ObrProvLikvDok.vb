' Lets a user check the items of one stored document, identified by organizational unit, document
' type and number, against items typed in by hand, and mark the document as liquidated when both
' agree. Filling the three header fields, or pressing the show button, loads the document's items
' through sp_StavkiPoDok into the upper grid and sums them per article into OdDok. On
' confirmation, the lower grid's rows are summed into VoDok and compared with OdDok in both
' directions. Only a full match of articles and total quantities runs sp_Mark_DokrLikvid with "K",
' after which every field, grid and array is cleared.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.ComponentModel
Public Class ObrProvLikvDok
    ' Polinja vo Lst
    ' 1 - App. Sifra i ime na deponent
    ' Polinja van Lst
    Private WithEvents lstDok As NasLstEd
    ''' <summary>
    ''' lstDok2 is the lower grid, where checked items are typed, and it is the source for VoDok.
    ''' lstDok, above it, holds the loaded document and is the source for OdDok.
    ''' </summary>
    Private WithEvents lstDok2 As NasLstEd

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    ''' <summary>
    ''' Set by the Enter handlers: bGridAktiven while an editor of the upper grid has focus,
    ''' bGridAktiven2 for the lower grid, and both false on the header fields. MozePreviewNavig
    ''' reads them.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private bGridAktiven2 As Boolean = False

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    ''' <summary>
    ''' The Validated events of this field, txtSifDok and txtBrDok each call PopolniOdDok, which
    ''' does nothing until all three are filled.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
    ' Pole: Promet
    Private lblSifDok As New Label
    Private lblImeSifDok As New Label
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeSifDok, GreskaProv, True)
    Private lblBrDok As New Label
    Private WithEvents txtBrDok As New NumTextBox(True)

    Private WithEvents cmdPrik As New Button

    ''' <summary>
    ''' These are the editors hosted by lstDok's columns, and they are added to the form's controls
    ''' next to the grid.
    ''' </summary>
    Private txtSifArt As New OpstTextBox
    Private txtImeArt As New OpstTextBox
    Private txtKolic As New NumTextBox
    Private txtKontrSer As New OpstTextBox
    Private txtPrazno As New OpstTextBox

    Private txtImeArt2 As New OpstTextBox
    ''' <summary>
    ''' This is the lower grid's article code editor, looked up against "KatArt" with txtImeArt2 as
    ''' its name target.
    ''' </summary>
    Private WithEvents txtSifArt2 As New TugaSifra("KatArt", 6, txtImeArt2, Nothing)
    Private txtKolic2 As New NumTextBox
    Private txtKontrSer2 As New OpstTextBox

    ' Promenlivi za da se sporedi mozebi e 
    ' ista OE-SifDok-BrDok so prethodniot
    Private pBeseOrgEd As String = ""
    Private pBeseSifDok As String = ""
    Private pBeseBrDok As String = ""

    ''' <summary>
    ''' These hold per-article totals: OdDok from the upper grid (the document) and VoDok from the
    ''' lower grid (the checked items). An emptied array is ReDim'd to (-1), so UBound is -1 and
    ''' loops over it run zero times.
    ''' </summary>
    Private OdDok() As StavkiOdDok
    Private VoDok() As StavkiOdDok

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call

    End Sub
    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Function ImaPonisti() As Boolean
        Return True
    End Function
    Protected Overloads Overrides Sub NacrtajEkran()
        Dim Fnt As New Font(TekProm.fontTekNum, 9)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", TocnaVisina(), TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(Me.pnlLev)

        NovBezGroup()
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 30)
        DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblImeSifDok, 30)
        DodPoleMe("m-brdok", 5, lblBrDok, txtBrDok)
        DodPoleMeDesnoTxt(2, 8, lblBrDok, cmdPrik)
        cmdPrik.Text = resTek.GetStrRob("p-prik")
        ZavrsiNovBezGroup()

        ' The upper grid has five columns, the last being "prazno" with width 0, so each row added
        ' in PopolniOdDok carries five values ending in "". It starts with one blank row.
        lstDok = New NasLstEd("promet", 10, 125, 290, 160, Nothing, True, Fnt, Fnt)
        With lstDok
            .PocniCrtanje()
            .DodajKolona("art", resTek.GetStrRob("Sifra"), txtSifArt, 65, True, Nothing)
            .DodajKolona("imeart", resTek.GetStrRob("Ime"), txtImeArt, 180, True, Nothing)
            .DodajKolona("kolic", resTek.GetStrRob("p-kolicina"), txtKolic, 80, True, Nothing)
            .DodajKolona("kontr", resTek.GetStrRob("kontr-broj"), txtKontrSer, 180, True, Nothing)
            .DodajKolona("prazno", resTek.GetStrRob("prazen"), txtPrazno, 0, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()
        End With
        Me.Controls.AddRange(New Control() {lstDok, txtSifArt, txtImeArt, txtKolic, _
                                            txtKontrSer, txtPrazno})

        ' The lower grid sits under the first one (top 300 against 125) and has four columns.
        ' Unlike the upper grid it allows deleting rows, so a wrongly entered article can be
        ' removed before confirming.
        lstDok2 = New NasLstEd("promet2", 10, 300, 290, 160, Nothing, True, Fnt, Fnt)
        With lstDok2
            .PocniCrtanje()
            .DodajKolona("art", resTek.GetStrRob("Sifra"), txtSifArt2, 65, False, Nothing)
            .DodajKolona("imeart", resTek.GetStrRob("Ime"), txtImeArt2, 180, True, Nothing)
            .DodajKolona("kolic", resTek.GetStrRob("p-kolicina"), txtKolic2, 80, False, Nothing)
            .DodajKolona("kontr", resTek.GetStrRob("kontr-broj"), txtKontrSer2, 180, True, Nothing)

            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed2)
            DodajHandleri()
            .Pocni()
            .MozeBrisenjeRed = True
        End With
        Me.Controls.AddRange(New Control() {lstDok2, txtSifArt2, txtImeArt2, txtKolic2, _
                                            txtKontrSer2})
        NovContainer(Me.pnlDesen)

        DefContainer()

        End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridAktiven2 = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
        bGridAktiven2 = False
    End Sub
    Private Sub Pole_Enter2(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridAktiven2 = True
    End Sub

    ''' <summary>
    ''' Tells the base form whether its preview navigation may act: False while focus is in either
    ''' grid, True on the header fields.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then
            Return False
        ElseIf bGridAktiven2 = True Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Keeps bGridAktiven and bGridAktiven2 in step with focus: header fields clear both flags,
    ''' upper-grid editors set the first, and lower-grid editors set the second.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtSifDok.Enter, AddressOf Pole_Enter
        AddHandler txtBrDok.Enter, AddressOf Pole_Enter

        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtImeArt.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtKontrSer.Enter, AddressOf Pole_Enter1

        AddHandler txtSifArt2.Enter, AddressOf Pole_Enter2
        AddHandler txtImeArt2.Enter, AddressOf Pole_Enter2
        AddHandler txtKolic2.Enter, AddressOf Pole_Enter2
        AddHandler txtKontrSer2.Enter, AddressOf Pole_Enter2
    End Sub
    ''' <summary>
    ''' Row-change callback given to lstDok through PostaviCallBackRutini; it returns True for any
    ''' row index, with no per-row check.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        ' Obrnuvam pozornost deka ova go napravi vo .Net zatoa 
        ' shto prvo se vika pred da se vratime na ova polinje
        Return True
    End Function
    Private Function OdiVoNovRed2(ByVal OdRed As Integer) As Boolean
        ' Obrnuvam pozornost deka ova go napravi vo .Net zatoa 
        ' shto prvo se vika pred da se vratime na ova polinje
        Return True
    End Function
    Protected Overloads Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' The form is widened by 200, and the message area is moved 50 pixels below the lower grid
        ' and shortened by 90 so that it fits under both grids.
        Me.Width = Me.Width + 200
        ' Jas dodadov nov grid pa kje go stavam toj pod lst
        TekstPoraki.Top = lstDok2.Top + lstDok2.Height + 50
        TekstPoraki.Height = TekstPoraki.Height - 90

    End Sub
    ''' <summary>
    ''' Fixed form height, passed to OpstiPodatociForma in NacrtajEkran.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        ' vo ovaa varijanta obrn. necesorno se po pogolemo od gustata forma                  
        Return 625
    End Function

    ''' <summary>
    ''' Confirmation path: nothing is written unless ProveriStavki returns True (MoraDaOdPrik). When
    ''' it returns False, it has usually already shown its own message.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim MoraDaOdPrik As Boolean = True
        Dim SqlCm As New SqlCommand
        Dim bDaliImaPromPromet As Boolean
        Dim vOrgEd As String
        Dim vSifDok As String
        Dim vBrDok As String
        bDaliImaPromPromet = ProveriStavki()
        If bDaliImaPromPromet = MoraDaOdPrik Then
            ' The header is checked again because it may have been cleared or edited after the
            ' items were loaded.
            If (txtOrgEd.Text = "" OrElse _
                txtSifDok.Text = "" OrElse _
                      txtBrDok.Text = "") Then
                Msg.Por("MoraOrgSifBrDok")
                Exit Sub
            End If

            ' Convert.ToInt16 and ToInt32 throw on non-numeric or out-of-range text; for example,
            ' an org unit of 40000 exceeds Int16's 32767. These errors and database errors end in
            ' the Catch, which only shows the message and leaves the form as it was.
            Try
                With SqlCm
                    .Connection = cn
                    ' A CommandTimeout of 0500 means 500 seconds.
                    .CommandTimeout = 0500
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_Mark_DokrLikvid"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(txtOrgEd.Text)))
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(txtSifDok.Text)))
                    .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(txtBrDok.Text)))
                    ' "K" is the same marker that PopolniOdDok checks from LikvidDokr, so a
                    ' document marked here is refused the next time it is loaded.
                    .Parameters.Add(New SqlParameter("@DaliLikvid", "K"))

                    ' Ne dodadov Result bidejki mislam deka vo ovaa tabela
                    ' pr. Legdok nemam prepisi vo bazata
                    .ExecuteNonQuery()
                End With
                TekstPoraki.Text = "DOKUMENTOT E POTVRDEN"

                vOrgEd = txtOrgEd.Text
                vSifDok = txtSifDok.Text
                vBrDok = txtBrDok.Text

                ' BlanSe clears the header, the remembered key, both grids and both arrays, ready
                ' for the next document.
                BlanSe()
            Catch EX As Exception
                MessageBox.Show(EX.Message)
            End Try
        End If
    End Sub
    Protected Overrides Sub NaknPoPotv()
        ' Nemam nisto
    End Sub
    ''' <summary>
    ''' If any header field is empty, this warns, clears the upper grid and OdDok, and puts focus
    ''' back on the org unit field. Otherwise it loads the document just as the Validated handlers
    ''' do.
    ''' </summary>
    Private Sub cmdPrik_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrik.Click
        If (txtOrgEd.Text = "" OrElse _
            txtSifDok.Text = "" OrElse _
            txtBrDok.Text = "") Then
            Msg.Por("MoraOrgSifBrDok")
            BrsLstDok()
            Me.ActiveControl = txtOrgEd
            Exit Sub
        End If

        PopolniOdDok()

    End Sub
    ''' <summary>
    ''' Fills lstDok with the document's items and rebuilds OdDok from it. It is called from the
    ''' button and from each header field's Validated event, so it exits quietly while any header
    ''' field is empty.
    ''' </summary>
    Private Sub PopolniOdDok()
        Dim SqlDataReader1 As SqlDataReader
        Dim SqlCm As New SqlCommand
        Dim DaliLikvDok As String

        If (txtOrgEd.Text = "") Then
            Exit Sub
        End If
        If (txtSifDok.Text = "") Then
            Exit Sub
        End If
        If (txtBrDok.Text = "") Then
            Exit Sub
        End If

        TekstPoraki.Text = ""

        ' A document already marked "K" is rejected before the retention check, so once liquidated
        ' it is not shown again even if its key is unchanged. The number is blanked and focus goes
        ' back to it.
        DaliLikvDok = UnvMater.LikvidDokr(txtOrgEd.Text, txtSifDok.Text, txtBrDok.Text)
        If DaliLikvDok = "K" Then
            Msg.Por("DokELikvid")
            BrsLstDok()
            txtBrDok.Text = ""
            Me.ActiveControl = txtBrDok
            Exit Sub
        End If

        ' Retenciya na posleden procitan
        If txtOrgEd.Text.Trim() = pBeseOrgEd AndAlso _
        txtSifDok.Text.Trim() = pBeseSifDok AndAlso _
        txtBrDok.Text.Trim() = pBeseBrDok Then
            ' Znaci istiot dok. Nara read vo nego
            Exit Sub
        End If

        ' The key is remembered trimmed, so later Validated or click calls for the same document
        ' skip reloading the grid and rebuilding OdDok.
        pBeseOrgEd = txtOrgEd.Text.Trim()
        pBeseSifDok = txtSifDok.Text.Trim()
        pBeseBrDok = txtBrDok.Text.Trim()

        Try
            With SqlCm
                .Connection = cn
                .CommandTimeout = 0500
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .CommandText = "sp_StavkiPoDok"
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(txtOrgEd.Text)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(txtSifDok.Text)))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(txtBrDok.Text)))
                .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Imadodatna", DBNull.Value))

                SqlDataReader1 = .ExecuteReader()
            End With
            ReDim VoDok(-1)

            With lstDok
                Dim KontrSer As String
                Dim RedDatum As Date        '' vo PopolniOdDok
                Dim RedVreme As String      '' vo PopolniOdDok
                Dim RedKonvSer As String    '' vo PopolniOdDok
                Dim SifArt As String
                Dim ImeArt As String
                Dim Kolic As String
                .PocniCrtanje()
                .BrisiLista()
            
                Do While SqlDataReader1.Read()
                    SifArt = Konv.ObjVoStr(SqlDataReader1("Sifra_Art"))
                    ImeArt = Konv.ObjVoStr(SqlDataReader1("ImeArt"))
                    Kolic = Konv.ObjVoStr(SqlDataReader1("Kolic"))
                    KontrSer = Konv.ObjVoStr(SqlDataReader1("KontrSer"))
                    BazaDokr.DajKontrSer(KontrSer, RedDatum, RedVreme)
                    ' For control values that start with "RR>" or "DD>", the shown text is
                    ' RedDatum with "00:00:00" removed, then a space and RedVreme. For any other
                    ' value only RedVreme is shown, as left after the DajKontrSer call.
                    If KontrSer.StartsWith("RR>") OrElse KontrSer.StartsWith("DD>") Then
                        RedKonvSer = RedDatum.ToString.Replace("00:00:00", "") + " " + RedVreme
                    Else
                        RedKonvSer = RedVreme
                    End If
                    Dim StrVr() As String = New String() {SifArt, ImeArt, Kolic, RedKonvSer, ""}
                    .DodajRedica(StrVr)
                Loop

                SqlDataReader1.Close()
                ' A blank row is appended after the data rows. PopolStruOdDok skips rows with an
                ' empty article code, so this row adds nothing to OdDok.
                .DodajRedica()
                .ZavrsiCrtanjeBezFokus()
                .PocniBezFokus()
                ' OdDok is built from the grid rather than from the reader, so it matches what was
                ' displayed, summed per article.
                PopolStruOdDok(lstDok, OdDok)
            End With
            ' Focus moves to the lower grid's article field so that checking can start at once.
            Me.ActiveControl = txtSifArt2
        Catch EX As Exception
            Try
                SqlDataReader1.Close()
            Catch
            End Try
            ' Clearing the remembered key forces a full reload on the next attempt, so a failed
            ' load is not treated as the same document.
            pBeseOrgEd = ""
            pBeseSifDok = ""
            pBeseBrDok = ""
            BrsLstDok()
            MessageBox.Show(EX.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Rebuilds VoDok from lstDok2 and compares it with OdDok. At the first article whose totals
    ''' differ, that is in OdDok only, or that is in VoDok only, it shows a message and returns
    ''' False. It returns True only when both loops pass and at least one article matched, so an
    ''' empty or unloaded document gives False silently. Example: OdDok {A 5, B 1} with VoDok {A 5}
    ''' stops at B as missing; VoDok {A 5, B 1, C 2} passes the first loop and stops at C as extra.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim PostojatSite As Boolean = False
        Dim Postoi As Boolean = False

        PopolStruOdDok(lstDok2, VoDok)
        If Not (OdDok Is Nothing) Then
            If Not (VoDok Is Nothing) Then
                ' Vo slucaj da e ponisten dokumentot
                For i = 0 To UBound(OdDok)
                    Dim sArt As String
                    Dim iKolic As Decimal
                    sArt = OdDok(i).SifArt
                    iKolic = OdDok(i).Kolic

                    Postoi = False

                    For j = 0 To UBound(VoDok)
                        If sArt = VoDok(j).SifArt Then
                            Postoi = True
                            ' Decimal.Compare compares values, so 5 and 5.00 count as equal. A
                            ' mismatch such as 4 against 5 stops the check with both quantities
                            ' shown.
                            If Decimal.Compare(iKolic, VoDok(j).Kolic) <> 0 Then
                                MessageBox.Show( _
                                "ZA artiklot " + sArt + " se razlikuva kolicinite " + _
                                iKolic.ToString() + "/" + VoDok(j).Kolic.ToString())
                                Me.ActiveControl = txtSifArt2
                                Return False
                            End If

                            ' Set on a match; together with the early returns, this means True is
                            ' reached only when OdDok has at least one entry.
                            PostojatSite = True
                            Exit For
                        End If
                    Next

                    If Postoi = False Then
                        MessageBox.Show( _
                        "Artiklot " + sArt + " go nema vo proverenite stavki")
                        Me.ActiveControl = txtSifArt2
                        Return False
                    End If
                Next
                ' This second pass catches articles typed in the lower grid that the document
                ' lacks. Quantities were already compared in the first pass.
                For i = 0 To UBound(VoDok)
                    Dim sArt As String
                    Dim iKolic As Decimal
                    sArt = VoDok(i).SifArt
                    iKolic = VoDok(i).Kolic

                    Postoi = False

                    For j = 0 To UBound(OdDok)
                        If sArt = OdDok(j).SifArt Then
                            Postoi = True
                            Exit For
                        End If
                    Next

                    If Postoi = False Then
                        MessageBox.Show( _
                        "Artiklot " + sArt + " e visok vo proverenite stavki")
                        Me.ActiveControl = txtSifArt2
                        Return False
                    End If
                Next
            End If
        End If
        Return PostojatSite

    End Function
    ''' <summary>
    ''' One entry per distinct article code, with the quantity summed over every grid row that has
    ''' that code.
    ''' </summary>
    Private Structure StavkiOdDok
        Dim SifArt As String
        Dim Kolic As Decimal
    End Structure
    ''' <summary>
    ''' Rebuilds KojaStru from scratch over grid rows 1 to BrojNaRedici. It trims the code, converts
    ''' the quantity with Konv.TxtVoDec and skips rows with an empty code. A repeated code adds into
    ''' its existing entry, and a new code is appended at Min+1, so entries keep the order in which
    ''' codes first appear. Example: rows A 2, B 1, A 3 and a blank row give {A 5, B 1}.
    ''' </summary>
    Private Function PopolStruOdDok(ByVal KojLst As NasLstEd, ByRef KojaStru() As StavkiOdDok) As Boolean
        Dim sArt As String
        Dim sKolic As Decimal
        Dim i As Integer
        Dim Postoi As Boolean
        Dim BrPoStru As Integer
        Dim Min As Integer = -1
        Dim LenPIn As Integer  '' bilo PreviewInp

        LenPIn = KojLst.BrojNaRedici
        ReDim KojaStru(-1)
        If LenPIn > 0 Then
            For i = 1 To LenPIn
                Postoi = False
                sArt = KojLst.Pole("art", i).Trim()
                sKolic = Konv.TxtVoDec(KojLst.Pole("kolic", i))
                If sArt <> "" Then
                    ' Row 1 cannot match an existing entry, so the search is skipped. Later rows
                    ' search the array, and the search runs zero times while the array is still
                    ' (-1).
                    If i = 1 Then
                        Min = -1
                    Else
                        ' ova go napravi taka bidejki ubound -1 znaci deka nema nieden element
                        For j As Integer = 0 To UBound(KojaStru)
                            If KojaStru(j).SifArt = sArt Then
                                BrPoStru = j
                                Postoi = True
                                Exit For
                            End If
                        Next
                    End If

                    If Postoi = False Then
                        Min = Min + 1
                        BrPoStru = Min
                        ' ReDim Preserve leaves the new element's Kolic at zero, so the addition
                        ' below starts the total from this row's quantity.
                        ReDim Preserve KojaStru(BrPoStru)
                        KojaStru(BrPoStru).SifArt = sArt
                    End If
                    KojaStru(BrPoStru).Kolic = KojaStru(BrPoStru).Kolic + sKolic
                End If
            Next

        End If
    End Function

    ''' <summary>
    ''' Empties the upper grid down to one blank row and resets OdDok, so a later ProveriStavki sees
    ''' no document and returns False.
    ''' </summary>
    Private Sub BrsLstDok()
        With lstDok
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
            ReDim OdDok(-1)
        End With
    End Sub
    ''' <summary>
    ''' Does the same for the lower grid and VoDok.
    ''' </summary>
    Private Sub BrsLstDok2()
        With lstDok2
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
            ReDim VoDok(-1)
        End With
    End Sub
    ''' <summary>
    ''' Full reset used after a successful confirmation and on cancel. Clearing the remembered key
    ''' makes the next document load fresh, even if it has the same key.
    ''' </summary>
    Private Sub BlanSe()
        txtOrgEd.Text = ""
        txtSifDok.Text = ""
        txtBrDok.Text = ""
        pBeseOrgEd = ""
        pBeseSifDok = ""
        pBeseBrDok = ""
        BrsLstDok()
        BrsLstDok2()
        Me.ActiveControl = txtOrgEd
    End Sub
    ''' <summary>
    ''' Each header field triggers a load after it validates. PopolniOdDok waits until all three
    ''' fields are filled and ignores an unchanged key.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        PopolniOdDok()
    End Sub
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        PopolniOdDok()
    End Sub

    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        PopolniOdDok()
    End Sub
    ''' <summary>
    ''' Cancel from the base form clears everything through BlanSe.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()
        BlanSe()
    End Sub
End Class
