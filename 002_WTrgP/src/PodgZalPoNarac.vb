''' <summary>
''' A report form that takes an organizational unit code and a grid of orders, then passes that unit
''' and the comma-joined order IDs to IzvMater.PreglZalPoNarac. NacrtajEkran builds the layout and
''' the grid. Leaving a row's document number cell runs ZemiNaracka, which looks up the order and
''' stores its ID in a hidden column that VratiNaracki later collects. Enter handlers keep
''' bGridAktiven current, and MozePreviewNavig reads it to turn preview navigation off while a grid
''' editor has focus. Leaving the unit field calls the grid's Pocni again.
''' </summary>
Public Class PodgZalPoNarac

    ''' <summary>
    ''' True after one of the grid's editor boxes gets focus, and False after txtZaOrgEd does.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider

#Region " Construction & Operations "

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "IZVE[TAJ ZA ZALIHA PO NARA^KI"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me


        'GridCrtaj
        Dim fontTekNum As New Font(TekProm.fontTekNum, 10)
        Dim fontTek As New Font(TekProm.fontTek, 10)
        OpstiPodatociForma("meni-kart_art", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        DodPoleOpisMe("m-oe", 6, lblZaOrgEd, txtZaOrgEd, lblImeOrgEd, 15)
        lstNaracki = New NasLstEd("lst", 12, 60, 630, 290, Nothing, True, fontTekNum, fontTek)


        lstNaracki.MozeBrisenjeRed = True
        With lstNaracki
            .PocniCrtanje()
            .DodajKolona("sifraOE", resTek.GetStrRob("m-oe"), txtOrgEd, 60, False, Nothing)
            .DodajKolona("imeOE", resTek.GetStrRob("Ime"), txtImeOrgEd, 125, True, Nothing)
            .DodajKolona("tipDok", resTek.GetStrRob("m-tipdokskr"), txtTipDok, 65, False, Nothing)
            .DodajKolona("imeTipDok", resTek.GetStrRob("Ime"), txtImeTipDok, 125, True, Nothing)
            ' ZemiNaracka is this column's exit callback, so leaving the number cell resolves the
            ' order and fills narID and the date.
            .DodajKolona("BrDok", resTek.GetStrRob("m-brdok-kratok"), txtBrDok, 85, False, New NasLstEd.IzlezOdPole(AddressOf ZemiNaracka))
            .DodajKolona("Datum", resTek.GetStrRob("m-datdok"), txtDatum, 130, True, Nothing)
            ' A width of 0 keeps the resolved order ID out of view while VratiNaracki can still
            ' read it.
            .DodajKolona("narID", resTek.GetStrRob(""), txtNarID, 0, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()
        End With


        Me.Controls.AddRange(New Control() {lstNaracki, txtOrgEd, txtImeOrgEd, txtTipDok, txtImeTipDok, txtBrDok})
        ZavrsiNovBezGroup()
        DefContainer()

    End Sub
    Private Sub DodajHandleri()
        AddHandler txtZaOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtOrgEd.Enter, AddressOf Pole_Enter1
        AddHandler txtImeOrgEd.Enter, AddressOf Pole_Enter1
        AddHandler txtTipDok.Enter, AddressOf Pole_Enter1
        AddHandler txtBrDok.Enter, AddressOf Pole_Enter1
    End Sub
    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    Protected Overrides Function MozePreviewNavig() As Boolean

        If bGridAktiven Then Return False
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtZaOrgEd
        ' The form and pnlLev grow by the same 225 pixels, so the panel's extra room matches the
        ' form's.
        Me.Width += 225
        pnlLev.Width += 225
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtZaOrgEd
    End Sub
    ''' <summary>
    ''' Returns True for every OdRed, so this form adds no condition of its own to the grid's row
    ''' callback.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function
    Protected Overrides Function TocnaVisina() As Integer
        Return 625
    End Function
    Protected Overrides Sub IzvrsiPrikaz()


        Dim strNarac As String

        strNarac = VratiNaracki()
        ' The report runs only when the unit code and the ID list are both nonblank; otherwise
        ' nothing is shown.
        If Not txtZaOrgEd.Text.Trim = String.Empty AndAlso Not strNarac.Trim = String.Empty Then
            IzvMater.PreglZalPoNarac(KadeIzv, txtZaOrgEd.Text.Trim, strNarac.Trim)

        End If
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {""}
    End Function
    Private Function ZemiNaracka() As Boolean

        Dim objSlog As New BazaNaracki
        Dim strNarId As String

        ' A blank number clears narID, so VratiNaracki skips this row and the cell can be left.
        If txtBrDok.Text.Trim = String.Empty Then
            txtNarID.Text = ""
            Return True
        End If
        With objSlog
            .Sifra_oe = txtOrgEd.Text.Trim
            .Sifra_Nar = txtTipDok.Text.Trim
            .Broj_Nar = txtBrDok.Text.Trim
            ' NarID is read only after the unit, type and number keys are set; an empty or "0"
            ' result means no matching order.
            strNarId = Konv.ObjVoStr(.NarID)
            txtDatum.Text = .Datum_dok.ToString("dd.MM.yyyy")
        End With

        If strNarId.Trim = String.Empty Or strNarId.Trim = "0" Then
            Msg.Por("nar-nepostoi")
            txtBrDok.Text = ""
            Return False
        End If

        txtNarID.Text = strNarId

        Return True

    End Function

    Private Function VratiNaracki() As String

        Dim strNaracki As String = ""
        Dim i As Integer

        With lstNaracki

            ' Grid rows are addressed from 1 up to BrojNaRedici.
            For i = 1 To .BrojNaRedici
                If Not .Pole("narID", i).Trim = String.Empty Then strNaracki = strNaracki & .Pole("narID", i).Trim & ","

            Next
        End With

        ' For IDs 12, blank and 7, the loop builds "12,7," and this trims it to "12,7"; with no
        ' IDs the string stays empty.
        If strNaracki.Length > 1 Then strNaracki = strNaracki.Substring(0, strNaracki.Length - 1)


        Return strNaracki

    End Function
    Private Sub txtZaOrgEd_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZaOrgEd.Leave
        lstNaracki.Pocni()

    End Sub


#End Region


End Class
