' Runs a data-entry form for a financial-difference document: header fields for the organizational
' unit code, document number and date, plus a grid of article rows that each carry an entry (vlez)
' or exit (izlez) amount. The screen is built through the base class's layout helpers, and the
' grid is refilled from the bound BazaFinRazl object whenever that object raises DodeliOdObj. On
' acceptance, the non-empty grid rows are copied back into the object's FinRazlikiStav array.
' Leaving or changing an article code looks up its tariff, base percentage, current stock and
' price into hidden columns shown in the lower group box, and totals are recomputed on row changes
' and checks. The bGridAktiven flag, set by the Enter handlers, decides whether F4/F7 and preview
' navigation act on the grid.
Option Strict On
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine


Public Class MaskFinRazl
    Inherits WTrgP.MaskOpst
    ''' <summary>
    ''' Form width and height; both are passed to OpstiPodatociForma in NacrtajEkran, with the width
    ''' as the last argument.
    ''' </summary>
    Private Const SirinaForma As Integer = 760
    Private Const VisinaForma As Integer = 610

    ''' <summary>
    ''' Decimals used by PrikSumi when rounding totals; Decimal.Round rounds midpoints to even, so
    ''' 12.505 becomes 12.50.
    ''' </summary>
    Private bZaokrSumaDok As Int32 = 2
    ''' <summary>
    ''' The amount, price and quantity formats are handed to PostaviFormat in PostaviNumParam and
    ''' then used to format grid amounts, stock and price; bSumaFormat comes from NajdiFormat(2, 2).
    ''' </summary>
    Private bSumaFormat, bIznosFormat, bCenaFormat, bKolicFormat As String

    Private resMat As ResN = ResNasi.ResMatDaj()
    ''' <summary>
    ''' True while focus is in a grid editor (Pole_Enter1) and false in a header field (Pole_Enter);
    ''' it gates F4, F7 and MozePreviewNavig.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Set by DatumZadaj so an externally given date survives when a new object is assigned; a
    ''' document loaded from the database still shows its own date.
    ''' </summary>
    Private bForsiranDatum As Boolean = False

    ''' <summary>
    ''' Declared WithEvents so MojFinRazl_DodeliOdObj receives the object's DodeliOdObj event.
    ''' </summary>
    Public WithEvents MojFinRazl As BazaFinRazl

    '------ Lokalni varijabli za Stavki -------------------
    Private MatStavki() As BazaFinRazl.FinRazlStavki
    ''' <summary>
    ''' Rows supplied by the caller; they are given to the object only while it is in the
    ''' DefiniranNov state.
    ''' </summary>
    Private bPriemniStavki() As BazaFinRazl.FinRazlStavki

    Public WriteOnly Property PriemniStavki() As BazaFinRazl.FinRazlStavki()
        Set(ByVal Value As BazaFinRazl.FinRazlStavki())
            bPriemniStavki = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting Text does not raise Validated, so this setter alone does not update
    ''' MojFinRazl.Sifra_oe.
    ''' </summary>
    Public WriteOnly Property OrgEdZadaj() As String
        Set(ByVal Value As String)
            txtSifOE.Text = Value
        End Set
    End Property
    Public WriteOnly Property DatumZadaj() As System.DateTime
        Set(ByVal Value As DateTime)
            txtDatum_Dok.Value = Value
            bForsiranDatum = True
        End Set
    End Property

    ''' <summary>
    ''' The same object goes to the base constructor and into MojFinRazl, so the base class and this
    ''' form's event handlers work on one instance.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaFinRazl, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)

        InitializeComponent()
        MojFinRazl = LokObj


    End Sub

    ''' <summary>
    ''' Lays out the header group, then the grid panel; PostaviNumParam runs after the grid columns
    ''' are created.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim ToolTip1 As New ToolTip()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-fin_razl", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)


        '----- Osnovni podatoci -------------
        NovGroup(grboxOsn)
        DodPoleOpis("m-SifOE", 3, lblSifOE, txtSifOE, lblImeOrg, 30)
        DodPole("m-brdok", 6, lblBrDok, txtBrDok)
        NadoluTekMe(0.1F)
        DodPole("mp-Datum_dok", 8, lblDatum_Dok, txtDatum_Dok)
        NadoluTekMe(0.1F)
        ZavrsiGroup(600)
        txtSifOE.DelOdKluc = True
        txtBrDok.DelOdKluc = True

        OtvoriLista(pnlStavki)
        Me.Controls.Add(pnlStavki)

        PostaviNumParam()
        txtDatum_Dok.ForsEnabled = True
    End Sub

    ''' <summary>
    ''' Each DodajKolona binds a grid column to an editor. The ptar, posn, zaliha and tekcena
    ''' columns have width 0 and no header, so they act as hidden per-row storage read by
    ''' PrikDodPolinja and ProveriStavki. Only the sifart column gets an exit callback.
    ''' </summary>
    Private Sub OtvoriLista(ByVal VoPanel As Panel)
        Dim FontSize As Integer = 12
        Dim mmf As Font = New Font(TekProm.fontTek, FontSize)
        Dim tmf As Font = New Font(TekProm.fontTek, FontSize)
        Dim tnf As Font = New Font(TekProm.fontTekNum, FontSize)

        txtSifArt.VoForma = Me
        txtSifArt.Font = tnf
        txtImeArt.Font = tmf
        txtEdMera.Font = tmf
        txtVlez.Font = tnf
        txtIzlez.Font = tnf

        ' When this parameter is "L", the article name switches to the numeric font at the same
        ' size.
        If TekParam.P_KirLatImeArt = "L" Then
            txtImeArt.Font = New Font(TekProm.fontTekNum, txtImeArt.Font.Size)
        End If

        lstStavki = New NasLstEd( _
                    modPrv.resTek.GetStrRob("meni-art"), _
                        0, 0, 750, 290, Nothing, True, mmf, tmf)
        lstStavki.MozeBrisenjeRed = True
        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("sifart", resMat.GetStrRob("mt-sifra_art"), txtSifArt, 100, False, AddressOf txtSifArt_Izlez)
            .DodajKolona("imeart", resMat.GetStrRob("mt-imeart"), txtImeArt, 310, True, Nothing)
            .DodajKolona("edmera", resMat.GetStrRob("mt-edmera"), txtEdMera, 60, True, Nothing)
            .DodajKolona("vlez", resMat.GetStrRob("mt-vlez"), txtVlez, 110, False, Nothing)
            .DodajKolona("izlez", resMat.GetStrRob("mt-izlez"), txtIzlez, 110, False, Nothing)
            'Dodadeni Tarifa, stapka, tekovna cena, tekovna zaliha
            .DodajKolona("ptar", "", txtSifTar, 0, True, Nothing) : .DodajKolona("posn", "", txtPOsn, 0, True, Nothing)

            .DodajKolona("zaliha", "", txtPloviTekSost, 0, True, Nothing)
            .DodajKolona("tekcena", "", txtPloviTekCena, 0, True, Nothing)

            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed is called by the grid when the user moves to another row.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' AddHandler does not replace earlier handlers, so running this a second time would
            ' make each handler fire twice.
            Call DodajHandleriGlavni()
            .Pocni()
        End With
        VoPanel.Controls.AddRange(New System.Windows.Forms.Control() {lstStavki, txtSifArt, txtImeArt, txtEdMera, _
                txtVlez, txtIzlez, txtSifTar, txtPOsn})

        NacrtajDodStavki(VoPanel)

        ' The panel sits directly below the header group, with the lower group box 305 pixels
        ' below the grid's top.
        VoPanel.Location = New Point(0, 141)

        VoPanel.Size = New Size(890, 375)
    End Sub

    Private Sub PostaviNumParam()
        ' pomLokal is a throwaway NumTextBox used only to obtain the price and quantity format
        ' strings.
        Dim pomLokal As New NumTextBox

        txtVlez.PostaviFormat(2, 2, 99999999, bIznosFormat)
        txtIzlez.PostaviFormat(2, 2, 99999999, bIznosFormat)

        pomLokal.PostaviFormat(2, 4, 99999999, bCenaFormat)
        pomLokal.PostaviFormat(3, 3, 99999999, bKolicFormat)

        bSumaFormat = NumTextBox.NajdiFormat(2, 2)
    End Sub

    ''' <summary>
    ''' Builds the box under the grid that shows the current row's tariff, base percentage, stock
    ''' and price, plus the entry and exit totals.
    ''' </summary>
    Private Sub NacrtajDodStavki(ByVal VoPanel As Panel)
        Dim mmf As Font = New Font(TekProm.fontTek, 10)
        Dim tnf As Font = New Font(TekProm.fontTekNum, 9)

        With grboxDodStavki
            .Location = New Point(17, lstStavki.Top + 305)
            .Size = New Size(600, 65)
        End With
        With lblSifTar
            .Text = modPrv.resTek.GetStrRob("tarifa")
            .Location = New Point(6, 13) : .AutoSize = True : .Font = tnf
        End With
        With txtDSifTar
            .Location = New Point(54, 12) : .Size = New Size(30, 18)
        End With
        With lblDDvProc
            .Text = modPrv.resTek.GetStrRob("m-ProcOsn")
            .Location = New Point(160, 13) : .Size = New Size(55, 18) : .Font = tnf
        End With
        With lblDPOsn
            .Location = New Point(220, 13) : .Size = New Size(30, 17)
            .BorderStyle = BorderStyle.FixedSingle : .Font = tnf
        End With

        With lblpTekSost
            .Text = resMat.GetStrRob("md-teksost") : .Location = New Point(297, 13) : .AutoSize = True : .Font = tnf
        End With
        With lblTekSost
            .Location = New Point(350, 12) : .Size = New Size(80, 17)
            .BorderStyle = BorderStyle.FixedSingle : .Font = tnf
        End With
        With lblpTekCena
            .Text = resMat.GetStrRob("md-tekcena") : .Location = New Point(455, 13) : .AutoSize = True : .Font = tnf
        End With
        With lblTekCena
            .Location = New Point(500, 12) : .Size = New Size(70, 18)
            .BorderStyle = BorderStyle.FixedSingle : .Font = tnf
        End With

        With lblpZbirVlez
            .Text = modPrv.resTek.GetStrRob("p-vlez")
            .Location = New Point(160, 39) : .Size = New Size(55, 18) : .Font = tnf
        End With
        With lblZbirVlez
            .Location = New Point(220, 38) : .Size = New Size(70, 17)
            .BorderStyle = BorderStyle.FixedSingle : .Font = tnf
        End With

        With lblpZbirIzlez
            .Text = modPrv.resTek.GetStrRob("p-izlez")
            .Location = New Point(297, 39) : .AutoSize = True : .Font = tnf
        End With
        With lblZbirIzlez
            .Location = New Point(350, 38) : .Size = New Size(90, 18)
            .BorderStyle = BorderStyle.FixedSingle : .Font = tnf
        End With

        grboxDodStavki.Controls.AddRange(New System.Windows.Forms.Control() {lblSifTar, txtDSifTar, _
            lblDDvProc, lblDPOsn, lblpZbirVlez, lblZbirVlez, lblpZbirIzlez, _
            lblZbirIzlez, lblpTekSost, lblTekSost, lblpTekCena, lblTekCena})

        VoPanel.Controls.AddRange(New System.Windows.Forms.Control() {grboxDodStavki})
    End Sub

    ''' <summary>
    ''' Copies the hidden columns of the current grid row into the lower box.
    ''' </summary>
    Private Sub PrikDodPolinja()
        With lstStavki
            txtDSifTar.Text = .Pole("ptar")
            lblDPOsn.Text = .Pole("posn")
            lblTekSost.Text = .Pole("zaliha")
            lblTekCena.Text = .Pole("tekcena")
        End With
    End Sub

    ''' <summary>
    ''' Header fields clear bGridAktiven and grid editors set it; Escape in any grid editor or the
    ''' tariff box is handled by Pole_KeyDown.
    ''' </summary>
    Private Sub DodajHandleriGlavni()
        AddHandler txtSifOE.Enter, AddressOf Pole_Enter
        AddHandler txtBrDok.Enter, AddressOf Pole_Enter
        AddHandler txtDatum_Dok.Enter, AddressOf Pole_Enter

        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtImeArt.Enter, AddressOf Pole_Enter1
        AddHandler txtEdMera.Enter, AddressOf Pole_Enter1
        AddHandler txtVlez.Enter, AddressOf Pole_Enter1
        AddHandler txtIzlez.Enter, AddressOf Pole_Enter1

        AddHandler txtSifArt.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtImeArt.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtEdMera.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtVlez.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtIzlez.KeyDown, AddressOf Pole_KeyDown
        AddHandler txtDSifTar.KeyDown, AddressOf Pole_KeyDown
    End Sub
    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Preview navigation is offered only while focus is outside the grid.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Warns when the row being left has both an entry and an exit amount, such as 5 and 3, but
    ''' returns True either way, so the move proceeds; ProveriStavki is what rejects such rows.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim Pomlok1, Pomlok2 As Decimal
        Pomlok1 = Konv.TxtVoDec(txtVlez.Text)
        Pomlok2 = Konv.TxtVoDec(txtIzlez.Text)
        If Pomlok1 <> 0 AndAlso Pomlok2 <> 0 Then
            MsgBox("Ne moze istovremeno da se knizi na VLEZ i IZLEZ")
            Return True
        End If
        Return True
    End Function
    ''' <summary>
    ''' Looks up the article for the form's unit code through UnvMater.NajdiCeniITar and returns
    ''' without changes on an empty code or a failed lookup. Tariff and base percentage are
    ''' overwritten only when forced or when the displayed tariff is empty, so values already on a
    ''' row are kept on revisits. Stock and price are always refreshed.
    ''' </summary>
    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal DrugArtiklPaZatoaForsiraj As Boolean)
        wSifArt = wSifArt.Trim
        If wSifArt = "" Then Exit Sub
        Dim wOE As String = txtSifOE.Text
        Dim wart As String = wSifArt
        Dim wCena, wZaliha As Decimal
        Dim wIE, wKE, wPTar As String
        Dim wPosn As Decimal
        Dim wIArt As String = "", wKArt As String
        Dim wnarac As Decimal = 0
        If Not UnvMater.NajdiCeniITar(wOE, wart, wCena, wPTar, wPosn, _
                            wKE, wIE, wKArt, wZaliha, wIArt, wnarac) Then Exit Sub

        If DrugArtiklPaZatoaForsiraj OrElse txtDSifTar.Text.Trim = "" Then
            txtSifTar.Text = wPTar
            txtPOsn.Text = wPosn.ToString
            lstStavki.Stavi("ptar", txtSifTar.Text)
            lstStavki.Stavi("posn", txtPOsn.Text)
        End If
        lstStavki.Stavi("zaliha", wZaliha.ToString(bKolicFormat))
        lstStavki.Stavi("tekcena", wCena.ToString(bCenaFormat))
        lstStavki.Stavi("edmera", wIE)
        txtEdMera.Text = wIE
    End Sub
    Protected Overrides Sub DrugoLoad()
        With Me
            .ActiveControl = txtSifOE
            .txtSifArt.MozeReadOnly = False
        End With

    End Sub
    ''' <summary>
    ''' Resets the object, then reloads the form from it before putting focus back on the unit code.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojFinRazl.Odnovo()
        MojFinRazl_DodeliOdObj()
        If txtSifOE.Visible And txtSifOE.Enabled Then Me.ActiveControl = txtSifOE
    End Sub

    ''' <summary>
    ''' Copies the header and rows from the object into the form. A nonzero Broj_nal marks an
    ''' already posted document, so the action is cancelled after the warning.
    ''' </summary>
    Private Sub MojFinRazl_DodeliOdObj() Handles MojFinRazl.DodeliOdObj
        With MojFinRazl
            txtSifOE.Text = .Sifra_oe
            txtBrDok.Text = .Broj_dok

            ' With DatumZadaj used and a new object, the given date stays; with a record from the
            ' database, the stored Datum_dok replaces it.
            If Not bForsiranDatum OrElse MojFinRazl.SostObj = SostDataObj.DefiniranOdBaza Then txtDatum_Dok.Value = .Datum_dok

            If MojFinRazl.SostObj = SostDataObj.DefiniranNov AndAlso Not bPriemniStavki Is Nothing Then .FinRazlikiStav = bPriemniStavki
        End With
        DodeliMatStavki()
        If MojFinRazl.Broj_nal <> 0 Then
            MsgBox("Proknizen dokument--ne moze da se menuva")
            Call Ponisti_Akc()
        End If
    End Sub
    ''' <summary>
    ''' FinRazlikiStav must not be Nothing here. For an empty array, GetUpperBound gives -1,
    ''' MatStavki becomes empty and the loop does not run.
    ''' </summary>
    Private Sub DodeliMatStavki()
        Dim i As Integer
        Dim Pom1 As Integer = MojFinRazl.FinRazlikiStav.GetUpperBound(0)
        ReDim MatStavki(Pom1)
        Array.Copy(MojFinRazl.FinRazlikiStav, MatStavki, Pom1 + 1)

        Dim VrStavki() As String
        With lstStavki
            .PocniCrtanje()
            .BrisiLista()
            For i = 0 To Pom1
                ' Rows without an article code are not shown, and stock and price start empty
                ' until the row is visited.
                If MatStavki(i).StSifra_Art = "" Then Continue For
                VrStavki = New String() {MatStavki(i).StSifra_Art, _
                            MatStavki(i).StImeArt, _
                            MatStavki(i).StEdMera, _
                            MatStavki(i).StVlez.ToString(bIznosFormat), _
                            MatStavki(i).StIzlez.ToString(bIznosFormat), _
                            MatStavki(i).StPTar, MatStavki(i).StPOsn.ToString, "", ""}
                lstStavki.DodajRedica(VrStavki)
            Next
            ' A trailing blank row is left for new input, and the grid is redrawn without taking
            ' focus.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()

        End With
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function
    ''' <summary>
    ''' Grid rows are 1-based while MatStavki is 0-based. Rows are packed through wBrElem and then
    ''' trimmed: with 4 grid rows where only rows 2 and 4 have a code and an amount, wBrElem ends at
    ''' 1 and the array holds 2 elements. A row with both amounts nonzero rejects the whole
    ''' acceptance, even a row without a code.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim i As Integer
        Dim PomStavki As Integer
        Dim wSifArt As String
        Dim wVlez, wIzlez As Decimal
        Dim wBrElem As Integer = -1

        PomStavki = lstStavki.BrojNaRedici
        ' A zero-length array, so an empty grid leaves the object with an empty array rather than
        ' Nothing.
        ReDim MatStavki(-1)
        If PomStavki > 0 Then
            ReDim MatStavki(PomStavki)
            For i = 0 To PomStavki - 1
                wSifArt = _
                        lstStavki.Pole("sifart", i + 1).Trim
                wVlez = Konv.TxtVoDec(lstStavki.Pole("vlez", i + 1))
                wIzlez = Konv.TxtVoDec(lstStavki.Pole("izlez", i + 1))

                If wVlez <> 0 AndAlso wIzlez <> 0 Then
                    MsgBox("Ne moze istovremeno da se knizi na VLEZ i IZLEZ")
                    Return False
                End If
                If wSifArt <> "" Then
                    ' Rows whose code has both amounts zero are dropped; the name and unit are not
                    ' copied, only the code, amounts, tariff and base.
                    If wVlez <> 0 OrElse wIzlez <> 0 Then
                        wBrElem += 1
                        MatStavki(wBrElem).StSifra_Art = wSifArt
                        MatStavki(wBrElem).StVlez = wVlez
                        MatStavki(wBrElem).StIzlez = wIzlez

                        'Dodadeni se tarifa, posn
                        MatStavki(wBrElem).StPTar = lstStavki.Pole("ptar", i + 1)
                        MatStavki(wBrElem).StPOsn = _
                                    Konv.TxtVoDec(lstStavki.Pole("posn", i + 1))
                    End If
                End If
            Next
            ' If no row qualified, wBrElem is still -1 and the array ends empty.
            ReDim Preserve MatStavki(wBrElem)
        End If
        MojFinRazl.FinRazlikiStav = MatStavki
        PrikSumi()
        Return True
    End Function
    ''' <summary>
    ''' Changing the unit code clears the document number on both the form and the object, so
    ''' txtBrdok_Enter proposes a fresh one.
    ''' </summary>
    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        MojFinRazl.Sifra_oe = txtSifOE.Text
        txtBrDok.Text = ""
        MojFinRazl.Broj_dok = ""

    End Sub

    ''' <summary>
    ''' The number is read back from the object, so the field shows whatever value the object holds;
    ''' values of 400000 or more bring a message and return focus to the field.
    ''' </summary>
    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        MojFinRazl.Broj_dok = txtBrDok.Text

        With txtBrDok
            .Text = MojFinRazl.Broj_dok
            If Konv.ObjVoInt(.Text) >= 400000 Then
                Call Msg.Por("PomalDokFinRazl")
                .Focus()
            End If
        End With

    End Sub
    Private Sub txtDatum_Dok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Dok.Validated
        MojFinRazl.Datum_dok = txtDatum_Dok.Value
    End Sub
    ''' <summary>
    ''' Escape returns the grid to the sifart cell and moves focus out to the date field.
    ''' </summary>
    Private Sub Pole_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyValue = CType(Keys.Escape, Integer) Then
            lstStavki.VratiSeVoKelija("sifart")
            Me.ActiveControl = txtDatum_Dok
        End If
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-kartart", "a-tekzal", _
                              "a-pregl_finrazl", "a-upr_kart", "a-anal_finrazl"}
    End Function

    ''' <summary>
    ''' When the number is below 1 and a unit code exists, the object supplies the next number
    ''' through modPrv.cn.
    ''' </summary>
    Private Sub txtBrdok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Enter
        With Me.txtBrDok
            If Konv.TxtVoInt(.Text) < 1 AndAlso Me.txtSifOE.Text <> "" Then
                .Text = MojFinRazl.SledenBroj(modPrv.cn)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Exit callback of the sifart column: it refreshes the lookup, then warns about the same code
    ''' on another row. It returns True, so the duplicate does not block editing.
    ''' </summary>
    Private Function txtSifArt_Izlez() As Boolean
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()
        Dim wKadeRed As Integer
        If ProvIstiArt(txtSifArt.Text.Trim, lstStavki.TekovnaRedica, wKadeRed, 1) Then
            MsgBox("Artiklot go ima na poveke stavki: " + txtSifArt.Text + ": Linija " + wKadeRed.ToString)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Scans rows PocniOdRedica through BrojNaRedici inclusive and returns the first row other than
    ''' NaKojaRedica with an equal code. For codes A, B, A and current row 3, KadeDupla becomes 1.
    ''' An empty code returns False without touching KadeDupla, and grid values are compared
    ''' untrimmed.
    ''' </summary>
    Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, _
                                ByRef KadeDupla As Integer, _
                                ByVal PocniOdRedica As Integer) As Boolean
        Dim wSegartikal As String
        If wSifArt = "" Then Return False
        With lstStavki
            For i As Integer = PocniOdRedica To .BrojNaRedici
                wSegartikal = .Pole("sifart", i)
                If wSegartikal = wSifArt AndAlso i <> NaKojaRedica Then
                    KadeDupla = i
                    Return True
                End If
            Next
        End With
        Return False
    End Function
    ''' <summary>
    ''' Same lookup as on exit, but with no duplicate check.
    ''' </summary>
    Private Sub txtSifArt_ImamVrednost() Handles txtSifArt.ImamPrivrVrednost
        NajdiDodPolinja(txtSifArt.Text, txtSifArt.ImaPromena)
        PrikDodPolinja()
    End Sub
    Private Sub lstStavki_VoNovaRedica(ByVal kojaredica As Integer) Handles lstStavki.VoNovaRedica
        ' Not forced, so a tariff already stored on the row is kept unless the displayed one is
        ' empty.
        NajdiDodPolinja(lstStavki.Pole("sifart"), False)
        PrikDodPolinja()
        PrikSumi()
    End Sub
    ''' <summary>
    ''' Sums every grid row, including rows without a code, then rounds each total to bZaokrSumaDok
    ''' decimals.
    ''' </summary>
    Private Sub PrikSumi()
        Dim wBrRed, i As Integer
        Dim VlezElem, IzlezElem, Vlez, Izlez As Decimal
        wBrRed = lstStavki.BrojNaRedici
        Vlez = 0 : Izlez = 0

        For i = 1 To wBrRed
            Call IznosRed(i, VlezElem, IzlezElem)
            Vlez += VlezElem
            Izlez += IzlezElem
        Next
        Vlez = Decimal.Round(Vlez, bZaokrSumaDok)
        Izlez = Decimal.Round(Izlez, bZaokrSumaDok)
        lblZbirVlez.Text = Vlez.ToString
        lblZbirIzlez.Text = Izlez.ToString
    End Sub

    ''' <summary>
    ''' Returns one row's amounts through the ByRef parameters, using the same text-to-decimal
    ''' conversion as ProveriStavki.
    ''' </summary>
    Private Sub IznosRed(ByVal KojRed As Integer, _
                        ByRef wVlez As Decimal, _
                        ByRef wIzlez As Decimal)
        wVlez = Konv.TxtVoDec(lstStavki.Pole("vlez", KojRed))
        wIzlez = Konv.TxtVoDec(lstStavki.Pole("izlez", KojRed))
    End Sub

    Protected Overrides Sub PecatiTekObjekt()
        ' Pom1 starts at 1, so the outer test always passes; Izbor.Opcii receives it as the
        ' document count.
        Dim Pom1 As Int32 = 1
        If Pom1 > 0 Then
            If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", Pom1) Then
                Application.DoEvents()
                Try
                    ' On an ArithmeticException the report is run once more with the same
                    ' arguments. A failure in that retry is not caught by the sibling Catch and
                    ' propagates.
                    IzvFin.PreglFinRazl("P", MojFinRazl.Sifra_oe, MojFinRazl.Broj_dok)
                Catch WExc As ArithmeticException
                    IzvFin.PreglFinRazl("P", MojFinRazl.Sifra_oe, MojFinRazl.Broj_dok)

                Catch Wex As Exception
                    Call MsgBox(Wex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Bound to the form's KeyDown. F4 without Alt opens the article card and F7 opens stock across
    ''' all units, both only while a grid editor has focus; the key is marked handled either way.
    ''' </summary>
    Private Sub lstStavki_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F4 AndAlso e.Alt = False Then
            If bGridAktiven Then PrikKartica(sender, Nothing)
            e.Handled = True
        ElseIf e.KeyCode = Keys.F7 Then
            If bGridAktiven Then PrikSiteOeZaliha(sender, Nothing)
            e.Handled = True
        End If
    End Sub

    Private Sub PrikKartica(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim wOrgEd As String = txtSifOE.Text.Trim

        ' The user may pick another unit, defaulting to the form's own; a blank choice falls back
        ' to it.
        If Izbor.Opcii("KartArt", "OrgEd", wOrgEd, "OrgEd", 3) Then
            If wOrgEd.Trim = "" Then wOrgEd = txtSifOE.Text.Trim

            Dim wTip As String
            ' EkranDef "D" selects report type "G", and any other value selects "E".
            If TekParam.EkranDef = "D" Then
                wTip = "G"
            Else
                wTip = "E"
            End If

            IzvMater.KarticaArt(wTip, wOrgEd, txtSifArt.Text.Trim, "", "", "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)

        End If
    End Sub
    Private Sub PrikSiteOeZaliha(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim wSifArt As String = txtSifArt.Text.Trim
        ' With no article code there is nothing to show, so the form only beeps.
        If wSifArt = "" Then
            Beep()
        Else
            Dim wImeArt As String = txtImeArt.Text.Trim
            Dim wZalSiteOE As New PrikZalSiteOe(wSifArt, wImeArt)
            wZalSiteOE.ShowDialog()
            wZalSiteOE.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' The local MatStavki shadows the field and reads the object's saved rows. The average price
    ''' is recalculated for the form's unit only for rows with a nonzero entry amount, so exit-only
    ''' rows are skipped.
    ''' </summary>
    Protected Overrides Sub DrugoSrabotiPoPec()
        Dim MatStavki As BazaFinRazl.FinRazlStavki() = MojFinRazl.FinRazlikiStav
        If MatStavki Is Nothing Then Exit Sub
        Dim brred, i As Int32
        brred = MatStavki.Length
        For i = 0 To brred - 1
            If MatStavki(i).StVlez <> 0 Then
                ObrFinRazl.SrediTekProsCena(txtSifOE.Text.Trim, MatStavki(i).StSifra_Art)
            End If
        Next
    End Sub

End Class
