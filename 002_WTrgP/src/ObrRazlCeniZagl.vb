' Links item rows that carry a start and end price to header documents for one org unit and one
' date. Validating the org unit or the date calls PopolniZaglavie, which loads the headers into
' the small upper grid through sp_PodigniRazlCeniZagl and then always calls Predlozi, which loads
' the items into the lower grid through sp_IzvRazlCeni. The user marks one header with "+" and
' then marks item rows, which copies that header's Broj_Razl and trade-book number into them and
' sets the hidden imaprom column to "D". cmdDodZagl can create a new header first. IzvrsiObrabotka
' writes the header trade-book numbers and then the flagged items, and clears both grids only if
' no call failed. Two focus flags, set by Enter handlers, decide MozePreviewNavig and where F6
' sends focus.
Imports System.Data.SqlClient

Public Class ObrRazlCeniZagl

    ''' <summary>
    ''' True while an editor inside the item panel has focus; Pole_Enter1 sets it and the other two
    ''' Enter handlers clear it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' True while the header grid's plus or trade-book editor has focus. Each Enter handler sets
    ''' both flags, so at most one of the two is True at a time.
    ''' </summary>
    Private bGridAktiven1 As Boolean = False
    ''' <summary>
    ''' Shared by txtOrgEd and txtSifArt; NacrtajEkran sets this form as its container.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Dim grboxOsn As New GroupBox
    Private WithEvents cmdPredlozi As New System.Windows.Forms.Button
    Private WithEvents cmdDodZagl As New System.Windows.Forms.Button
    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv)
    Dim lblPrazno As New Label
    Dim lblDatum As New Label
    Public WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblSifPodgr As New Label
    Dim lblImePodgr As New Label
    ''' <summary>
    ''' An empty subgroup means Predlozi sends DBNull, so items are not filtered by subgroup.
    ''' </summary>
    Private WithEvents txtSifPodgr As New TugaSifra("Podgrupi", 6, lblImePodgr, Nothing)
    Dim pnlStavki As New Panel
    Private WithEvents txtPlus As New OpstTextBox
    Private WithEvents txtBrojRazl As New OpstTextBox
    Private WithEvents txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, GreskaProv)
    Private WithEvents txtBrTrKng As New OpstTextBox
    Private WithEvents txtKolic As New NumTextBox
    Private WithEvents txtPocCena As New OpstTextBox
    Private WithEvents txtNovaCena As New NumTextBox
    Private WithEvents txtRDokID As New OpstTextBox
    ''' <summary>
    ''' Editor for the zero-width imaprom column; "D" marks an item row that the save must send.
    ''' </summary>
    Private txtImaProm As New OpstTextBox
    Private txtSifRazl As New OpstTextBox
    Private WithEvents txtPlusZ As New OpstTextBox
    Private WithEvents txtBrTrKngZ As New OpstTextBox
    Private WithEvents txtBrojRazlZ As New OpstTextBox
    ''' <summary>
    ''' Item grid, placed inside pnlStavki.
    ''' </summary>
    Private WithEvents MojList As NasLstEd
    ''' <summary>
    ''' Header grid; the row holding "+" is the header that item marks copy from.
    ''' </summary>
    Private WithEvents MojListZ As NasLstEd

    Public Sub New(ByVal aktmoznost As String)
        MyBase.New("", aktmoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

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
    ''' <summary>
    ''' Builds the screen in this order: header group, header grid 7 px below the group, add-header
    ''' button, then the item grid in pnlStavki. Handlers are attached only after every control
    ''' exists.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim MyFont As Font
        Dim MyFont1 As Font
        Dim MyFont2 As Font

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("p-datum", 8, lblDatum, txtDatum)

        DodPoleDesnoBezLbl(10, cmdPredlozi, lblPrazno, 37)
        cmdPredlozi.Text = resTek.GetStrRob("cmd-predlozi") & " (F4)"
        With cmdPredlozi
            ' Moves the propose button 130 px to the right of the spot chosen by
            ' DodPoleDesnoBezLbl.
            .Left = .Left + 130
        End With
        cmdPredlozi.TabStop = False

        DodPoleOpis("promena-oe", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleDesnoOpis("Podgrupa", 6, lblSifPodgr, txtSifPodgr, lblImePodgr, 20)

        ZavrsiGroup(700)

        NovBezGroup()



        MyFont = New Font(TekProm.fontTek, 10)
        MyFont2 = New Font(TekProm.fontTekNum, 10)
        MyFont1 = New Font(TekProm.fontTekNum, 10)
        ' Top is computed from the group's final position, so the group must be finished before
        ' this line runs.
        MojListZ = New NasLstEd("zagl", 180, grboxOsn.Top + grboxOsn.Height + 7, 280, 120, Nothing, True, MyFont1, MyFont)

        MojListZ.MozeBrisenjeRed = False
        MojListZ.PocniCrtanje()

        MojListZ.SpecFontKoloni = True
        ' Each column is bound to its own editor box, and the key handlers read and write these
        ' boxes directly. The first argument is the key used by Pole and Stavi.
        MojListZ.DodajKolona("plus", "", txtPlusZ, 20, False, Nothing)
        MojListZ.DodajKolona("brojrazl", resTek.GetStrRob("broj-razl"), txtBrojRazlZ, 80, True, Nothing)
        MojListZ.DodajKolona("brojtrkng", resTek.GetStrRob("broj-trkng"), txtBrTrKngZ, 100, False, Nothing)

        ' Leaves one blank row for input.
        MojListZ.DodajRedica()

        MojListZ.ZavrsiCrtanje()
        MojListZ.PostaviCallBackRutini(AddressOf OdiVoNovRedZ)

        Me.Controls.AddRange(New Control() {MojListZ, txtPlusZ, txtBrojRazlZ, txtBrTrKngZ})


        ' Puts the button 20 px to the right of the header grid, aligned with its top.
        cmdDodZagl.Location = New Point(MojListZ.Left + MojListZ.Width + 20, MojListZ.Top)
        cmdDodZagl.Size = New Size(70, 60)
        cmdDodZagl.Text = resTek.GetStrRob("dod-nov-dok")
        cmdDodZagl.TabStop = False
        cmdDodZagl.BackColor = Color.LightPink
        cmdDodZagl.FlatStyle = FlatStyle.Popup
        cmdDodZagl.TextAlign = ContentAlignment.MiddleCenter

        Controls.Add(cmdDodZagl)

        pnlStavki.Location = New Point(5, 215)
        pnlStavki.Size = New Size(820, 275)

        MojList = New NasLstEd("MojListZbFakt", 2, 2, 815, 270, Nothing, True, MyFont1, MyFont)
        MojList.MozeBrisenjeRed = False
        MojList.PocniCrtanje()

        MojList.SpecFontKoloni = True
        MojList.DodajKolona("plus", "", txtPlus, 20, False, Nothing)
        MojList.DodajKolona("brojrazl", resTek.GetStrRob("broj-razl"), txtBrojRazl, 80, True, Nothing)
        MojList.DodajKolona("brojtrkng", resTek.GetStrRob("broj-trkng"), txtBrTrKng, 90, True, Nothing)
        MojList.DodajKolona("sifart", resTek.GetStrRob("p-sif_art"), txtSifArt, 80, True, Nothing)
        MojList.DodajKolona("imeart", resTek.GetStrRob("m-imeart"), txtImeArt, 230, True, Nothing)
        MojList.DodajKolona("kolic", resTek.GetStrRob("p-kolicina"), txtKolic, 80, True, Nothing)
        MojList.DodajKolona("tekcenaddv", resTek.GetStrRob("poc-cena"), txtPocCena, 60, True, Nothing)
        MojList.DodajKolona("novacena", resTek.GetStrRob("kraj-cena"), txtNovaCena, 60, True, Nothing)
        ' rdokid and imaprom have zero width, so they hold the row ID and the change flag without
        ' showing them.
        MojList.DodajKolona("rdokid", "", txtRDokID, 0, True, Nothing)
        MojList.DodajKolona("imaprom", "", txtImaProm, 0, True, Nothing)
        MojList.DodajKolona("sifrazl", "", txtSifRazl, 50, True, Nothing)


        MojList.DodajRedica()

        MojList.ZavrsiCrtanje()
        MojList.PostaviCallBackRutini(AddressOf OdiVoNovRed)

        ' The editors go into the panel, not the form, so DodajHandleri finds them by walking
        ' pnlStavki.Controls.
        pnlStavki.Controls.AddRange(New Control() {MojList, txtPlus, txtBrojRazl, txtBrTrKng, txtSifArt, txtImeArt, txtKolic, txtPocCena, txtNovaCena, txtRDokID, txtImaProm, txtSifRazl})

        Controls.AddRange(New Control() {pnlStavki})

        ZavrsiNovBezGroup()


        DodajHandleri()

        ' Item grid setup ends with Pocni, after the handlers are attached.
        MojList.Pocni()
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    Protected Overrides Sub DrugoLoad()

        ForsirajNajlevo()

        pnlStavki.BackColor = pnlLev.BackColor

        ' Widens the form by 380 px to fit the 820 px item panel.
        Me.Width = Me.Width + 380

        TekstPoraki.Visible = False

        ' Each plus column holds a single mark character.
        txtPlus.MaxLength = 1
        txtPlusZ.MaxLength = 1

        ' A non-blank Zemi.MojaOrgEd fixes the org unit and locks the box. BrisiEkran then keeps
        ' this value.
        If Zemi.MojaOrgEd.Trim <> "" Then
            txtOrgEd.Text = Zemi.MojaOrgEd.Trim
            txtOrgEd.Enabled = False

        End If
        Me.ActiveControl = txtDatum

    End Sub
    ''' <summary>
    ''' Handlers fall into three groups: header-group fields clear both flags, item-panel editors
    ''' set bGridAktiven, and the two header-grid editors set bGridAktiven1.
    ''' </summary>
    Private Sub DodajHandleri()

        DodajHandleriBlok(grboxOsn)

        For Each MyC As Control In pnlStavki.Controls
            ' Only controls that are OpstTextBox get the handler.
            If TypeOf (MyC) Is OpstTextBox Then AddHandler MyC.Enter, AddressOf Pole_Enter1
        Next

        DodajHandleriBlokZ()
    End Sub
    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)

        Dim MyC As Control

        For Each MyC In MojBlok.Controls
            If (TypeOf (MyC) Is OpstTextBox) OrElse (TypeOf (MyC) Is DatumTextBox) _
                    OrElse (TypeOf (MyC) Is System.Windows.Forms.Button) Then
                AddHandler MyC.Enter, AddressOf Pole_Enter

            End If
        Next
    End Sub
    Private Sub DodajHandleriBlokZ()
        ' txtBrojRazlZ gets no handler, so entering it leaves both flags as they were.
        AddHandler txtPlusZ.Enter, AddressOf Pole_Enter2
        AddHandler txtBrTrKngZ.Enter, AddressOf Pole_Enter2
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
        bGridAktiven1 = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
        bGridAktiven1 = False
    End Sub
    Private Sub Pole_Enter2(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
        bGridAktiven1 = True
    End Sub
    ''' <summary>
    ''' Returns False whenever either grid editor has focus.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True OrElse bGridAktiven1 = True Then
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Row-change callback for the item grid. It ignores OdRed, always passes 0 to PostaviBoja and
    ''' returns True.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim BrajacRedici As Integer
        BrajacRedici = 0

        MojList.PostaviBoja(BrajacRedici)

        Return True
    End Function
    ''' <summary>
    ''' Row-change callback for the header grid; it always returns True and does nothing else.
    ''' </summary>
    Private Function OdiVoNovRedZ(ByVal OdRed As Integer) As Boolean
        Return True
    End Function
    Private Sub cmdPredlozi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPredlozi.Click

        Predlozi()

    End Sub
    ''' <summary>
    ''' Replaces the item grid with the rows returned for the current org unit, date and optional
    ''' subgroup. On failure it shows the message, and focus still moves to the header plus editor
    ''' afterwards.
    ''' </summary>
    Private Sub Predlozi()
        Dim Rdr As SqlDataReader
        Dim Najava As New SqlCommand

        Try
            With Najava
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_IzvRazlCeni"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", txtOrgEd.Text))
                .Parameters.Add(New SqlParameter("@KoiOe", DBNull.Value))
                ' The same date is sent as both bounds, so the query covers a single day.
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatum.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatum.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Podred", "S"))
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
                ' An empty subgroup becomes DBNull. IIf evaluates both branches, so both values
                ' are built either way.
                .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Konv.ObjVoStr(txtSifPodgr.Text) = "", DBNull.Value, txtSifPodgr.Text)))
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
                ' The fixed codes go as one comma-separated string.
                .Parameters.Add(New SqlParameter("@Sifra_Razl", "902,903,904"))
                .Parameters.Add(New SqlParameter("@ZgolNam", DBNull.Value))
                .Parameters.Add(New SqlParameter("@SoDanok", "D"))
                .Parameters.Add(New SqlParameter("@SoStavki", "D"))
                .Parameters.Add(New SqlParameter("@Orig_Dok", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Orig_Broj_Od", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Orig_Broj_Do", DBNull.Value))
                .Parameters.Add(New SqlParameter("@SamoAkcProd", "N"))
                .Parameters.Add(New SqlParameter("@KoiArt", "S"))
                .Parameters.Add(New SqlParameter("@VratiKup", "N"))
                .Parameters.Add(New SqlParameter("@Sifra_Oper", DBNull.Value))
                Rdr = .ExecuteReader

            End With

            ' The grid is rebuilt from scratch, so any item marks already on screen are lost each
            ' time this runs.
            MojList.PocniCrtanje()
            MojList.BrisiLista()
            With Rdr
                While .Read
                    ' Values are in column order. The imaprom slot is "", so a freshly loaded row
                    ' is not saved until the user marks it with + or -.
                    MojList.DodajRedica(New String() {"", .Item("Broj_Razl").ToString, .Item("Broj_TrgKniga").ToString, .Item("Sifra_Art").ToString, .Item("ImeArt").ToString _
                                                , .Item("Kolic").ToString, Konv.ObjVoStr(.Item("PocetnaCena")), Konv.ObjVoStr(.Item("KrajnaCena")), Konv.ObjVoStr(.Item("RDokID")), _
                                                "", Konv.ObjVoStr(.Item("Sifra_Razl"))})

                End While
            End With
            Rdr.Close()
            Rdr = Nothing
            ' Adds the trailing blank row after the data rows.
            MojList.DodajRedica()
            MojList.ZavrsiCrtanjeBezFokus()
            MojList.PocniBezFokus()

        Catch ex As Exception
            ' Rdr stays Nothing when ExecuteReader itself fails, hence the check.
            If Rdr IsNot Nothing Then Rdr.Close()
            MsgBox(ex.Message)

        End Try
        Me.ActiveControl = txtPlusZ

    End Sub
    ''' <summary>
    ''' Runs two passes on one reused command, headers first and then items. Any exception stops at
    ''' that row, shows the message and leaves both grids as they are.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim BrajacGolemina As Integer
        Dim MyCom As SqlCommand

        Try
            MyCom = New SqlCommand
            With MyCom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure

                .CommandText = "sp_VnesBrVoRazlCeniZagl"
                ' Sends only header rows that have both a number and a trade-book number, so the
                ' blank trailing row and a new header without a trade-book number are skipped.
                For BrajacGolemina = 1 To MojListZ.BrojNaRedici
                    If MojListZ.Pole("brojrazl", BrajacGolemina) <> "" _
                                AndAlso MojListZ.Pole("brojtrkng", BrajacGolemina) <> "" Then
                        With .Parameters
                            ' Parameters are cleared on every row because the same command object
                            ' is reused.
                            .Clear()
                            .Add(New SqlParameter("@Sifra_OE", txtOrgEd.Text))
                            .Add(New SqlParameter("@Broj_Razl", MojListZ.Pole("brojrazl", BrajacGolemina)))
                            .Add(New SqlParameter("@Broj_TrgKniga", MojListZ.Pole("brojtrkng", BrajacGolemina)))
                        End With
                        .ExecuteNonQuery()
                    End If
                Next

                ' The item pass starts only after every header row has been sent.
                .CommandText = "sp_VnesBrVoRazlCeni"
                For BrajacGolemina = 1 To MojList.BrojNaRedici
                    ' Sends only rows changed by + or - (imaprom "D") that have a row ID. A row
                    ' cleared with - is sent with an empty Broj_Razl.
                    If MojList.Pole("imaprom", BrajacGolemina) = "D" _
                            AndAlso MojList.Pole("rdokid", BrajacGolemina) <> "" Then
                        With .Parameters
                            .Clear()
                            .Add(New SqlParameter("@RDokID", MojList.Pole("rdokid", BrajacGolemina)))
                            .Add(New SqlParameter("@Broj_Razl", MojList.Pole("brojrazl", BrajacGolemina)))
                        End With
                        .ExecuteNonQuery()
                    End If
                Next
            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try

        ' Runs after the Try block only when every call succeeded; otherwise both lists are kept.
        BrisiEkran()

    End Sub
    ''' <summary>
    ''' Empties both grids, leaving one blank row in each without giving them focus. The date and
    ''' subgroup are kept, and the org unit is cleared only when it did not come from
    ''' Zemi.MojaOrgEd.
    ''' </summary>
    Private Sub BrisiEkran()

        MojList.PocniCrtanje()
        MojList.BrisiLista()
        MojList.DodajRedica()
        MojList.ZavrsiCrtanjeBezFokus()
        MojList.PocniBezFokus()

        MojListZ.PocniCrtanje()
        MojListZ.BrisiLista()
        MojListZ.DodajRedica()
        MojListZ.ZavrsiCrtanjeBezFokus()
        MojListZ.PocniBezFokus()

        If Zemi.MojaOrgEd.Trim <> "" Then
        Else
            txtOrgEd.Text = ""
        End If

        Me.ActiveControl = txtDatum

    End Sub
    ''' <summary>
    ''' Cancel does the same reset as a successful save.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()

        BrisiEkran()

    End Sub
    ''' <summary>
    ''' Leaving a non-empty org unit reloads headers and items.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated


        If txtOrgEd.Text <> "" Then

            PopolniZaglavie()

        End If


    End Sub

    ''' <summary>
    ''' A date change reloads only when an org unit is already entered.
    ''' </summary>
    Private Sub txtDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum.Validated

        If txtOrgEd.Text <> "" Then

            PopolniZaglavie()

        End If

    End Sub
    ''' <summary>
    ''' Replaces the header grid with the headers for the org unit and date, then reloads the items
    ''' through Predlozi.
    ''' </summary>
    Private Sub PopolniZaglavie()
        If txtOrgEd.Text = "" Then Exit Sub

        Dim Rdr As SqlDataReader
        Dim Najava As New SqlCommand

        Try
            With Najava
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniRazlCeniZagl"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", txtOrgEd.Text))
                .Parameters.Add(New SqlParameter("@Datum_Dok", txtDatum.Value))

                Rdr = .ExecuteReader

            End With

            MojListZ.PocniCrtanje()
            MojListZ.BrisiLista()
            With Rdr
                While .Read
                    ' The plus slot is empty, so no header is marked after a reload.
                    MojListZ.DodajRedica(New String() {"", .Item("Broj_Razl").ToString, .Item("Broj_TrgKniga").ToString})
                End While
            End With
            Rdr.Close()
            Rdr = Nothing
            MojListZ.DodajRedica()
            MojListZ.ZavrsiCrtanjeBezFokus()
            MojListZ.Pocni()

        Catch ex As Exception
            If Rdr IsNot Nothing Then Rdr.Close()
            MsgBox(ex.Message)

        End Try

        ' This call sits outside the Try, so items reload even when the header load failed.
        Predlozi()

    End Sub


    ''' <summary>
    ''' Copies the marked header onto the current item row. For example, if header row 2 holds "+"
    ''' with number 15 and trade-book number 7, pressing "+" on an item row sets "+", "15", "7" and
    ''' imaprom "D", then moves to the next row.
    ''' </summary>
    Private Sub txtPlus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPlus.KeyPress
        Dim BrajacG As Integer
        Dim priklVal As String
        Dim Prikl1 As String = ""
        Dim Prikl2 As String = ""

        ' The first header row holding "+" is used.
        For BrajacG = 1 To MojListZ.BrojNaRedici Step 1
            If MojListZ.Pole("plus", BrajacG) = "+" Then
                Prikl1 = MojListZ.Pole("brojrazl", BrajacG)
                Prikl2 = MojListZ.Pole("brojtrkng", BrajacG)
                Exit For
            End If
        Next

        ' Checked before the key is read, so with no usable marked header any key gives the
        ' message and returns without setting Handled.
        If Prikl1 = "" OrElse Prikl2 = "" Then Msg.Por("odberi-br-dod") : Exit Sub

        priklVal = e.KeyChar()
        ' "+", "." and space all mark the row.
        If priklVal = "+" Or priklVal = "." Or priklVal = " " Then
            txtPlus.Text = "+"
            txtBrojRazl.Text = Prikl1
            txtBrTrKng.Text = Prikl2
            txtImaProm.Text = "D"
            e.Handled = True
            MojList.OdiVoNarednaRedica()

        ElseIf priklVal = "-" Then
            ' "-" unlinks the row but still sets "D", so the save sends it with empty numbers.
            txtPlus.Text = " "
            txtBrojRazl.Text = ""
            txtBrTrKng.Text = ""
            txtImaProm.Text = "D"
            e.Handled = True
            MojList.OdiVoNarednaRedica()

        End If

    End Sub

    ''' <summary>
    ''' Lets at most one header row carry "+". Marking is refused whenever another row already holds
    ''' "+", so another mark must be removed with "-" first.
    ''' </summary>
    Private Sub txtPlusZ_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPlusZ.KeyPress
        Dim priklVal As String

        priklVal = e.KeyChar()
        If priklVal = "+" Or priklVal = "." Or priklVal = " " Then
            Dim BrojPlusovi As Integer
            Dim BrojacG As Integer
            BrojPlusovi = 0
            ' Counts the "+" marks over all header rows.
            For BrojacG = 1 To MojListZ.BrojNaRedici Step 1
                If MojListZ.Pole("plus", BrojacG) = "+" Then
                    BrojPlusovi = BrojPlusovi + 1
                End If
            Next
            ' A row whose editor already shows "+" passes this check, so pressing "+" again on the
            ' marked row just moves on.
            If BrojPlusovi > 0 AndAlso txtPlusZ.Text <> "+" Then
                Msg.Por("ima-2-markred")
                txtPlusZ.Text = " "
                e.Handled = True
                Exit Sub
            Else
                txtPlusZ.Text = "+"
                e.Handled = True
                MojListZ.OdiVoNarednaRedica()
                Exit Sub
            End If

        ElseIf priklVal = "-" Then
            ' "-" removes the mark, which lets another header be marked.
            txtPlusZ.Text = " "
            e.Handled = True
            MojListZ.OdiVoNarednaRedica()
        End If
    End Sub

    ''' <summary>
    ''' Creates a new header for the org unit and date through sp_ZacuvajRazlCeniZagl, then adds it
    ''' as the marked row with the trade-book number still to be entered.
    ''' </summary>
    Private Sub cmdDodZagl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDodZagl.Click
        Dim BrojGolemina As Integer
        Dim MyCom As SqlCommand
        Dim NovReden As Integer
        Dim BrazlM As Integer
        Dim BrajacR As Integer

        If txtOrgEd.Text = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If

        ' Refuses while any header has a number but no trade-book number. For example, a header
        ' just added here and not yet completed blocks a second add.
        For BrojGolemina = 1 To MojListZ.BrojNaRedici
            If MojListZ.Pole("brojrazl", BrojGolemina) <> "" AndAlso MojListZ.Pole("brojtrkng", BrojGolemina) = "" Then
                Msg.Por("ima-nov-dok")
                Exit Sub
            End If
        Next

        Try
            MyCom = New SqlCommand
            With MyCom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure

                .CommandText = "sp_ZacuvajRazlCeniZagl"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", txtOrgEd.Text))
                .Parameters.Add(New SqlParameter("@Datum_Dok", txtDatum.Value))
                ' Integer output parameter, set to 0 before the call.
                .Parameters.Add(New SqlParameter("@Broj_Razl", SqlDbType.Int))
                .Parameters("@Broj_Razl").Direction = ParameterDirection.Output
                .Parameters("@Broj_Razl").Value = 0

                .ExecuteNonQuery()

            End With

            NovReden = Konv.ObjVoInt(MyCom.Parameters("@Broj_Razl").Value)

            ' Zero or less means no header number came back, and the screen stays unchanged.
            If NovReden > 0 Then
                BrazlM = 0
                ' Clears every mark and finds the last row that has a number. With rows 1 and 2
                ' numbered, BrazlM is 2, so the new values go to row 3.
                For BrajacR = 1 To MojListZ.BrojNaRedici Step 1
                    MojListZ.Stavi("plus", BrajacR, "")
                    If MojListZ.Pole("brojrazl", BrajacR) <> "" Then
                        BrazlM = BrajacR
                    End If
                Next
                MojListZ.OdiNaRedicaKolona(BrazlM + 1, "plus")
                ' The new row carries "+", so it becomes the header that item marks copy from.
                MojListZ.DodajRedica(New String() {"+", NovReden.ToString, ""})
                txtPlusZ.Text = "+"
                txtBrojRazlZ.Text = NovReden.ToString
                txtBrTrKngZ.Text = ""

                ' Focus goes to the trade-book editor. Until that is filled, the save skips this
                ' header and a further add is refused.
                Me.ActiveControl = txtBrTrKngZ

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' F6 moves focus from the item panel to the header plus editor, and from anywhere else to the
    ''' item plus editor.
    ''' </summary>
    Private Sub ObrRazlCeniZagl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Dim Prikl As Boolean = True

        If e.KeyCode = Keys.F6 Then
            If bGridAktiven = Prikl Then
                Me.ActiveControl = txtPlusZ
            Else
                Me.ActiveControl = txtPlus

            End If

        End If

    End Sub
End Class
