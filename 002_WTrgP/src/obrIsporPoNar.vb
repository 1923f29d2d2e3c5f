' Loads open order lines into a grid, lets the user enter an approved quantity for each, and turns
' the approved lines into delivery documents. ZemiPodatoci fills lstStavki from
' sp_DajNarackiZaIsporaka using the filter fields, and chooses each row's document type from its
' order type. Zero-width columns carry the order and document keys. When processing runs,
' NapraviDok groups rows with a positive approved quantity by customer, object, document unit and
' document type. It builds one BazaDokr per group through SmestiVoBazaDokr and SmestiStavki, saves
' it, records the realized quantity of each order line through sp_ZacuvRealizNar and, when copies
' are requested, prints it; rows marked N are recorded as not approved afterwards. The shared
' bGridAktiven flag tracks whether focus last entered the grid's quantity cell or a filter field.
Imports System.Data.SqlClient


Public Class ObrIsporPoNar
    Inherits ObrOpst

    ''' <summary>
    ''' Document type for each grid row. ZemiPodatoci overwrites it for every row read (60 for order
    ''' type 80, otherwise 40) and stores it in that row's Sifra_Dok column, so after a load it
    ''' holds the value from the last row.
    ''' </summary>
    Private wTDOS As String = "40"  'MORA SE PROMENI ZA DODATEN OE
    Private wTDRek As String = "44" 'MORA SE PROMENI ZA DODATEN OE
    Private wTDRep As String = "45" 'MORA SE PROMENI ZA DODATEN OE
    Private wDefSifNar As String = "89"

    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' True after focus enters the approved-quantity editor, False after it enters any hooked
    ''' filter field; MozePreviewNavig reports the opposite.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    Private grboxOsn As New GroupBox
    'polina za unos
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblPatnik As New Label
    Private lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private lblGrPat As New Label
    Private lblImeGrPat As New Label
    Private WithEvents txtGrPat As New TugaSifra("GrPat", 6, lblImeGrPat, True, Nothing)

    Private lblPrethOd As New Label
    Private lblPrethDo As New Label
    Private WithEvents txtPrethOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtPrethDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblLok As New Label
    Private WithEvents txtBrKopii As New OpstTextBox
    Private lblObjasn As New Label

    'objasnuvanja
    Private lblSifNar As New Label
    Private lblImeNar As New Label
    Private WithEvents txtSifNar As New TugaSifra("TipNarac", 3, lblImeNar, GreskaProv, True)

    Private txtDatumNar As New OpstTextDatum
    Private txtSifra_Kup As New OpstTextBox
    Private txtImeKup As New OpstTextBox
    Private txtSifra_Obj As New OpstTextBox
    Private txtImeArt As New OpstTextBox
    Private txtSifra_Art As New OpstTextBox
    Private txtNarKolic As New OpstTextBox
    Private txtZaliha As New OpstTextBox
    Private txtPrethIspKol As New OpstTextBox
    ''' <summary>
    ''' Editor of the one column the user fills in; its KeyPress shortcuts and the OdobrKol_Izlez
    ''' check decide which values reach NapraviDok.
    ''' </summary>
    Private WithEvents txtOdobrenaKol As New OpstTextBox
    Private WithEvents cmdListaSite As New Button
    Private WithEvents txtPlus As New OpstTextBox
    Private txtSifOE As New OpstTextBox
    Private txtSifNarNar As New OpstTextBox
    Private txtBroj_Nar As New OpstTextBox
    Private txtSifra_Pat As New OpstTextBox
    Private txtLokacija As New OpstTextBox
    Private txtSifra_Oe_Dok As New OpstTextBox
    Private txtSifra_Dok As New OpstTextBox
    Private txtSifra_Tar As New OpstTextBox
    Private txtPOsn As New OpstTextBox
    Private txtCena As New OpstTextBox

    Private WithEvents lstStavki As NasLstEd

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        'NOVA
        Dim fontTekZaGrid As New System.Drawing.Font(TekProm.fontTekNum, 10)
        Dim fontTekMal As New System.Drawing.Font(TekProm.fontTek, 10)
        'kraj NOVA

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-otvkniz", TocnaVisina, TekProm.fontTekNum, 9, 2000)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        NovGroup(grboxOsn)
        DodPoleOpis("m-SifNar", 3, lblSifNar, txtSifNar, lblImeNar, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-gr_pat"), 5, lblGrPat, txtGrPat, lblImeGrPat, 10)
        DodPole("m-datprethoddo", 8, lblPrethOd, txtPrethOd)
        DodPoleDesnoTxt(1, 8, lblPrethOd, txtPrethDo)
        DodPole("datum", 8, lblOd, txtOd)
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)

        DodPole("p-br_kopii", 5, lblLok, txtBrKopii)
        DodButton("p-prik", 10, cmdListaSite)
        ' The button is moved to sit 40 pixels right of the copies field on the same row.
        cmdListaSite.Left = txtBrKopii.Left + txtBrKopii.Width + 40
        cmdListaSite.Top = txtBrKopii.Top

        ZavrsiGroup(624)
        With lblObjasn
            .Left = grboxOsn.Left + grboxOsn.Width + 10
            .Top = txtBrKopii.Top
            .AutoSize = True
            .Text = resTek.GetStrRob("obj-ispnar")
            Me.Controls.Add(lblObjasn)
        End With

        ' The grid starts 60 pixels below the list button. Its columns are declared in the same
        ' order that ZemiPodatoci uses to fill each row's array, so the two lists must change
        ' together.
        lstStavki = New NasLstEd(resTek.GetStrRob("m-stavzazatv"), 5, cmdListaSite.Top + 60, 820, 200, Nothing, True, fontTekZaGrid, fontTekMal)
        With lstStavki
            .MozeBrisenjeRed = True
            .PocniCrtanje()
            .DodajKolona("datumnar", resTek.GetStrRob("p-dat_naracka"), txtDatumNar, 80, True, Nothing)
            .DodajKolona("Sifra_Kup", resTek.GetStrRob("m-komint"), txtSifra_Kup, 80, True, Nothing)
            .DodajKolona("Sifra_Obj", resTek.GetStrRob("m-obj"), txtSifra_Obj, 50, True, Nothing)
            .DodajKolona("ImeKup", resTek.GetStrRob("m-ime"), txtImeKup, 150, True, Nothing)

            .DodajKolona("Sifra_Art", resTek.GetStrRob("p-art"), txtSifra_Art, 70, True, Nothing)
            .DodajKolona("ImeArt", resTek.GetStrRob("m-imeart"), txtImeArt, 120, True, Nothing)
            .DodajKolona("NarKolic", resTek.GetStrRob("m-narkolic"), txtNarKolic, 80, True, Nothing)
            .DodajKolona("Zaliha", resTek.GetStrRob("p-zaliha"), txtZaliha, 80, True, Nothing)
            .DodajKolona("PrethIspKol", resTek.GetStrRob("m-prethispkol"), txtPrethIspKol, 90, True, Nothing)
            ' OdobrenaKol is the only column with False as the fifth argument and the only one
            ' with an exit check, OdobrKol_Izlez.
            .DodajKolona("OdobrenaKol", resTek.GetStrRob("m-odobrkol"), txtOdobrenaKol, 90, False, AddressOf OdobrKol_Izlez)

            .DodajKolona("Sifra_Pat", resTek.GetStrRob("m-patnik"), txtSifra_Pat, 40, True, Nothing)
            ' Zero-width columns such as this one carry keys and prices that NapraviDok reads back
            ' by column name. Sifra_Oe, Sifra_Nar and Broj_Nar identify the order line, while
            ' Sifra_Oe_Dok and Sifra_Dok identify the document to create.
            .DodajKolona("Sifra_Oe", resTek.GetStrRob("m-oe"), txtSifOE, 0, True, Nothing)
            .DodajKolona("Sifra_Nar", resTek.GetStrRob("m-sifnar"), txtSifNarNar, 0, True, Nothing)
            .DodajKolona("Broj_Nar", resTek.GetStrRob("m-broj"), txtBroj_Nar, 0, True, Nothing)
            .DodajKolona("Lokacija", resTek.GetStrRob("Lokacija"), txtLokacija, 50, True, Nothing)
            .DodajKolona("Sifra_Oe_Dok", resTek.GetStrRob("m-oedok"), txtSifra_Oe_Dok, 0, True, Nothing)
            .DodajKolona("Sifra_Dok", "", txtSifra_Dok, 0, True, Nothing)
            .DodajKolona("Sifra_Tar", "", txtSifra_Tar, 0, True, Nothing)
            .DodajKolona("NNabCena", "", txtCena, 0, True, Nothing)
            .DodajKolona("POsn", "", txtPOsn, 0, True, Nothing)

            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed is called on row changes; the focus handlers are attached before Pocni
            ' starts the grid.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()

        End With
        ' Each column's editor textbox is added to the form next to the grid.
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstStavki, Me.txtDatumNar, Me.txtSifra_Kup _
                    , Me.txtSifra_Obj _
                    , Me.txtImeKup _
                    , Me.txtSifra_Art _
                    , Me.txtImeArt _
                    , Me.txtNarKolic _
                    , Me.txtZaliha _
                    , Me.txtPrethIspKol _
                    , Me.txtOdobrenaKol _
                    , Me.txtSifra_Pat _
                    , Me.txtSifOE _
                    , Me.txtSifNarNar _
                    , Me.txtBroj_Nar _
                    , Me.txtLokacija _
                    , Me.txtSifra_Oe_Dok _
                    , Me.txtSifra_Dok _
                    , Me.txtSifra_Tar _
                    , Me.txtCena _
                    , Me.txtPOsn})

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    ''' <summary>
    ''' Every filter field clears bGridAktiven on entry and the approved-quantity editor sets it;
    ''' this flag is all MozePreviewNavig looks at.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifNar.Enter, AddressOf Pole_Enter
        AddHandler txtGOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtPat.Enter, AddressOf Pole_Enter
        AddHandler txtGrPat.Enter, AddressOf Pole_Enter
        AddHandler txtPrethOd.Enter, AddressOf Pole_Enter
        AddHandler txtPrethDo.Enter, AddressOf Pole_Enter
        AddHandler txtOd.Enter, AddressOf Pole_Enter
        AddHandler txtDo.Enter, AddressOf Pole_Enter
        AddHandler txtBrKopii.Enter, AddressOf Pole_Enter

        AddHandler txtOdobrenaKol.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Row-change callback registered in NacrtajEkran. It always sets colour intensity 0 and
    ''' returns True so the move goes ahead, whatever OdRed is.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim wIntenz As Integer

        wIntenz = 0
        lstStavki.PostaviBoja(wIntenz)

        Return True
    End Function


    Protected Overrides Sub DrugoLoad()

        ' The starting width is the filter group's width plus a margin; it is widened again
        ' further down.
        Me.Width = grboxOsn.Width + 120

        With TekstPoraki
            .Font = New Font(TekProm.fontTekNum, 9)
            .Height = .Height - 100
            .Top = .Top + 20
        End With

        ' The default previous period is the whole previous calendar year, and the order range
        ' starts seven days back. txtDo stays empty, so ZemiPodatoci sends no upper order date.
        txtPrethDo.Value = DatVre.PosledenDenVoGodinata(Today.Date.AddYears(-1))
        txtPrethOd.Value = DatVre.PrvDatumGod(Today.Date.AddYears(-1))
        txtOd.Value = Today.Date.AddDays(-7)

        TekstPoraki.Name = "tekstporaki"

        Me.ActiveControl = txtSifNar

        ' Adds 330 more to leave room for lblObjasn, which NacrtajEkran placed to the right of the
        ' group.
        Me.Width = Me.Width + 330

        txtSifNar.Text = wDefSifNar
        txtBrKopii.Text = "1"
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function


    ''' <summary>
    ''' Keys of a row marked N; they are later passed to sp_ZacuvRealizNar with quantity 0.
    ''' </summary>
    Private Structure NeOdobrNar
        Dim Sifra_OE As String
        Dim Sifra_Nar As String
        Dim Broj_Nar As String
        Dim Sifra_Art As String

    End Structure

    ''' <summary>
    ''' Header of one delivery document. The first approved row of each customer/object/unit/type
    ''' group supplies its salesperson and order keys.
    ''' </summary>
    Private Structure PolinjaZaDok
        Dim Sifra_Kup As String
        Dim Sifra_Obj As String
        Dim Sifra_Pat As String
        Dim Sifra_OE As String
        Dim Sifra_Dok As String
        Dim Sifra_OENar As String
        Dim Sifra_Nar As String
        Dim Broj_Nar As String
    End Structure

    ''' <summary>
    ''' One approved grid row. Sifra_OE holds the document unit taken from Sifra_Oe_Dok, while
    ''' Sifra_OENar holds the order's own unit.
    ''' </summary>
    Private Structure PolinjaZaStav
        Dim Sifra_Kup As String
        Dim Sifra_Obj As String
        Dim Sifra_Pat As String
        Dim Sifra_OE As String
        Dim Sifra_Dok As String
        Dim DokrID As Integer
        Dim Sifra_Art As String
        Dim Kolic As Decimal
        Dim DokCena As Decimal
        Dim POsn As Decimal
        Dim Sifra_Tar As String
        Dim NeOdobr As String
        Dim Sifra_OENar As String
        Dim Sifra_Nar As String
        Dim Broj_Nar As String
    End Structure

    ''' <summary>
    ''' Processing entry point: builds and saves documents from the current grid, then returns focus
    ''' to the order-type field for the next load.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        TekstPoraki.Text = ""

        NapraviDok()

        Me.ActiveControl = txtSifNar

    End Sub

    Protected Overrides Sub NaknPoPotv()

        Me.ActiveControl = cmdKraj
    End Sub

    ''' <summary>
    ''' Clears the message area and accepts unconditionally.
    ''' </summary>
    Private Function ProveriDok() As Boolean

        TekstPoraki.Text = ""
        Return True
    End Function

    Private Sub cmdListaSite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdListaSite.Click
        ZemiPodatoci()
    End Sub

    Private Sub ZemiPodatoci()

        Dim komanda As New SqlClient.SqlCommand
        Dim wReader As SqlDataReader

        ' An organisational-unit group is required; without one nothing is queried and the grid
        ' keeps its previous rows.
        If Me.txtGOrgEd.Text = "" Then
            Msg.Por("VnGOrgEd")
            Exit Sub
        End If

        Dim wBrDok As Decimal = 0
        Dim wSifKup As String
        Dim wImeKup As String
        Dim wSifArt As String
        Dim wImeArt As String
        Dim wKolic As String
        Dim wIspolnKol As String
        Dim wPrethIspKol As String
        Dim wBrojNar As String
        Dim wBrNaracka As Decimal = 0

        Dim wOE As String
        Dim wSifNar As String
        Dim wSifPat As String
        Dim wSifRag As String
        Dim wSifRE As String
        Dim wStavkiNaracki As String()
        Dim wLokacija As String
        Dim Stavka As String()

        Try
            With komanda
                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajNarackiZaIsporaka"
                .Parameters.Clear()

                ' Empty filters are left out of the call. The salesperson and salesperson-group
                ' parameters are the exception: they are always sent, as DBNull when their field
                ' is empty.
                If Me.txtSifNar.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Nar", Me.txtSifNar.Text))
                End If
                If Me.txtPrethOd.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Od_Preth", Konv.ObjVoDate(Me.txtPrethOd.Text)))
                End If
                If Me.txtPrethDo.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Do_Preth", Konv.ObjVoDate(Me.txtPrethDo.Text)))
                End If
                If Me.txtOd.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Nar_Od", Konv.ObjVoDate(Me.txtOd.Text)))
                End If
                If Me.txtDo.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Nar_Do", Konv.ObjVoDate(Me.txtDo.Text)))
                End If

                If Me.txtGOrgEd.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Sif_GrOrg_Zal", Me.txtGOrgEd.Text))
                End If

                If txtPat.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Pat", Me.txtPat.Text))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
                End If
                If Me.txtGrPat.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Sif_GrPat", Me.txtGrPat.Text))
                Else
                    .Parameters.Add(New SqlParameter("@Sif_GrPat", DBNull.Value))
                End If
                wReader = .ExecuteReader
            End With

            With lstStavki
                .PocniCrtanje()
                ' Drawing is suspended while the old rows are cleared and the new ones added.
                .BrisiLista()

                While wReader.Read

                    ' wSifRag holds the order date, which goes into the datumnar column.
                    wSifRag = Konv.ObjVoStr(wReader.Item("Datum_Nar"))

                    wSifKup = Konv.ObjVoStr(wReader.Item("Sifra_Kup"))
                    wSifRE = Konv.ObjVoStr(wReader.Item("Sifra_Obj")).Trim
                    wImeKup = Konv.ObjVoStr(wReader.Item("ImeKup"))
                    wSifArt = Konv.ObjVoStr(wReader.Item("Sifra_Art")).Trim
                    wImeArt = Konv.ObjVoStr(wReader.Item("ImeArt"))

                    wKolic = Konv.ObjVoStr(wReader.Item("Kolic_Nar"))
                    wIspolnKol = Konv.ObjVoStr(wReader.Item("Kolic_Zal"))

                    wPrethIspKol = Konv.ObjVoStr(wReader.Item("Kolic_Preth"))
                    wLokacija = ""
                    wSifPat = Konv.ObjVoStr(wReader.Item("Sifra_Pat"))

                    wOE = Konv.ObjVoStr(wReader.Item("Sifra_Oe"))
                    wSifNar = Konv.ObjVoStr(wReader.Item("Sifra_Nar"))
                    wBrojNar = Konv.ObjVoStr(wReader.Item("Broj_Nar"))
                    wLokacija = Konv.ObjVoStr(wReader.Item("Lokacija")).Trim

                    ' Example: a row with order type 80 gets document type 60 in its Sifra_Dok
                    ' column, and a row with order type 89 gets 40. The choice is made per row, so
                    ' one load can produce both types.
                    If wSifNar = "80" Then
                        wTDOS = "60"
                        wTDRek = "64"
                        wTDRep = "65"
                    Else
                        wTDOS = "40"
                        wTDRek = "44"
                        wTDRep = "45"
                    End If

                    ' Positions match the DodajKolona order. The empty string is the approved
                    ' quantity left for the user, Kolic_Zal fills the Zaliha column and wTDOS
                    ' fills Sifra_Dok.
                    Stavka = New String() {wSifRag, wSifKup, wSifRE, wImeKup, wSifArt, wImeArt, wKolic _
                                            , wIspolnKol, wPrethIspKol, "", wSifPat, wOE, wSifNar, wBrojNar, wLokacija, _
                                            Konv.ObjVoStr(wReader.Item("Sifra_Oe_Dok")).Trim, wTDOS, Konv.ObjVoStr(wReader.Item("Sifra_Tar")).Trim, Konv.ObjVoStr(wReader.Item("NNabCena")).Trim, Konv.ObjVoStr(wReader.Item("POsn")).Trim}
                    wStavkiNaracki = Stavka
                    lstStavki.DodajRedica(wStavkiNaracki)
                End While
                wReader.Close()
                ' A blank row is appended after the data, and the grid is restarted without taking
                ' focus.
                lstStavki.DodajRedica()
                lstStavki.ZavrsiCrtanjeBezFokus()
                lstStavki.PocniBezFokus()
            End With
        Catch ex As Exception
            ' If ExecuteReader failed, wReader was never assigned and Close throws. The inner Try
            ' swallows that error, so the original message is still shown.
            Try
                wReader.Close()
            Catch
            End Try
            System.Windows.Forms.MessageBox.Show(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Works in two passes: the first collects approved rows, document headers and not-approved
    ''' rows, and the second saves and reports. Example: two rows for customer 100 with quantities 5
    ''' and 3 under the same object, unit and type, plus one row marked N, give wUlez 1, wIzlez 0
    ''' and wStavID1 0. The result is one two-line document and one not-approved record.
    ''' </summary>
    Private Sub NapraviDok()

        Dim AktGreski As Greski

        Dim i As Integer

        Dim wIzlez As Integer = -1
        Dim wUlez As Integer = -1
        Dim NovDokr As BazaDokr
        Dim dJDok As Integer
        Dim wStavki() As Stavr
        Dim wStavID1 As Integer = -1
        Dim wZacuvani As Integer = 0

        ' Arrays are sized for every grid row (indexes 0 to BrojNaRedici) and shrunk to the used
        ' counts after the scan. The counters start at -1, so an empty result shrinks to a
        ' zero-length array and the later loops do not run.
        Dim dokumenti(lstStavki.BrojNaRedici) As PolinjaZaDok
        Dim ArtStav(lstStavki.BrojNaRedici) As PolinjaZaStav
        Dim wBrKopii As Integer
        Dim artikl As Decimal
        Dim neOdobrn As String
        Dim NeOdobr(lstStavki.BrojNaRedici) As NeOdobrNar


        ' Grid rows are numbered from 1, while the arrays are filled from 0.
        For i = 1 To lstStavki.BrojNaRedici
            artikl = 0
            neOdobrn = lstStavki.Pole("OdobrenaKol", i)
            ' Any value other than N is converted to a decimal, and only a positive result makes
            ' an approved line. Blank rows therefore add nothing, and N rows go only to NeOdobr.
            If neOdobrn <> "N" Then
                neOdobrn = ""
                artikl = Konv.ObjVoDec(lstStavki.Pole("OdobrenaKol", i))
            End If
            If artikl > 0 Then

                wUlez = wUlez + 1

                ArtStav(wUlez).Sifra_Kup = lstStavki.Pole("Sifra_Kup", i)
                ArtStav(wUlez).Sifra_Obj = lstStavki.Pole("Sifra_Obj", i)
                ArtStav(wUlez).Sifra_Pat = lstStavki.Pole("Sifra_Pat", i)
                ArtStav(wUlez).Sifra_OE = lstStavki.Pole("Sifra_Oe_Dok", i)
                ArtStav(wUlez).Sifra_Dok = lstStavki.Pole("Sifra_Dok", i)
                ArtStav(wUlez).Sifra_Art = lstStavki.Pole("Sifra_Art", i)
                ArtStav(wUlez).Kolic = artikl
                ArtStav(wUlez).Sifra_Tar = lstStavki.Pole("Sifra_Tar", i)
                ArtStav(wUlez).POsn = Konv.TxtVoDec(lstStavki.Pole("POsn", i))
                ArtStav(wUlez).DokCena = Konv.TxtVoDec(lstStavki.Pole("NNabCena", i))
                ArtStav(wUlez).Sifra_OENar = lstStavki.Pole("Sifra_Oe", i)
                ArtStav(wUlez).Sifra_Nar = lstStavki.Pole("Sifra_Nar", i)
                ArtStav(wUlez).Broj_Nar = lstStavki.Pole("Broj_Nar", i)

                Dim postoi As Boolean = False
                ' Linear search of the headers made so far for the same customer, object, document
                ' unit and document type. Salesperson is not part of the key, so a group takes the
                ' salesperson of its first row.
                For dJDok = 0 To wIzlez
                    If ArtStav(wUlez).Sifra_Kup = dokumenti(dJDok).Sifra_Kup AndAlso _
                         ArtStav(wUlez).Sifra_Obj = dokumenti(dJDok).Sifra_Obj AndAlso _
                         ArtStav(wUlez).Sifra_OE = dokumenti(dJDok).Sifra_OE AndAlso _
                         ArtStav(wUlez).Sifra_Dok = dokumenti(dJDok).Sifra_Dok Then
                        postoi = True
                        Exit For
                    End If
                Next
                If Not postoi Then
                    wIzlez = wIzlez + 1
                    dokumenti(wIzlez).Sifra_Kup = ArtStav(wUlez).Sifra_Kup
                    dokumenti(wIzlez).Sifra_Obj = ArtStav(wUlez).Sifra_Obj
                    dokumenti(wIzlez).Sifra_OE = ArtStav(wUlez).Sifra_OE
                    dokumenti(wIzlez).Sifra_Dok = ArtStav(wUlez).Sifra_Dok
                    dokumenti(wIzlez).Sifra_Pat = ArtStav(wUlez).Sifra_Pat
                    ' The header's order keys come from this first row, and SmestiVoBazaDokr links
                    ' the document to that order.
                    dokumenti(wIzlez).Sifra_OENar = lstStavki.Pole("Sifra_Oe", i)
                    dokumenti(wIzlez).Sifra_Nar = lstStavki.Pole("Sifra_Nar", i)
                    dokumenti(wIzlez).Broj_Nar = lstStavki.Pole("Broj_Nar", i)
                End If

            End If

            If neOdobrn = "N" Then
                wStavID1 = wStavID1 + 1
                NeOdobr(wStavID1).Sifra_OE = lstStavki.Pole("Sifra_Oe", i)
                NeOdobr(wStavID1).Sifra_Nar = lstStavki.Pole("Sifra_Nar", i)
                NeOdobr(wStavID1).Broj_Nar = lstStavki.Pole("Broj_Nar", i)
                NeOdobr(wStavID1).Sifra_Art = lstStavki.Pole("Sifra_Art", i)

            End If

        Next

        ReDim Preserve dokumenti(wIzlez)
        ReDim Preserve ArtStav(wUlez)

        ReDim Preserve NeOdobr(wStavID1)
        NovDokr = New BazaDokr

        wBrKopii = 1
        ' The copy count comes from the filter field; zero or less skips printing.
        wBrKopii = Konv.ObjVoInt(txtBrKopii.Text)
        Try
            ' Every header reuses the same BazaDokr instance, which SmestiVoBazaDokr resets before
            ' filling.
            For dJDok = 0 To wIzlez

                SmestiVoBazaDokr(NovDokr, dokumenti(dJDok).Sifra_Kup, dokumenti(dJDok).Sifra_Obj, dokumenti(dJDok).Sifra_Pat, _
                                            dokumenti(dJDok).Sifra_OE, dokumenti(dJDok).Sifra_Dok, dokumenti(dJDok))

                SmestiStavki(ArtStav, dokumenti(dJDok).Sifra_Kup, dokumenti(dJDok).Sifra_Obj, dokumenti(dJDok).Sifra_Pat, _
                                            dokumenti(dJDok).Sifra_OE, dokumenti(dJDok).Sifra_Dok, wStavki)

                NovDokr.Stavki = wStavki

                ' Totals are computed after the items are attached and before saving.
                NovDokr.NajdiSmestiZbirovi("D", "D", "")

                ' If the save fails, this document gets no order updates and no printing, and the
                ' loop moves on to the next header.
                If NovDokr.Zacuvaj(AktGreski) Then
                    wZacuvani = wZacuvani + 1

                    'za site stavki od dokumentot
                    i = -1
                    ' i is reused as a position in NovDokr.Stavki: the k-th matching ArtStav entry
                    ' pairs with saved item k. This relies on SmestiStavki having built the items
                    ' with the same key test, in the same ArtStav order.
                    For wI As Integer = 0 To wUlez
                        ' Every saved item is reported against the order keys of its own grid
                        ' row. Quantities are read back from the saved document, not from the grid.
                        If ArtStav(wI).Sifra_Kup = dokumenti(dJDok).Sifra_Kup AndAlso ArtStav(wI).Sifra_Obj = dokumenti(dJDok).Sifra_Obj AndAlso _
                            ArtStav(wI).Sifra_OE = dokumenti(dJDok).Sifra_OE AndAlso ArtStav(wI).Sifra_Dok = dokumenti(dJDok).Sifra_Dok Then
                            i = i + 1
                            UpdateStaNarac(ArtStav(wI).Sifra_OENar, ArtStav(wI).Sifra_Nar, ArtStav(wI).Broj_Nar, NovDokr.Stavki(i).STSifra_Art, _
                                            NovDokr.Stavki(i).STKolic, "")
                        End If
                    Next

                    ' Printing uses the saved document's unit, type and number, so it only happens
                    ' after Zacuvaj succeeded.
                    If wBrKopii > 0 Then
                        IzvMater.FakturaKalkulacija("P", NovDokr.Sifra_oe.ToString, NovDokr.Sifra_dok.ToString, _
                           NovDokr.Broj_dok.ToString, "", TipObrazec.IspratnicaBezVrednost, False, DaNe.Ne, wBrKopii, KojaCena.DogCena, _
                           KojaCena.DogCena, "D", DaNe.Ne, DaNe.Da, DaNe.Ne)
                    End If

                End If

            Next

            ' Not-approved rows are recorded only after all documents, with quantity 0 and flag N;
            ' an exception earlier in the run skips them.
            For dJDok = 0 To wStavID1
                UpdateStaNarac(NeOdobr(dJDok).Sifra_OE, NeOdobr(dJDok).Sifra_Nar, NeOdobr(dJDok).Broj_Nar, NeOdobr(dJDok).Sifra_Art, 0, "N")
            Next
            ' Counts only the documents saved successfully.
            TekstPoraki.Text = "Vneseni se " & wZacuvani.ToString & " dokumenti" & vbNewLine
            If wStavID1 > -1 Then
                TekstPoraki.Text += "Vneseni se " & (wStavID1 + 1).ToString & " neodobreni artikli"
            End If
        Catch ex As Exception
            ' Any exception from a save, an order update or printing ends the whole run here. The
            ' remaining headers are not processed and the summary is not written.
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Records the outcome for one order line. After a saved document it sends the realized
    ''' quantity with an empty flag; for a rejected row it sends quantity 0 with N. It uses the
    ''' shared connection cn and lets errors propagate to NapraviDok's handler.
    ''' </summary>
    Private Sub UpdateStaNarac(ByVal wSifOE As String, ByVal wSifNar As String, ByVal wBrojNar As String, ByVal wSifArt As String, ByVal wRealKolic As Decimal, ByVal wNeOdobr As String)
        Dim komanda As New SqlClient.SqlCommand

        With komanda
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvRealizNar"
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra_OE", wSifOE))
            .Parameters.Add(New SqlParameter("@Sifra_Nar", wSifNar))
            .Parameters.Add(New SqlParameter("@Broj_Nar", wBrojNar))
            .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
            .Parameters.Add(New SqlParameter("@Realiz_Kolic", wRealKolic))
            .Parameters.Add(New SqlParameter("@NeOdobren", wNeOdobr))

            .ExecuteNonQuery()
        End With
    End Sub

    ''' <summary>
    ''' Builds the item list for one document from the approved rows with the same customer, object,
    ''' document unit and type. The output is first sized to all rows, filled from index 0 with
    ''' 1-based STRBr numbers, and then shrunk. No match would give an empty array, but NapraviDok
    ''' only creates headers from a matching row.
    ''' </summary>
    Private Sub SmestiStavki(ByVal wSiteStav As PolinjaZaStav(),
                                ByVal wSifKup As String, _
                                ByVal wSifObj As String, _
                                ByVal wSifPat As String, _
                                ByVal wSifOE As String, _
                                ByVal wSifDok As String, _
                                ByRef wMojStav() As Stavr)
        Dim wI As Integer
        Dim wBrojNaStavki As Integer = -1

        ReDim wMojStav(UBound(wSiteStav))
        For wI = 0 To UBound(wSiteStav)
            If wSiteStav(wI).Sifra_Kup = wSifKup AndAlso wSiteStav(wI).Sifra_Obj = wSifObj AndAlso _
                wSiteStav(wI).Sifra_OE = wSifOE AndAlso _
                wSiteStav(wI).Sifra_Dok = wSifDok Then

                wBrojNaStavki = wBrojNaStavki + 1
                wMojStav(wBrojNaStavki).STRBr = wBrojNaStavki + 1
                wMojStav(wBrojNaStavki).STSifra_Art = wSiteStav(wI).Sifra_Art
                wMojStav(wBrojNaStavki).STKolic = wSiteStav(wI).Kolic
                ' The grid's NNabCena value serves as both the document and the warehouse price,
                ' and POsn as both the base and the transferred base.
                wMojStav(wBrojNaStavki).STDokCena = wSiteStav(wI).DokCena
                wMojStav(wBrojNaStavki).STMagCena = wSiteStav(wI).DokCena
                wMojStav(wBrojNaStavki).STPOsn = wSiteStav(wI).POsn
                wMojStav(wBrojNaStavki).STPOsnPren = wSiteStav(wI).POsn
                wMojStav(wBrojNaStavki).STPTar = wSiteStav(wI).Sifra_Tar
                wMojStav(wBrojNaStavki).STNabCena = 0
                wMojStav(wBrojNaStavki).STVlIzl = "I"
                wMojStav(wBrojNaStavki).STDobav = ""
                wMojStav(wBrojNaStavki).STDanDokCena = "N"
                wMojStav(wBrojNaStavki).STDanMagCena = "N"
                wMojStav(wBrojNaStavki).STCenaIznos = "N"
                wMojStav(wBrojNaStavki).STKod_Danok = "D"
                wMojStav(wBrojNaStavki).STKontrSer = ""
                wMojStav(wBrojNaStavki).STTros = ""
                wMojStav(wBrojNaStavki).STImeMat = ""
                wMojStav(wBrojNaStavki).STEdMera = ""
                wMojStav(wBrojNaStavki).STUces = 0
                wMojStav(wBrojNaStavki).STSifBoja = ""
                wMojStav(wBrojNaStavki).STSifVelic = ""
            End If

        Next

        ReDim Preserve wMojStav(wBrojNaStavki)
    End Sub

    ''' <summary>
    ''' Resets the shared BazaDokr and fills a fresh header. Unit and type are set before SledenBroj
    ''' is asked for the document number.
    ''' </summary>
    Private Sub SmestiVoBazaDokr(ByRef KojDokr As BazaDokr, _
                                ByVal wSifKup As String, _
                                ByVal wSifObj As String, _
                                ByVal wSifPat As String, _
                                ByVal wSifOE As String, _
                                ByVal wSifDok As String, _
                                ByVal wStavDok As PolinjaZaDok)

        With KojDokr
            .Odnovo()
            .ForsNov = True
            .Sifra_oe = wSifOE
            .Sifra_dok = wSifDok
            .Broj_dok = .SledenBroj()
            .Sifra_prim = ""
            .Imadodatna = ""
            .Broj_nal = 0
            .Identif_Br = ""
            .Ispratnica = ""
            .Opis = ""

            .Sifra_Kup = wSifKup
            .Sifra_Obj = wSifObj
            ' The document is dated the day after processing.
            .Datum_dok = Today.Date.AddDays(1)
            .Uces = 0
            .Kasa = 0
            .KasaPoDDV = 0
            .Rok = 0

            .Sifra_Pat = wSifPat
            .SerBr = ""
            .Kurs = 1
            .KojaVal = ""
            .Marza = 0
            .Magvr = 0
            .MagVrDan = 0
            .Danok1 = 0
            .Danok2 = 0
            .Pdanok1 = 0
            .Pdanok2 = 0
            .PTrosok = 0
            .DanDokCena = "N"
            .DanMagCena = "N"
            .CenaIznos = ""
            .ProcMarza = 0
            .TekstPosle = ""
            .TekstPred = ""
            .Kto = ""
            .Kod_Danok = ""

            ' Links the document to the order of the group's first row.
            .RealOe = wStavDok.Sifra_OENar
            .RealDok = wStavDok.Sifra_Nar
            .RealBroj = wStavDok.Broj_Nar

        End With
    End Sub


    ''' <summary>
    ''' Shortcuts in the approved-quantity cell: plus or space copy the ordered quantity and move
    ''' on, and minus blanks the cell and moves on. Each key is marked handled, so the character
    ''' itself is not typed.
    ''' </summary>
    Private Sub OdobrenaKol_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOdobrenaKol.KeyPress

        Select Case e.KeyChar
            Case "+", " "
                e.Handled = True
                txtOdobrenaKol.Text = txtNarKolic.Text
                lstStavki.OdiVoNarednaRedica()
            Case "-"
                ' A single space, which OdobrKol_Izlez treats as empty after trimming.
                txtOdobrenaKol.Text = " "
                e.Handled = True
                lstStavki.OdiVoNarednaRedica()

        End Select
    End Sub

    ''' <summary>
    ''' Exit check for the OdobrenaKol column. Input is upper-cased, so n becomes N. Empty and N are
    ''' accepted; otherwise only digits and the system decimal separator pass. With separator '.',
    ''' '12.5' passes while '12,5' and '-3' fail, so negative quantities cannot be entered.
    ''' </summary>
    Private Function OdobrKol_Izlez() As Boolean

        txtOdobrenaKol.Text = txtOdobrenaKol.Text.ToUpper
        If txtOdobrenaKol.Text.Trim = "" Then
            Return True
        ElseIf txtOdobrenaKol.Text = "N" Then
            Return True
        Else
            Dim separat As Char = "."
            ' The separator comes from the regional settings rather than the literal it was
            ' initialised with.
            separat = RegSet.NajdiSetirajDecTocka()
            Dim siviZbor As String
            Dim i As Integer

            siviZbor = txtOdobrenaKol.Text
            Dim alZbor() As Char = siviZbor.ToCharArray
            For i = 0 To txtOdobrenaKol.Text.Length - 1
                If Not Char.IsDigit(alZbor(i)) AndAlso alZbor(i) <> separat Then
                    Return False
                End If
            Next
            Return True
        End If
    End Function

End Class
