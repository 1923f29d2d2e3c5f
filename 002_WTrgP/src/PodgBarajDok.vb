' A search screen that finds documents by external number, partial number, internal number, amount
' range and dispatch note, or searches general-ledger entries by description with the same boxes.
' NacrtajEkran builds the criteria row and two grids, and DrugoLoad then adjusts their positions.
' IzvrsiPrikaz clears both grids and runs one of two stored procedures, chosen by the radio
' buttons, to fill the upper grid. Outside ledger mode, the first result row and each row the user
' moves to feed Dodeli, which loads that document's closing items into the lower grid and shows
' its open amount. The shared flags bGridAktiven and Nacrtan carry focus state and drawing state
' between these methods.
Option Strict Off
Option Explicit On
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms

Public Class PodgBarajDok
    Inherits PodgOpst

    ''' <summary>
    ''' True once focus enters one of the upper grid's editing boxes through Pole_Enter1, and False
    ''' once it enters a search field through Pole_Enter. MozePreviewNavig returns its inverse.
    ''' </summary>
    Dim bGridAktiven As Boolean = False

    Dim GreskaProv As New ErrorProvider()
    ''' <summary>
    ''' Set only at the end of NacrtajEkran. Dodeli exits while it is False, so a row event raised
    ''' by lstStavDok.Pocni can't reach lstStavki before that grid is created.
    ''' </summary>
    Dim Nacrtan As Boolean = False

    Private lblExtBr As New System.Windows.Forms.Label
    Private lblDelExtBr As New System.Windows.Forms.Label
    Private lblIntBr As New System.Windows.Forms.Label
    Private WithEvents txtExtBr As New WTrgP.OpstTextBox
    Private WithEvents txtDelExtBr As New WTrgP.OpstTextBox
    Private WithEvents txtBIntBr As New WTrgP.OpstTextBox
    Private WithEvents cmdPrik As New System.Windows.Forms.Button
    Private WithEvents cmdRefresh As New System.Windows.Forms.Button
    Private lblIznos As New System.Windows.Forms.Label
    Private lblIznDo As New System.Windows.Forms.Label
    Private lbl1 As New System.Windows.Forms.Label
    ''' <summary>
    ''' Bounds of the amount filter. An empty box is sent as DBNull, and an empty upper bound is
    ''' first filled from the lower one.
    ''' </summary>
    Private WithEvents txtIznos_Od As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtIznos_Do As New WTrgP.NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    ''' <summary>
    ''' Editing boxes for lstStavDok's columns, in column order. The last four go to width-1
    ''' columns, so they take no visible space but hold the row's keys and paid amount for
    ''' lstStavDok_VoNovaRedica.
    ''' </summary>
    Private txtIntBr As New WTrgP.OpstTextBox
    Private txtExtBr1 As New WTrgP.OpstTextBox
    Private txtDatum As New WTrgP.OpstTextBox
    Private txtDolzi As New WTrgP.NumTextBox
    Private txtPobaruva As New WTrgP.NumTextBox
    Private txtKomint As New WTrgP.OpstTextBox
    Private txtNalog As New WTrgP.OpstTextBox
    Private txtKto As New WTrgP.OpstTextBox
    Private txtSifOE As New WTrgP.OpstTextBox
    Private txtSifDok As New WTrgP.OpstTextBox
    Private txtBrDok As New WTrgP.OpstTextBox
    Private txtPlateno As New WTrgP.OpstTextBox
    Private grboxOdKade As New System.Windows.Forms.GroupBox
    Private WithEvents rbMat As New WTrgP.OpstRadioButton
    Private WithEvents rbFin As New WTrgP.OpstRadioButton
    Private WithEvents rbGlk As New WTrgP.OpstRadioButton
    ''' <summary>
    ''' Editing boxes for lstStavki's columns. CtrlOk is limited to one character and receives the
    ''' "+" marker from DodeliStavki.
    ''' </summary>
    Private WithEvents CtrlOk As New WTrgP.OpstTextBox
    Private WithEvents BrDok As New WTrgP.OpstTextBox
    Private WithEvents DatDok As New WTrgP.OpstTextBox
    Private WithEvents IznDok As New WTrgP.OpstTextBox
    Private WithEvents IznNeZatv As New WTrgP.OpstTextBox
    Private WithEvents IznZaZatv As New WTrgP.NumTextBox(HorizontalAlignment.Right)
    Private DatDosp As New WTrgP.OpstTextBox
    Private NalogDolu As New WTrgP.OpstTextBox
    Private lblNeZatvZb As New System.Windows.Forms.Label
    Private lblNeZatvIzn As New System.Windows.Forms.Label
    Private lblIspratnica As New System.Windows.Forms.Label
    Private WithEvents txtIspratnica As New WTrgP.OpstTextBox

    ''' <summary>
    ''' lstStavDok holds the search results and lstStavki holds the closing items of the selected
    ''' result.
    ''' </summary>
    Private WithEvents lstStavDok As WTrgP.NasLstEd
    Private WithEvents lstStavki As WTrgP.NasLstEd

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "BARAWE NA DOKUMENT"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Layout is chained: lstStavDok sits 30 px below the amount row, lstStavki 15 px below
    ''' lstStavDok, and the open-amount labels 10 px to the right of lstStavki. The criteria rows
    ''' must therefore be added before the grids.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 895)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovGroupRadio(grboxOdKade, pnlLev, "prazen")
        DodPoleRadio("meni-matdok", rbMat)
        DodPoleRadio("meni-findok", rbFin)
        DodPoleRadio("m-dokglk", rbGlk)
        ZavrsiGroupRadio(190)

        DodPoleMe("m-extbrdok", 15, lblExtBr, txtExtBr)

        DodPoleMeDesno("m-delbr", 10, lblDelExtBr, txtDelExtBr)

        DodPoleMeDesnoSkr("m-intbr", 7, lblIntBr, txtBIntBr, 1)

        DodPoleMe("m-iznos", 10, lblIznos, txtIznos_Od)
        DodPoleMeDesno("do", 10, lblIznDo, txtIznos_Do)
        DodPoleMeDesno("p-ispr", 8, lblIspratnica, txtIspratnica)

        ' Both buttons share lbl1 as their caption label. Their final positions are set in
        ' DrugoLoad.
        DodPoleMeDesnoSkr("prazen", 8, lbl1, cmdPrik, 1)

        DodPoleMeDesnoSkr("prazen", 8, lbl1, cmdRefresh, 2)

        cmdPrik.Text = resTek.GetStrRob("p-prik")
        cmdRefresh.Text = resTek.GetStrRob("m-refresh")

        Dim FontNum As New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim FontTe = New System.Drawing.Font(TekProm.fontTek, 10)

        lstStavDok = New WTrgP.NasLstEd("dok", 3, txtIznos_Od.Top + 30, 210, 160, Nothing,
            False, FontNum, FontTe)

        With lstStavDok

            .PocniCrtanje()
            ' The column keys given here ("dolzi", "pobar", "plat", "sifoe" and so on) are the
            ' names PrikDok later passes to Pole to read row values.
            .DodajKolona("intbr", resTek.GetStrRob("m-intbr"), txtIntBr, 90, False, Nothing)
            .DodajKolona("extbr", resTek.GetStrRob("m-extbrdok"), txtExtBr1, 100, False, Nothing)
            .DodajKolona("datum", resTek.GetStrRob("datum"), txtDatum, 70, False, Nothing)
            .DodajKolona("dolzi", resTek.GetStrRob("m-dolzi"), txtDolzi, 80, False, Nothing)
            .DodajKolona("pobar", resTek.GetStrRob("m-pobar"), txtPobaruva, 80, False, Nothing)
            .DodajKolona("komint", resTek.GetStrRob("m-komint"), txtKomint, 200, False, Nothing)
            .DodajKolona("nalog", resTek.GetStrRob("p-nalog"), txtNalog, 85, False, Nothing)
            .DodajKolona("konto", resTek.GetStrRob("m-kto"), txtKto, 65, False, Nothing)
            ' The four columns with an empty header and width 1 store the raw document key parts
            ' and the paid amount behind each visible row.
            .DodajKolona("sifoe", "", txtSifOE, 1, False, Nothing)
            .DodajKolona("sifdok", "", txtSifDok, 1, False, Nothing)
            .DodajKolona("brdok", "", txtBrDok, 1, False, Nothing)
            .DodajKolona("plat", "", txtPlateno, 1, False, Nothing)

            ' Called without values here and again after every fill, so each grid ends with one
            ' row that has no data.
            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()
        End With

        Controls.AddRange(New Control() {lstStavDok, txtIntBr, txtExtBr1, txtDatum,
            txtDolzi, txtPobaruva, txtKomint, txtNalog, txtKto, txtSifOE, txtSifDok, txtBrDok, txtPlateno})

        lstStavki = New WTrgP.NasLstEd(resTek.GetStrRob("m-stavzazatv"), 20,
                lstStavDok.Top + lstStavDok.Height + 15, 645, 114, Nothing,
                False, FontNum, FontTe)

        With lstStavki

            .PocniCrtanje()
            ' Columns built with True (brdok, datum, dosp, izndok, nezatv) differ in that flag
            ' from iznzazatv, nal and ok, which are built with False.
            .DodajKolona("ok", "", CtrlOk, 20, False, Nothing)
            .DodajKolona("brdok", resTek.GetStrRob("m-brdok"), BrDok, 130, True, Nothing)
            .DodajKolona("datum", resTek.GetStrRob("datum"), DatDok, 70, True, Nothing)
            .DodajKolona("dosp", resTek.GetStrRob("m-datdosp"), DatDosp, 70, True, Nothing)
            .DodajKolona("izndok", resTek.GetStrRob("m-iznos"), IznDok, 80, True, Nothing)
            .DodajKolona("iznzazatv", resTek.GetStrRob("m-zatvizn"), IznZaZatv, 80, False, Nothing)
            .DodajKolona("nezatv", resTek.GetStrRob("m-nezatvizn"), IznNeZatv, 80, True, Nothing)
            .DodajKolona("nal", resTek.GetStrRob("p-nalog"), NalogDolu, 85, False, Nothing)

            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()
        End With

        CtrlOk.MaxLength = 1


        Controls.AddRange(New Control() {lstStavki, CtrlOk, BrDok, DatDok, IznDok, IznNeZatv,
                IznZaZatv, NalogDolu})

        lblNeZatvZb.Text = resTek.GetStrRob("m-nezatvizn")
        ' The caption sits 30 px and the amount 55 px below the top of lstStavki. Dodeli writes
        ' the amount into lblNeZatvIzn.
        lblNeZatvZb.Location = New Point(lstStavki.Left + lstStavki.Width + 10, lstStavki.Top + 30)
        lblNeZatvZb.Size = New Size(100, 18)
        lblNeZatvZb.Font = New System.Drawing.Font(TekProm.fontTek, 10)

        lblNeZatvIzn.Location = New Point(lstStavki.Left + lstStavki.Width + 10, lstStavki.Top + 55)
        lblNeZatvIzn.Size = New Size(100, 18)
        lblNeZatvIzn.Font = New System.Drawing.Font(TekProm.fontTek, 10)

        Controls.AddRange(New Control() {lblNeZatvZb, lblNeZatvIzn})


        NovContainer(pnlDesen)
        DefContainer()

        ' Enter handlers are attached only after every control exists. Nacrtan is set last, which
        ' opens Dodeli.
        DodajHandleri()
        Nacrtan = True
    End Sub

    ''' <summary>
    ''' Search fields clear the grid flag. The upper grid's editing boxes for intbr, datum, dolzi,
    ''' pobar, komint, nalog and konto set it.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtExtBr.Enter, AddressOf Pole_Enter
        AddHandler txtDelExtBr.Enter, AddressOf Pole_Enter
        AddHandler txtBIntBr.Enter, AddressOf Pole_Enter
        AddHandler txtIznos_Od.Enter, AddressOf Pole_Enter
        AddHandler txtIznos_Do.Enter, AddressOf Pole_Enter

        AddHandler txtIntBr.Enter, AddressOf Pole_Enter1
        AddHandler txtDatum.Enter, AddressOf Pole_Enter1
        AddHandler txtDolzi.Enter, AddressOf Pole_Enter1
        AddHandler txtPobaruva.Enter, AddressOf Pole_Enter1
        AddHandler txtKomint.Enter, AddressOf Pole_Enter1
        AddHandler txtNalog.Enter, AddressOf Pole_Enter1
        AddHandler txtKto.Enter, AddressOf Pole_Enter1
    End Sub

    ''' <summary>
    ''' Runs after NacrtajEkran and shifts controls the DodPole helpers placed. For example,
    ''' txtDelExtBr moves 10 px left, lblIntBr starts 10 px after it, and txtBIntBr follows directly
    ''' after lblIntBr.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        grpKadePrikazi.Visible = False
        Me.ActiveControl = txtExtBr

        lblDelExtBr.Left = lblDelExtBr.Left + 15
        lblDelExtBr.Width = lblDelExtBr.Width - 20
        txtDelExtBr.Left = txtDelExtBr.Left - 10
        lblIntBr.Left = txtDelExtBr.Left + txtDelExtBr.Width + 10
        lblIntBr.Width = lblIntBr.Width - 5
        txtBIntBr.Left = lblIntBr.Left + lblIntBr.Width

        lblIznDo.Left = lblIznDo.Left - 30
        lblIznDo.Width = lblIznDo.Width - 80
        txtIznos_Do.Left = txtIznos_Do.Left - 80
        ' The "od" text is appended to the amount label so that it pairs with the "do" label of
        ' the upper bound.
        lblIznos.Text = lblIznos.Text + " " + resTek.GetStrRob("od")

        With lblIspratnica
            .Left = txtIznos_Do.Right + 10
            .Width = .Width - 30
        End With

        With txtIspratnica
            .Left = lblIspratnica.Right + 5
        End With

        ' cmdPrik is aligned with the dispatch-note box, and cmdRefresh takes its size and offset
        ' from cmdPrikazi.
        cmdPrik.Top = txtIspratnica.Top
        cmdPrik.Left = txtIspratnica.Right + 10
        With cmdRefresh
            .Width = cmdPrikazi.Width
            .Height = cmdPrikazi.Height
            .Top = cmdPrikazi.Top
            .Left = cmdPrikazi.Left + cmdPrikazi.Width + 10
        End With

        ' Checking rbFin raises CheckedChanged, so PostaviLabeli sets the non-ledger labels on
        ' load.
        rbFin.Checked = True

        Me.Width = Me.Width + 390
        lstStavDok.Width = lstStavDok.Width - 10

        lblNeZatvZb.BackColor = lblIznDo.BackColor
        lblNeZatvIzn.BackColor = lblIznDo.BackColor

    End Sub

    ''' <summary>
    ''' Returns False while focus is inside the result grid's editing boxes and True otherwise.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean

        If bGridAktiven = True Then
            Return False
        Else
            Return True
        End If
    End Function

    Protected Overrides Sub NaknPoPotv()

        Me.ActiveControl = txtExtBr
    End Sub

    ''' <summary>
    ''' Both grids are cleared before the query. DoEvents lets the wait message paint before the
    ''' blocking database call. rbMat and rbFin both take the PrikDok path.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        BlanPolinja()
        PorakaCekaj.Javi()
        Application.DoEvents()

        If rbGlk.Checked Then
            PrikDokGLK()
        Else
            PrikDok()
        End If
        
        PorakaCekaj.Brisi()
    End Sub

    Private Sub PrikDok()
        Dim PlatenoVoDok As Decimal
        Dim cm As New SqlCommand
        Dim dr As SqlDataReader

        ' A single amount becomes an exact-match range: Od 1500 with Do empty sends 1500 to 1500.
        If txtIznos_Od.Text <> "" And txtIznos_Do.Text = "" Then txtIznos_Do.Text = txtIznos_Od.Text

        ' An internal number must be numeric when given. On failure the search stops with the
        ' grids already cleared.
        If txtBIntBr.Text.Trim <> "" AndAlso Not IsNumeric(txtBIntBr.Text) Then
            MessageBox.Show("Vo Interen broj moze da se vnesuva samo broevi")
            Me.ActiveControl = txtExtBr
            Exit Sub
        End If

        With cm
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BarajDok"
            .Parameters.Clear()

            ' "M" is sent only when rbMat is checked. Otherwise "F" is sent.
            .Parameters.Add(New SqlParameter("@Mat_Fin", IIf(rbMat.Checked, "M", "F")))
            ' Each empty criterion is sent as DBNull.Value, not as an empty string. Amounts are
            ' converted with Konv.TxtVoDec.
            .Parameters.Add(New SqlParameter("@ExtBr", IIf(txtExtBr.Text = "", DBNull.Value, txtExtBr.Text)))
            .Parameters.Add(New SqlParameter("@DelExtBr", IIf(txtDelExtBr.Text = "", DBNull.Value, txtDelExtBr.Text)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", IIf(txtBIntBr.Text = "", DBNull.Value, txtBIntBr.Text)))
            .Parameters.Add(New SqlParameter("@Iznos_Od", IIf(txtIznos_Od.Text = "", DBNull.Value, Konv.TxtVoDec(txtIznos_Od.Text))))
            .Parameters.Add(New SqlParameter("@Iznos_Do", IIf(txtIznos_Do.Text = "", DBNull.Value, Konv.TxtVoDec(txtIznos_Do.Text))))
            .Parameters.Add(New SqlParameter("@Ispratnica", IIf(txtIspratnica.Text = "", DBNull.Value, txtIspratnica.Text)))

            ' ExecuteReader runs on the shared connection cn, which must already be open here.
            dr = .ExecuteReader()
        End With


        With lstStavDok
            .PocniCrtanje()
            .BrisiLista()

            While dr.Read

                Dim brojDok As String
                ' Twelve slots, one per lstStavDok column, in the order the columns were added.
                Dim StavkiDok(11) As String
                ' The first column shows the composed OeDokBroj number. The three raw parts are
                ' also kept in slots 8 to 10 so Dodeli can load the document.
                brojDok = UnvFormat.OeDokBroj(Convert.ToString(dr("Sifra_oe")), Convert.ToString(dr("Sifra_Dok")), Convert.ToString(dr("Broj_Dok")))

                StavkiDok(0) = brojDok
                StavkiDok(1) = Convert.ToString(dr("ExtBrDok"))
                StavkiDok(2) = Format(Convert.ToDateTime(dr("Datum_Dok")), "dd/MM/yy")
                StavkiDok(3) = Convert.ToString(dr("Dolzi"))
                StavkiDok(4) = Convert.ToString(dr("Pobaruva"))
                ' The customer code and name are joined with a space. Konv.ObjVoStr is used for
                ' this column and for nalog and konto.
                StavkiDok(5) = Konv.ObjVoStr(dr("Sifra_Kup")) + " " + Konv.ObjVoStr(dr("ImeKup"))
                StavkiDok(6) = Konv.ObjVoStr(dr("Nalog"))
                StavkiDok(7) = Konv.ObjVoStr(dr("Kto"))
                StavkiDok(8) = Convert.ToString(dr("Sifra_oe"))
                StavkiDok(9) = Convert.ToString(dr("Sifra_Dok"))
                StavkiDok(10) = Convert.ToString(dr("Broj_Dok"))
                StavkiDok(11) = Convert.ToString(dr("Plateno"))

                .DodajRedica(StavkiDok)

            End While

            dr.Close()
            dr = Nothing
            .DodajRedica()

            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()

            ' The open amount of row 1 is dolzi plus pobar minus plat. For example, 1000 + 0 − 400
            ' gives 600.
            PlatenoVoDok = Konv.ObjVoDec(lstStavDok.Pole("dolzi", 1)) + Konv.ObjVoDec(lstStavDok.Pole("pobar", 1)) - Konv.ObjVoDec(lstStavDok.Pole("plat", 1))

            ' Fills the lower grid for row 1 at once, without waiting for the user to move to a
            ' row.
            Call Dodeli(lstStavDok.Pole("sifoe", 1), lstStavDok.Pole("sifdok", 1), lstStavDok.Pole("brdok", 1), PlatenoVoDok)

        End With

        Me.ActiveControl = txtExtBr

    End Sub

    ''' <summary>
    ''' Clears lstStavki, sets the three key parts on a new BazaFinDok, and fills the items only
    ''' when SostObj reports DefiniranOdBaza. The amount label is written in every case once the
    ''' screen is drawn.
    ''' </summary>
    Private Sub Dodeli(ByVal Sifra_OE As String, ByVal Sifra_Dok As String, _
    ByVal Broj_Dok As String, ByVal Plateno As Decimal)
        Dim MojFinDok As New BazaFinDok


        If Nacrtan = False Then Exit Sub

        lstStavki.BrisiLista()

        ' All three key parts must be non-empty. Ledger rows leave them empty.
        If (Sifra_OE <> "") And (Sifra_Dok <> "") And (Broj_Dok <> "") Then
            With MojFinDok
                .Sifra_OE = Sifra_OE
                .Sifra_Dok = Sifra_Dok
                .Broj_dok = Broj_Dok

                If .SostObj = SostDataObj.DefiniranOdBaza Then
                    Call DodeliStavki(MojFinDok)
                End If

            End With
        End If


        ' The "#" placeholders drop leading zeros: 1234.5 shows as "1,234.50", and 0 shows as
        ' ".00".
        lblNeZatvIzn.Text = Format(Plateno, "###,###,###,###.00")

    End Sub

    ''' <summary>
    ''' Copies StavkiZatv into a local array. When it is Nothing, PoslBr is −1, the loop does not
    ''' run, and only the empty row is added.
    ''' </summary>
    Private Sub DodeliStavki(ByVal MojFinDok As BazaFinDok)
        Dim IzradenaVrednost As Integer
        Dim Zatv() As FinZatv
        Dim PoslBr As Integer

        With MojFinDok
            If MojFinDok.StavkiZatv Is Nothing Then
                Zatv = Nothing
                PoslBr = -1
            Else
                PoslBr = UBound(.StavkiZatv)
                ReDim Zatv(PoslBr)
                Array.Copy(.StavkiZatv, Zatv, PoslBr + 1)
            End If
        End With

        With lstStavki
            Dim Brojka As Integer

            .PocniCrtanje()
            .BrisiLista()

            For Brojka = 0 To PoslBr
                ' Items with no organisational unit code or a zero closing amount are skipped.
                If Zatv(Brojka).Sifra_OE <> "" AndAlso
                         Zatv(Brojka).IznZaZatv <> 0 Then

                    Dim StavkiDok(7) As String
                    Dim Znak As String
                    Dim brojdok As String
                    Dim brojNal As String

                    Znak = "+"
                    IzradenaVrednost = Brojka

                    ' Builds "ext   (composed number)". The Trim below removes the leading spaces,
                    ' so an empty external number leaves just "(…)".
                    brojdok = Zatv(IzradenaVrednost).EkstBrDok + "   " + "(" + _
                         UnvFormat.OeDokBroj(Zatv(IzradenaVrednost).Sifra_OE, Zatv(IzradenaVrednost).Sifra_Dok, Zatv(IzradenaVrednost).Broj_Dok.ToString) + _
                         ")"
                    brojNal = UnvFormat.TipnalBrojnal(Zatv(IzradenaVrednost).Sifra_Nal.ToString, Zatv(IzradenaVrednost).Broj_Nal.ToString)
                    StavkiDok(0) = Znak
                    StavkiDok(1) = brojdok.Trim

                    StavkiDok(2) = Format(Zatv(Brojka).Datum, "dd/MM/yy").ToString
                    ' The due date is Datum moved forward by Rok days. A Rok of 30 shows a date 30
                    ' days later.
                    StavkiDok(3) = Format(DateAdd(DateInterval.Day, CDbl(Zatv(Brojka).Rok), Zatv(Brojka).Datum), "dd/MM/yy").ToString
                    StavkiDok(4) = Zatv(Brojka).IznDok.ToString
                    StavkiDok(5) = Zatv(Brojka).IznZaZatv.ToString
                    ' The amount still open after this closing is NezatvIzn minus IznZaZatv. For
                    ' example, 500 − 200 shows 300.
                    StavkiDok(6) = (Zatv(Brojka).NezatvIzn - Zatv(Brojka).IznZaZatv).ToString
                    StavkiDok(7) = brojNal

                    .DodajRedica(StavkiDok)
                End If
            Next

            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    ''' <summary>
    ''' On a row change the editing boxes already hold that row's values, including the hidden key
    ''' and paid columns. These values recompute the open amount and reload the lower grid. Ledger
    ''' mode is skipped because its rows have empty keys.
    ''' </summary>
    Private Sub lstStavDok_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavDok.VoNovaRedica
        Dim PlatenoVoDok As Decimal
        If Not rbGlk.Checked Then

            PlatenoVoDok = (Konv.ObjVoDec(txtDolzi.Text) + Konv.ObjVoDec(txtPobaruva.Text)) - Konv.ObjVoDec(txtPlateno.Text)

            Call Dodeli(txtSifOE.Text, txtSifDok.Text, txtBrDok.Text, PlatenoVoDok)
        End If
    End Sub

    ''' <summary>
    ''' Leaves both grids with only their empty row and clears the open amount. The search criteria
    ''' are kept.
    ''' </summary>
    Private Sub BlanPolinja()

        lstStavDok.BrisiListaImaPrazenRed()
        lstStavki.BrisiListaImaPrazenRed()
        lblNeZatvIzn.Text = ""
    End Sub

    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)

        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        
        bGridAktiven = True
    End Sub

    Protected Overrides Function DefMeniLevo() As String()

        Return {"", "a-matdok", "a-findok", "a-kartkup", "a-kartdob"}

    End Function

	Private Sub cmdPrik_Click(sender As Object, e As EventArgs) Handles cmdPrik.Click
		IzvrsiPrikaz()
    End Sub

    ''' <summary>
    ''' Clears the results and all six criteria. The selected radio button is not changed.
    ''' </summary>
    Private Sub cmdRefresh_Click(sender As Object, e As EventArgs) Handles cmdRefresh.Click
        BlanPolinja()
		txtExtBr.Text = ""
		txtDelExtBr.Text = ""
		txtIznos_Od.Text = ""
		txtIznos_Do.Text = ""
		txtBIntBr.Text = ""
		txtIspratnica.Text = ""
    End Sub

    Private Sub PostaviLabeli()
        If rbGlk.Checked Then
            lblExtBr.Text = resTek.GetStrRob("m-opis")
            lblDelExtBr.Text = resTek.GetStrRob("m-delopis")
            lblIntBr.Text = resTek.GetStrRob("m-brdok-glk")
        Else
            lblExtBr.Text = resTek.GetStrRob("m-extbrdok")
            lblDelExtBr.Text = resTek.GetStrRob("m-delbr")
            lblIntBr.Text = resTek.GetStrRob("m-intbr")
        End If
    End Sub
    Private Sub rbMat_CheckedChanged(sender As Object, e As EventArgs) Handles rbMat.CheckedChanged
        PostaviLabeli()
    End Sub
    Private Sub rbFin_CheckedChanged(sender As Object, e As EventArgs) Handles rbFin.CheckedChanged
        PostaviLabeli()
    End Sub
    Private Sub rbGlk_CheckedChanged(sender As Object, e As EventArgs) Handles rbGlk.CheckedChanged
        PostaviLabeli()
    End Sub

    ''' <summary>
    ''' Unlike PrikDok, this path does not check that the third box is numeric. It turns a lone "0"
    ''' into no filter, trims the two description texts, and sends no dispatch-note criterion.
    ''' </summary>
    Private Sub PrikDokGLK()
        Dim cm As New SqlCommand
        Dim dr As SqlDataReader

        If txtIznos_Od.Text <> "" And txtIznos_Do.Text = "" Then txtIznos_Do.Text = txtIznos_Od.Text

        If txtBIntBr.Text.Trim = "0" Then txtBIntBr.Text = ""

        With cm
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BarajDok_GLK"
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Opis", IIf(txtExtBr.Text = "", DBNull.Value, txtExtBr.Text.Trim)))
            .Parameters.Add(New SqlParameter("@DelOpis", IIf(txtDelExtBr.Text = "", DBNull.Value, txtDelExtBr.Text.Trim)))
            .Parameters.Add(New SqlParameter("@DelOpis2", IIf(txtBIntBr.Text = "", DBNull.Value, txtBIntBr.Text)))
            .Parameters.Add(New SqlParameter("@Iznos_Od", IIf(txtIznos_Od.Text = "", DBNull.Value, Konv.TxtVoDec(txtIznos_Od.Text))))
            .Parameters.Add(New SqlParameter("@Iznos_Do", IIf(txtIznos_Do.Text = "", DBNull.Value, Konv.TxtVoDec(txtIznos_Do.Text))))

            dr = .ExecuteReader()
        End With


        With lstStavDok
            .PocniCrtanje()
            .BrisiLista()

            While dr.Read

                ' Ledger columns reuse the document grid: Opis2 goes in intbr, Opis in extbr, the
                ' order date in datum, a blank in komint, "Sifra_Nal/Broj_Nal" in nalog and the
                ' analytic account in konto.
                Dim StavkiDok(11) As String

                StavkiDok(0) = Konv.ObjVoStr(dr("Opis2"))
                StavkiDok(1) = Konv.ObjVoStr(dr("Opis"))
                StavkiDok(2) = Format(Convert.ToDateTime(dr("Datum_Nal")), "dd/MM/yy")
                StavkiDok(3) = Convert.ToString(dr("Dolzi"))
                StavkiDok(4) = Convert.ToString(dr("Pobaruva"))
                StavkiDok(5) = " "
                StavkiDok(6) = Convert.ToString(dr("Sifra_Nal")) + "/" + Convert.ToString(dr("Broj_Nal"))
                StavkiDok(7) = Convert.ToString(dr("Kto_Anal"))
                ' The hidden key and paid columns stay empty, so no closing items can be loaded
                ' for a ledger row.
                StavkiDok(8) = ""
                StavkiDok(9) = ""
                StavkiDok(10) = ""
                StavkiDok(11) = ""

                .DodajRedica(StavkiDok)

            End While

            dr.Close()
            dr = Nothing
            ' Dodeli is not called here, so the lower grid stays as BlanPolinja left it.
            .DodajRedica()

            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()

        End With

        Me.ActiveControl = txtExtBr

    End Sub

End Class
