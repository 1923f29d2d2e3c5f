''' <summary>
''' Edits the packaging specification of one article held in a BazaKatSpecPakuv object, using a
''' header with article code and date and an editable grid of packaging lines (kind, material type,
''' name, description, weight). The DodeliOdObj event handler copies the object's data into the
''' controls. Data goes back through the Validated handlers for the header fields and through
''' ProveriStavki, which rebuilds the StavkiPak array from the grid rows when the base class checks
''' the record. When the kind or type column is left, a duplicate check can store an earlier row
''' number, and the jump to that row happens later, when the weight editor gets focus.
''' </summary>
Public Class MaskKatSpecPakuv
    Inherits MaskOpst
    Private WithEvents MojKatSpecPak As BazaKatSpecPakuv
    ''' <summary>
    ''' Set only by the Enter handlers: True while one of the grid's column editors has focus, False
    ''' while a header field has it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private VnesNaParce As String = TekParam.ZemiStr("SpecPakuv_NaEdProizv")
    ''' <summary>
    ''' 1-based grid row to jump to, with 0 meaning no jump is pending; txtTipMat_Izlez sets it, and
    ''' a row change or a completed jump clears it.
    ''' </summary>
    Private bImaDaOdisNaLin As Integer = 0
    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    Public Sub New(ByVal LokObj As BazaKatSpecPakuv, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)
        InitializeComponent()
        ' Assigned after the base constructor so that the WithEvents handler DodeliOdObj is bound
        ' to the object this form edits.
        MojKatSpecPak = LokObj
    End Sub
    Protected Overrides Sub NacrtajEkran()
        Dim fontTekNum As Font = New Font(TekProm.fontTekNum, 10)
        Dim fontTek As Font = New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 850)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'group 
        NovGroup(grboxOsn)
        DodPoleOpis("p-art", 6, lblSifArt, txtArt, lblImeArt, 30)
        DodPole("datum", 8, lblDatum, txtDatum)
        DodPoleDesno("prazen", 10, lblOdArt, cmdOdArt)

        NadoluTekMe(0.5)
        ZavrsiGroup(624)
        NovBezGroup()

        lstStavki = New NasLstEd("sostav", 10, 130, 640, 370, Nothing, True, fontTekNum, fontTek)
        lstStavki.MozeBrisenjeRed = True
        With lstStavki
            .PocniCrtanje()
            ' The kind and type columns share one exit callback, so the duplicate check runs
            ' whichever of the two is left last.
            .DodajKolona("vid", resTek.GetStrRob("m-vid"), txtVidPak, 40, False, New NasLstEd.IzlezOdPole(AddressOf txtTipMat_Izlez))
            .DodajKolona("tip", resTek.GetStrRob("m-tip"), txtTipMat, 40, False, New NasLstEd.IzlezOdPole(AddressOf txtTipMat_Izlez))
            .DodajKolona("ime", resTek.GetStrRob("Ime"), txtImeTipMat, 140, True, Nothing)
            .DodajKolona("opis", resTek.GetStrRob("m-opis"), txtOpis, 300, False, Nothing)
            .DodajKolona("tez", resTek.GetStrRob("tezina"), txtTezina, 75, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed runs on every row change.
            .PostaviCallBackRutini(New NasLstEd.PromenaNaRed(AddressOf OdiVoNovRed))
            DodajHandleri()
            .Pocni()
        End With
        Me.Controls.AddRange(New Control() {lstStavki, txtVidPak, txtTipMat, txtImeTipMat, txtOpis, txtTezina})

        txtArt.DelOdKluc = True
        txtDatum.ForsEnabled = True
        txtDatum.DelOdKluc = False

        Me.Controls.Add(lblOpisVid)
        Me.Controls.Add(lblOpisVnes)

    End Sub
    Private Sub DodajHandleri()
        AddHandler txtArt.Enter, AddressOf Pole_Enter
        AddHandler txtDatum.Enter, AddressOf Pole_Enter
        AddHandler txtVidPak.Enter, AddressOf Pole_Enter1
        AddHandler txtOpis.Enter, AddressOf Pole_Enter1
        AddHandler txtTezina.Enter, AddressOf Pole_Enter1
        AddHandler txtTipMat.Enter, AddressOf Pole_Enter1
    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Always returns True, so a row change is never blocked; it only calls ForsCepnat on the
    ''' object first.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojKatSpecPak.ForsCepnat()
        Return True
    End Function
    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtArt

        grboxOsn.Top = 5
        lblOpisVid.Text = resTek.GetStrRob("opis-vid-pak")
        lblOpisVid.Top = grboxOsn.Top + grboxOsn.Height + 20
        lblOpisVid.Left = grboxOsn.Left
        lblOpisVid.Font = New Font(TekProm.fontTekNum, 11, FontStyle.Bold)
        lblOpisVid.Width = grboxOsn.Width

        lblOpisVnes.Text = resTek.GetStrRob("opis-vnes-katspecpakuv-pak")
        lblOpisVnes.Top = grboxOsn.Top + grboxOsn.Height
        lblOpisVnes.Left = grboxOsn.Left
        lblOpisVnes.Font = New Font(TekProm.fontTekNum, 10, FontStyle.Bold)
        lblOpisVnes.ForeColor = Color.Red
        lblOpisVnes.Width = grboxOsn.Width + 100
        If VnesNaParce = "D" Then lblOpisVnes.Text = resTek.GetStrRob("opis-vnes-katspecpakuv-par")

        cmdOdArt.Size = New Size(100, 40)
        cmdOdArt.Text = resTek.GetStrRob("prevz_od_art")
        cmdOdArt.TabStop = False
        cmdOdArt.BackColor = Color.FromArgb(189, 189, 214)
        cmdOdArt.FlatStyle = FlatStyle.Popup
        cmdOdArt.TextAlign = ContentAlignment.MiddleCenter
    End Sub
    Protected Overrides Sub OdPocetok()
        ' Resets the object, then refills every control from the reset data.
        MojKatSpecPak.Odnovo()
        MojKatSpecPak_DodeliOdObj()

        If txtArt.Visible And txtArt.Enabled Then
            Me.ActiveControl = txtArt
        End If
    End Sub

#Region "OdObjekt"
    Private Sub MojKatSpecPak_DodeliOdObj() Handles MojKatSpecPak.DodeliOdObj
        txtArt.Text = MojKatSpecPak.SifraArt
        txtDatum.Value = MojKatSpecPak.Datum
        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()
        If Not MojKatSpecPak.StavkiPak Is Nothing Then
            Dim a, b As Integer
            ' UBound gives the last index, so the loop takes every element, including the last.
            b = UBound(MojKatSpecPak.StavkiPak, 1)
            For a = 0 To b
                With MojKatSpecPak.StavkiPak(a)
                    lstStavki.DodajRedica(New String() {.VidPak, .Sifra_TipMat.ToString, .ImeTipMat, .Opis, .Tezina.ToString})
                End With
            Next
        End If
        ' A trailing empty row is always added so a new line can be typed.
        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()

    End Sub
#End Region
#Region "ProveriPodatoci"
    Protected Overrides Function DrugoProveriAkc() As Boolean
        DrugoProveriAkc = ProveriStavki()
    End Function
    Private Function ProveriStavki() As Boolean
        Dim a, b, d As Integer
        Dim Ismp As Decimal = 0
        ' Clears any earlier error mark and status text before the rows are rebuilt.
        GreskaProv.SetError(lstStavki, "")
        oForm.staPrv.Panels(0).Text = ""

        ' Starts as an empty array; when the grid has no rows, StavkiPak on the object is left
        ' unchanged.
        Dim NizPak(-1) As BazaKatSpecPakuv.StKatSpecPak
        b = lstStavki.BrojNaRedici
        If b > 0 Then
            ' Allocates b+1 slots, one more than the row count, and the spare slots are trimmed
            ' below. Example: with 3 rows of which 2 have kind and type filled, d ends at 1 and
            ' ReDim Preserve leaves 2 elements.
            ReDim NizPak(b)
            d = -1
            For a = 0 To b - 1
                ' Pole takes 1-based row numbers, hence a+1. Rows missing kind or type, such as
                ' the trailing blank row, are skipped.
                If lstStavki.Pole("vid", a + 1).Trim <> "" AndAlso lstStavki.Pole("tip", a + 1).Trim <> "" Then
                    d += 1
                    With NizPak(d)
                        .SifArt = MojKatSpecPak.SifraArt
                        .Opis = lstStavki.Pole("opis", a + 1).Trim
                        .VidPak = Konv.ObjVoStr(lstStavki.Pole("vid", a + 1))
                        .Tezina = Konv.TxtVoDec(lstStavki.Pole("tez", a + 1))
                        .Sifra_TipMat = Konv.ObjVoInt(lstStavki.Pole("tip", a + 1))
                    End With
                End If
            Next
            ' If no row qualifies, d stays -1 and the result is an empty array, which replaces the
            ' old items.
            ReDim Preserve NizPak(d)
            MojKatSpecPak.StavkiPak = NizPak
        End If

        ' Always succeeds, so DrugoProveriAkc never rejects the record because of the grid.
        ProveriStavki = True
    End Function
#End Region
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is refused while a grid editor has focus.
        If bGridAktiven Then Return False
        Return True
    End Function
#Region "OdKontroli"
#Region "MaticniPodatoci"
    Private Sub txtArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArt.Validated
        MojKatSpecPak.SifraArt = txtArt.Text
    End Sub
    Private Sub txtDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum.Validated
        MojKatSpecPak.Datum = txtDatum.Value
    End Sub
#End Region
#Region "Listata"
    Private Sub lstStavki_VoNovaRedica(ByVal Kojaredica As Integer) Handles lstStavki.VoNovaRedica
        ' Moving to another row drops any pending jump, so a stale row number is never used.
        bImaDaOdisNaLin = 0
    End Sub
    Private Function txtTipMat_Izlez() As Boolean
        Dim NadenaDupla As Integer
        ' Compares the current row's type and kind against every other row.
        If ProvIsti(txtTipMat.Text, txtVidPak.Text, lstStavki.TekovnaRedica, NadenaDupla) Then
            ' Only when this message call returns True is the duplicate row stored, and the jump
            ' itself waits for VidiOdisNaLin. Returning True lets focus leave the column in either
            ' case.
            If Msg.Norrelor("prazen", "Linija " & NadenaDupla.ToString, DaNe.Ne, True, "odi-na-stavkata", "") Then
                bImaDaOdisNaLin = NadenaDupla
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Exact, untrimmed string comparison that skips NaKojaRedica and stops at the first match.
    ''' Example: if row 1 holds the same kind and type as current row 3, it returns True with
    ''' KadeDupla = 1. When it returns False, KadeDupla is not touched.
    ''' </summary>
    Private Function ProvIsti(ByVal Tip As String, ByVal Vid As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
        ' If either value is empty, nothing is checked, so half-filled rows never count as
        ' duplicates.
        If Tip = "" OrElse Vid = "" Then Return False
        With lstStavki
            Dim q As Integer
            Dim T, V As String

            For q = 1 To .BrojNaRedici
                T = .Pole("tip", q)
                V = .Pole("vid", q)
                If T = Tip AndAlso V = Vid AndAlso q <> NaKojaRedica Then
                    KadeDupla = q
                    Return True
                End If
            Next

        End With
        Return False
    End Function

    Private Sub VidiOdisNaLin()
        ' Jumps to the weight column of the stored row and then resets the value, so each stored
        ' jump fires once.
        If bImaDaOdisNaLin > 0 Then
            lstStavki.OdiNaRedicaKolona(bImaDaOdisNaLin, "tez")
            bImaDaOdisNaLin = 0
        End If
    End Sub
    Private Sub txtTezina_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTezina.Enter
        ' The pending jump is carried out when the weight editor receives focus.
        VidiOdisNaLin()
    End Sub

#End Region
    Private Sub cmdOdArt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOdArt.Click
        ' Requires an article code and an object in state DefiniranNov; otherwise the click does
        ' nothing.
        If txtArt.Text = "" Then Exit Sub
        If MojKatSpecPak.SostObj <> SostDataObj.DefiniranNov Then Exit Sub

        Dim Pra As New NorrelorKojArt("a-qwe")
        Dim Gr As Greski
        Pra.ShowDialog()

        ' Loads the existing data of the article chosen in the dialog into this object. On success
        ' the state is set back to DefiniranNov, the same state the check above requires.
        If Not MojKatSpecPak.DrugPodigni(Pra.txtArt.Text, PodigniOpcii.Postoecki, Gr) Then
            MsgBox("Ne postoi podatok za artikal " & Pra.txtArt.Text)
        Else
            MojKatSpecPak.PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
        End If
        ' Disposed only after the chosen article code has been read from the dialog.
        Pra.Dispose()
    End Sub
#End Region
    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() {" ", "a-vid-mat-pak", "a-def-mat-pak", " ", "a-proizv_spec_pak", "a-mes_evid_pak", "a-god_evid_pak", "h-F8p", "h-F11", "h-F12"}
    End Function
End Class
