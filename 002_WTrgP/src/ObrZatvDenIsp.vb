''' <summary>
''' A form that loads documents from the stored procedure sp_Pregl_Dokr_Prev into an editable grid
''' and moves the selected ones to a new document date. DrugoLoad fills the fixed filters from
''' parameters: the group org unit, up to four document type codes, and a one-day window ending on
''' the server date. It then starts a one-shot timer, so the first load runs after the form is
''' shown. Raspredelba (from the button, F4 or the timer) wraps ZemiFakturi, which validates dates
''' and refills the grid. IzvrsiObrabotka walks the grid, calls BazaDokr.PostaviDatum for each
''' eligible row and reloads.
''' </summary>
Public Class ObrZatvDenIsp
    Inherits WTrgP.ObrOpst

    ''' <summary>
    ''' Passes an empty first argument and the caller's option code to the base form, then builds
    ''' the designer controls.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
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
    ''' True while focus is in a grid-panel text box and false while it is in the header block;
    ''' MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    ''' <summary>
    ''' Read once when the form instance is created; DrugoLoad shows it in the locked org unit
    ''' field.
    ''' </summary>
    Private DefGrOrg As String = TekParam.ZemiStr("dokrzb_defgrorg")

    ''' <summary>
    ''' Bounds set in DrugoLoad: bDatumDo is the server date and bDatumOd is three days earlier;
    ''' ProveriDatumi measures every date field against them.
    ''' </summary>
    Private bDatumOd As Date
    Private bDatumDo As Date

    ''' <summary>
    ''' Handed to txtIznos.PostaviFormat and later used to format each amount placed in the grid.
    ''' </summary>
    Private bIznosFormat As String


    ''' <summary>
    ''' Wait message shown during each reload; created in DrugoLoad, so Raspredelba must not run
    ''' before load.
    ''' </summary>
    Protected PorakaCekajPredl As JaviPor


    ''' <summary>
    ''' F4 reloads the grid from anywhere on the form, and the key is then marked handled.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F4 Then
            Raspredelba()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Builds the header block (org unit, four document type pairs, date range, load button, target
    ''' date) and then the grid panel below it.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        lblMarkiraniOpis.Text = resTek.GetString("m-dod-dane")
        DodPoleOpis("p-gr_orged", 6, lblSifGOe, txtSifGOe, lblImeGOrg, 30)
        DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 30)
        DodPoleDesnoOpis("prazen", 3, lblSifDok2, txtSifDok2, lblImeDok2, 30)
        DodPoleOpis("m-SifDok", 3, lblSifDok3, txtSifDok3, lblImeDok3, 30)
        DodPoleDesnoOpis("prazen", 3, lblSifDok4, txtSifDok4, lblImeDok4, 30)
        DodPole("dok-od-datum", 8, lblDatumPrev, txtDatumPrev)
        DodPoleDesnoTxt(1, 8, lblDatumPrev, txtDatumPrevDo)


        ' Button that triggers a reload; its caption advertises the F4 shortcut handled in
        ' Me_KeyDown.
        DodPole("prazen", 15, lblRaspr, cmdRaspr)
        cmdRaspr.Text = resTek.GetStrRob("p-prik") + " (F4)"

        ' Target date for the move; ProveriDatumi accepts only the server date through three days
        ' after it.
        DodPole("prenesi-na-datum", 8, lblPrenesiNaDatum, txtPrenesiNaDatum)

        ZavrsiGroup(724)

        NovBezGroup()

        Dim tmpFontOst As New Font(TekProm.fontTek, 10)
        Dim tmpFontKol As New Font(TekProm.fontTekNum, 10)
        Dim FontNum As New Font(TekProm.fontTekNum, 10)
        Dim FontNum9 As New Font(TekProm.fontTekNum, 9)

        pnlStavki.Location = New Point(5, 217)
        pnlStavki.Size = New Size(830, 305)

        txtSifPrev.Font = tmpFontKol
        txtOeDokBroj.Font = tmpFontKol
        txtDatum.Font = tmpFontKol
        txtPlus.Font = tmpFontKol
        txtIznos.Font = tmpFontKol

        ' Grid columns are added in the exact order that ZemiFakturi fills the 17-element row
        ' array, so adding, removing or reordering a column must be mirrored there.
        MojList = New NasLstEd("MojListZbPrev", 2, 5, 820, 260, Nothing, True, FontNum, tmpFontOst)
        With MojList
            MojList.TabIndex = 0
            MojList.MozeBrisenjeRed = True
            MojList.PocniCrtanje()
            MojList.SpecFontKoloni = True
            .DodajKolona("plus", "", txtPlus, 20, False)
            .DodajKolona("sifprev", resTek.GetStrRob("prevoznik"), txtSifPrev, 60, True)
            ' Zero-width columns are hidden but still hold per-row values (original code, customer
            ' keys, document keys, id, order number) that IzvrsiObrabotka reads back by column
            ' name.
            .DodajKolona("besesifprev", "", txtSifPrevStar, 0, True)
            .DodajKolona("imeprev", resTek.GetStrRob("m-imeprev"), txtImePrev, 120, True)

            MojList.DodajKolona("oedokbroj", resTek.GetStrRob("p-faktura"), txtOeDokBroj, 100, True)
            MojList.DodajKolona("datum", resTek.GetStrRob("datum"), txtDatum, 100, True)
            MojList.DodajKolona("iznos", resTek.GetStrRob("m-iznos"), txtIznos, 100, True)
            MojList.DodajKolona("sifkup", "", txtSifKup, 0, True)
            MojList.DodajKolona("sifobj", "", txtSifObj, 0, True)
            MojList.DodajKolona("imekup", resTek.GetStrRob("m-komint"), txtImeKup, 160, True)
            MojList.DodajKolona("imegrad", resTek.GetStrRob("p-grad"), txtImeGrad, 110, True)
            MojList.DodajKolona("patnik", resTek.GetStrRob("p-komerc"), txtPatnik, 30, True)
            MojList.DodajKolona("sifoe", "", txtOe, 0, True)
            MojList.DodajKolona("sifdok", "", txtDok, 0, True)
            MojList.DodajKolona("brdok", "", txtBroj, 0, True)
            MojList.DodajKolona("dokrid", "", txtDokrID, 0, True)
            MojList.DodajKolona("brnal", "", txtBrojNal, 0, True)
            ' Adds one empty row so the grid has an editable line before any data is loaded.
            MojList.DodajRedica()
            MojList.ZavrsiCrtanje()

            ' OdiVoNovRed is called by the grid on each move to another row.
            MojList.PostaviCallBackRutini(AddressOf OdiVoNovRed)
        End With

        ' The editor text boxes must sit in pnlStavki next to the grid, because DodajHandleri
        ' attaches the grid-focus handler only to controls inside this panel.
        pnlStavki.Controls.AddRange(New Control() {MojList, txtPlus, txtSifPrev, txtImePrev, txtOeDokBroj, txtDatum, txtDatum.DatumBox, _
                                                    txtIznos, txtImeKup, txtImeGrad, txtOe, txtDok, txtBroj, _
                                                    txtDokrID, txtBrojNal})
        Me.Controls.AddRange(New Control() {pnlStavki})

        ZavrsiNovBezGroup()

        DodajHandleri()


        MojList.Pocni()

        ' The marker column takes one character; txtPlus_KeyPress swallows the marker keys and
        ' advances a row.
        txtPlus.MaxLength = 1
        PostaviNumParam()

    End Sub

    ''' <summary>
    ''' Puts focus on the target date field; called after load, after a button reload and before
    ''' processing.
    ''' </summary>
    Private Sub DefKontrola()
        Me.ActiveControl = txtPrenesiNaDatum
    End Sub


    ''' <summary>
    ''' Sets the fixed filters and date bounds, prepares the wait message, widens the form and
    ''' schedules the first load.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()


        txtSifGOe.Text = DefGrOrg
        txtSifGOe.Enabled = False

        Dim ListaMarkiraniTDok() As String
        ' Comma-separated list of document type codes; for example "10,,20" yields "10", "" and
        ' "20", and the empty entry is skipped.
        Dim MarkiraniTDok As String = TekParam.ZemiStr("mark_prev_tipd")

        ListaMarkiraniTDok = MarkiraniTDok.Split(","c)

        If Not (ListaMarkiraniTDok Is Nothing) Then
            Dim TDokSif As String
            Dim i As Integer
            ' Each nonempty code goes into the first empty type field in order; once the first
            ' three are filled, every further code overwrites the fourth field, so the last code
            ' wins there.
            For i = 0 To ListaMarkiraniTDok.Length - 1
                TDokSif = ListaMarkiraniTDok(i)
                If TDokSif <> "" Then
                    If txtSifDok.Text = "" Then
                        txtSifDok.Text = TDokSif
                    ElseIf txtSifDok2.Text = "" Then
                        txtSifDok2.Text = TDokSif
                    ElseIf txtSifDok3.Text = "" Then
                        txtSifDok3.Text = TDokSif
                    Else
                        txtSifDok4.Text = TDokSif
                    End If
                End If
            Next
        End If

        ' The first three type fields are locked so the loaded codes stay as read from parameters.
        txtSifDok.Enabled = False
        txtSifDok2.Enabled = False
        txtSifDok3.Enabled = False

        bDatumDo = DatVre.DatumNaServerot(True)
        ' Lower bound for the range checks, three days before the server date.
        bDatumOd = bDatumDo.AddDays(-3)

        txtDatumPrevDo.Value = bDatumDo
        ' The shown range is yesterday to today, for example the 9th to the 10th when the server
        ' date is the 10th; both ends lie inside bDatumOd..bDatumDo.
        txtDatumPrev.Value = bDatumDo.AddDays(-1)
        txtDatumPrev.Enabled = False
        txtDatumPrevDo.Enabled = False

        PorakaCekajPredl = New JaviPor(JaviPor.OpasNivo.Opasno, Me, JaviPor.JaviDodOpc.Nisto)
        ForsirajNajlevo()
        pnlStavki.BackColor = pnlLev.BackColor
        ' Makes room for the 830-pixel grid panel placed by NacrtajEkran.
        Width += 380

        TekstPoraki.Visible = False

        DefKontrola()

        ' One-shot timer: bTimer_Tick disables it before loading, so the first load runs once,
        ' about 200 ms after the form is ready.
        bTimer = New System.Windows.Forms.Timer
        bTimer.Interval = 200
        bTimer.Enabled = True
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

#Region " Handleri "

    ''' <summary>
    ''' Header controls clear the grid flag on entry and grid-panel text boxes set it, giving
    ''' MozePreviewNavig the current focus area.
    ''' </summary>
    Private Sub DodajHandleri()
        DodajHandleriBlok(grboxOsn)

        Dim kontr As Control

        ' Only OpstTextBox controls in the panel are hooked; the grid control itself gets no
        ' handler.
        For Each kontr In pnlStavki.Controls
            If TypeOf kontr Is OpstTextBox Then
                AddHandler kontr.Enter, AddressOf Me.Pole_Enter1
            End If
        Next

    End Sub

    ''' <summary>
    ''' Hooks text boxes, date boxes and buttons directly inside the given container, not in nested
    ''' containers.
    ''' </summary>
    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)
        Dim kontr As Control

        For Each kontr In MojBlok.Controls
            If TypeOf kontr Is OpstTextBox OrElse _
              TypeOf kontr Is DatumTextBox OrElse _
              TypeOf kontr Is Button Then
                AddHandler kontr.Enter, AddressOf Me.Pole_Enter
            End If
        Next
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Preview navigation is refused while the grid editors have focus, so record keys go to the
    ''' grid instead.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        End If
        Return True
    End Function

#End Region

    Private Sub PostaviNumParam()
        txtIznos.PostaviFormat(2, 2, 1000000000, bIznosFormat)
    End Sub

    ''' <summary>
    ''' Grid callback for a row change: recolours with 0 and always allows the move.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim Plus As Integer = 0
        MojList.PostaviBoja(Plus)

        Return True
    End Function


    ''' <summary>
    ''' Checks both ends of the shown range against bDatumOd..bDatumDo and the target date against
    ''' the server date through three days later; the first failure shows a message and returns
    ''' False.
    ''' </summary>
    Private Function ProveriDatumi() As Boolean
        If Not Prov1Datum(txtDatumPrev.Value, bDatumOd, bDatumDo) Then
            MsgBox("Nedozvolen opseg -- " + resTek.GetStrRob("dok-od-datum"))
            Return False
        End If
        If Not Prov1Datum(txtDatumPrevDo.Value, bDatumOd, bDatumDo) Then
            MsgBox("Nedozvolen opseg -- " + resTek.GetStrRob("dok-od-datum"))
            Return False
        End If
        ' Example: with server date the 10th, a target of the 10th through the 13th passes and the
        ' 14th fails.
        If Not Prov1Datum(txtPrenesiNaDatum.Value, bDatumDo, bDatumDo.AddDays(3)) Then
            MsgBox("Nedozvolen opseg -- " + resTek.GetStrRob("prenesi-na-datum"))
            Return False
        End If


        Return True
    End Function

    ''' <summary>
    ''' Inclusive check: both bounds are accepted, so a date equal to either bound returns True.
    ''' </summary>
    Private Function Prov1Datum(ByVal wDatProv As Date, ByVal wPocDat As Date, ByVal wKrDat As Date) As Boolean
        If wDatProv >= wPocDat AndAlso wDatProv <= wKrDat Then
            Return True
        Else
            Return False
        End If
    End Function

#Region " Raspredelba "

    Private Sub cmdRaspr_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRaspr.Click
        Raspredelba()
        DefKontrola()
    End Sub

    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        ' Disabled before loading so the tick never repeats.
        bTimer.Enabled = False
        Raspredelba()
    End Sub

    Private Sub Raspredelba()
        PorakaCekajPredl.Javi()
        ' Lets the wait message paint before the blocking database call.
        Application.DoEvents()

        ZemiFakturi()

        PorakaCekajPredl.Brisi()
    End Sub

    ''' <summary>
    ''' Validates inputs, runs the stored procedure and replaces the grid contents with its rows; on
    ''' any failure the message exits and leaves the grid as it was.
    ''' </summary>
    Private Sub ZemiFakturi()
        If Not ProveriDatumi() Then
            Exit Sub
        End If

        Dim rdr As SqlClient.SqlDataReader
        Dim sqlcmd As SqlClient.SqlCommand = New SqlClient.SqlCommand

        Dim MojSql As String = "sp_Pregl_Dokr_Prev"
        Dim Plus As String = "N"

        If txtSifGOe.Text = "" Then
            Msg.Por("VnGOrgEd")
            Exit Sub
        End If

        Dim tab() As String
        ' Four slots, one per type field, passed to ObrZbMarkPrev.DodajTipd together with the
        ' counter ukrec, which starts at -1.
        Dim tabsifraTDBaznaPreb(3) As String
        Dim ukrec As Integer = -1


        tabsifraTDBaznaPreb(0) = ""
        tabsifraTDBaznaPreb(1) = ""
        tabsifraTDBaznaPreb(2) = ""
        tabsifraTDBaznaPreb(3) = ""

        tab = tabsifraTDBaznaPreb

        ObrZbMarkPrev.DodajTipd(txtSifDok.Text, tab, ukrec)
        ObrZbMarkPrev.DodajTipd(txtSifDok2.Text, tab, ukrec)
        ObrZbMarkPrev.DodajTipd(txtSifDok3.Text, tab, ukrec)
        ObrZbMarkPrev.DodajTipd(txtSifDok4.Text, tab, ukrec)

        ' An empty first slot after the four calls means no usable type code; the load stops
        ' before the database is queried.
        If tab(0) = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If

        Dim IznosPrev As Decimal
        Dim DatumDok As Date
        Dim SifraOe, SifradDok, BrojDok As String
        Dim OeDokBroj As String
        Dim redica() As String
        Dim DokrId, BrojNal As Integer
        Dim SifraKup, ImeKup, ImeGrad As String
        Dim SifraObj, ImeObj As String
        Dim SifPatnik, SifraPrev, ImePrev As String

        Try

            With sqlcmd
                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()

                .CommandText = MojSql

                ' The org unit parameter is sent as null; the filter goes through @KoiOe, taken
                ' from the group org unit field.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOe", txtSifGOe.Text))

                ' Each type slot is converted to an integer, and zero or below (including an empty
                ' slot) is sent as null.
                If Konv.TxtVoInt(tab(0)) <= 0 Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Konv.TxtVoInt(tab(0))))
                End If
                If Konv.TxtVoInt(tab(1)) <= 0 Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok2", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok2", Konv.TxtVoInt(tab(1))))
                End If
                If Konv.TxtVoInt(tab(2)) <= 0 Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok3", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok3", Konv.TxtVoInt(tab(2))))
                End If
                If Konv.TxtVoInt(tab(3)) <= 0 Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok4", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok4", Konv.TxtVoInt(tab(3))))
                End If

                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", txtDatumPrev.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", txtDatumPrevDo.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@BezPrevoznik", "D"))

                rdr = .ExecuteReader
            End With

            ' The grid is cleared only after ExecuteReader succeeds, so a failing query keeps the
            ' previous rows.
            MojList.PocniCrtanje()
            MojList.BrisiLista()

            Do While rdr.Read
                IznosPrev = Konv.ObjVoDec(rdr.Item("Toc200"))

                DatumDok = Konv.ObjVoDate(rdr.Item("Datum_Dok"))
                SifraOe = Konv.ObjVoStr(rdr.Item("Sifra_oe"))
                SifradDok = Konv.ObjVoStr(rdr.Item("Sifra_Dok"))
                BrojDok = Konv.ObjVoStr(rdr.Item("Broj_Dok"))
                OeDokBroj = UnvFormat.OeDokBroj(SifraOe, SifradDok, BrojDok)

                DokrId = Konv.ObjVoInt(rdr.Item("DokrId"))
                BrojNal = Konv.ObjVoInt(rdr.Item("Broj_Nal"))

                SifraKup = Konv.ObjVoStr(rdr.Item("Sifra_Kup"))
                SifraObj = Konv.ObjVoStr(rdr.Item("Sifra_Obj"))

                ImeKup = Konv.ObjVoStr(rdr.Item("ImeKup"))
                ImeObj = Konv.ObjVoStr(rdr.Item("ImeObj"))
                ' Joins customer and object names and trims; for example "Kup " and "" give "Kup",
                ' not "Kup ".
                ImeKup = (ImeKup.Trim + " " + ImeObj).Trim

                ImeGrad = Konv.ObjVoStr(rdr.Item("ImeGrad"))
                SifPatnik = Konv.ObjVoStr(rdr.Item("Sifra_Pat"))

                SifraPrev = Konv.ObjVoStr(rdr.Item("Sifra_Prev"))
                ImePrev = Konv.ObjVoStr(rdr.Item("ImePrev"))

                ' Indexes 0 to 16 give 17 values, one per grid column in NacrtajEkran order.
                ReDim redica(16)

                redica(0) = "+"
                redica(1) = SifraPrev
                ' The code is written twice: once into the visible column and once into the hidden
                ' column besesifprev.
                redica(2) = SifraPrev
                redica(3) = ImePrev
                redica(4) = OeDokBroj
                ' Dates are shown as day/month/year text.
                redica(5) = Format(DatumDok, "dd/MM/yyyy").ToString
                redica(6) = IznosPrev.ToString(bIznosFormat)
                redica(7) = SifraKup
                redica(8) = SifraObj
                redica(9) = ImeKup
                redica(10) = ImeGrad
                redica(11) = SifPatnik
                redica(12) = SifraOe
                redica(13) = SifradDok
                redica(14) = BrojDok
                redica(15) = DokrId.ToString
                redica(16) = BrojNal.ToString

                MojList.DodajRedica(redica)
            Loop
            rdr.Close()

            ' Appends an empty row after the data and finishes drawing without moving focus into
            ' the grid.
            MojList.DodajRedica()
            MojList.ZavrsiCrtanjeBezFokus()
            MojList.PocniBezFokus()
        Catch ex As Exception
            ' The reader may be unassigned if the command failed before ExecuteReader; the inner
            ' Try swallows any error from closing it so the outer message still appears.
            Try
                rdr.Close()
            Catch
            End Try

            MessageBox.Show(ex.Message)
        End Try

    End Sub

#End Region

#Region " Azuriranje "


    ''' <summary>
    ''' In the marker column "+", ".", space and "-" are consumed rather than typed, and each moves
    ''' to the next row.
    ''' </summary>
    Private Sub txtPlus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPlus.KeyPress
        Dim KoeKope As String
        KoeKope = e.KeyChar
        If KoeKope = "+" Or KoeKope = "." Or KoeKope = " " Then
            e.Handled = True
            MojList.OdiVoNarednaRedica()
        ElseIf KoeKope = "-" Then
            e.Handled = True
            MojList.OdiVoNarednaRedica()
        End If
    End Sub

    ''' <summary>
    ''' Left menu entries; the Telnevex special-mask setting selects a shorter list.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim MeniLevo() As String

        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
            MeniLevo = New String() {"a-zb-mark-prev", _
                                        "a-pregl-obicdokr", "a-zatv-den-isp"}
        Else
            MeniLevo = New String() {"a-zb-mark-prev", _
                                        "a-zb-prev-form", "-", _
                                        "a-pregl-zbdok", "a-pregl-obicdokr", "a-KontrZbDok", _
                                        "a-zatv-den-isp", "-", _
                                        "a-otvzbfra"}
        End If


        Return MeniLevo
    End Function

    ''' <summary>
    ''' For each grid row with a document id above zero, either reports it as already posted or
    ''' moves its date to the target date; the grid is then reloaded from the database.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim i As Integer
        Dim Doku As Integer
        Dim BasnSifPrev As String
        Dim SifPrev As String

        ' Focus is moved to the target date field first, so a value being edited in the grid is
        ' left before rows are read.
        DefKontrola()

        If Not ProveriDatumi() Then
            Exit Sub
        End If

        Dim BroRedica As Integer

        BroRedica = MojList.BrojNaRedici

        ' Rows are read with indexes 1 through BrojNaRedici.
        For i = 1 To BroRedica
            BasnSifPrev = MojList.Pole("besesifprev", i)
            SifPrev = MojList.Pole("sifprev", i)
            Doku = Konv.TxtVoInt(MojList.Pole("dokrid", i))

            ' Rows without a positive id, such as the trailing empty row, are skipped.
            If Doku > 0 Then
                Dim SifOe, SifDok, BrDok As String
                Dim BrNal As Integer
                Dim JasBrDok As String
                Dim Ok As Boolean

                SifOe = Konv.ObjVoStr(MojList.Pole("sifoe", i))

                SifDok = Konv.ObjVoStr(MojList.Pole("sifdok", i))
                BrDok = Konv.ObjVoStr(MojList.Pole("brdok", i))
                BrNal = Konv.TxtVoInt(MojList.Pole("brnal", i))

                ' A positive order number means the document is already posted; it is reported by
                ' its composed number and its date is left unchanged.
                If BrNal > 0 Then
                    JasBrDok = UnvFormat.OeDokBroj(SifOe, SifDok, BrDok)
                    MsgBox(JasBrDok + " e veke auriran i nema da bide prenesen")

                Else
                    ' The result is stored in Ok; a failed move produces no message here, and the
                    ' row keeps going with the next one.
                    Ok = BazaDokr.PostaviDatum(SifOe, SifDok, BrDok, txtPrenesiNaDatum.Value)
                End If

            End If
        Next

        ' Reloading shows the documents as they now stand in the database for the unchanged date
        ' range.
        Raspredelba()

    End Sub


#End Region
End Class
