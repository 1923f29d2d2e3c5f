''' <summary>
''' Edits a group that collects other groups: a header with its code and name, and a grid with one
''' row per member (code and name) plus an empty row for typing. The record object raises
''' DodeliOdObj to have its header and member array loaded into the controls, and it redraws the
''' grid on each load. The Validated handlers write header edits back at once, while grid rows reach
''' the object only through DrugoProveriAkc, which rejects duplicate codes and then stores the
''' non-empty codes in grid order. The Enter handlers record whether focus is inside the grid, and
''' MozePreviewNavig uses that flag to block preview navigation while a row is being edited.
''' </summary>
Public Class MaskGrpGrpOrg

    Dim WithEvents MojGrpGrOrg As BazaGrpGrpOrg

    Dim bGridAktiven As Boolean = False

    Dim grboxOsn As New GroupBox()
    Dim GreskaProv As New ErrorProvider
    Dim lblGrupa_GrOrg, lblImeGrp As New Label
    Dim WithEvents txtGrupa_GrOrg As New TugaSifra("GrpGrpOrg", 6, lblImeGrp, Nothing)
    Dim lblIme_GrupaGrOrg As New Label
    Dim WithEvents txtIme_GrupaGrOrg As New OpstTextBox

    Private txtImeGrOrg As New OpstTextBox
    ''' <summary>
    ''' This box and txtImeGrOrg become the editors of the grid's two columns and are added to the
    ''' form's controls after the grid is built.
    ''' </summary>
    Dim WithEvents txtSifGrOrg As New TugaSifra("GrOrg", 6, txtImeGrOrg, True, Nothing)

    Dim WithEvents lstGrupaGrOrg As NasLstEd

    Public Sub New(ByVal LokObj As BazaGrpGrpOrg, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        InitializeComponent()
        MojGrpGrOrg = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim fontTekProk As Font = New Font(TekProm.fontTekNum, 10)
        Dim fontTekst As Font = New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl() = Me
        OpstiPodatociForma("meni-GrpMarza", 570, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("m-grpgrporg", 6, lblGrupa_GrOrg, txtGrupa_GrOrg, lblImeGrp, "")
        DodPole("Ime", 30, lblIme_GrupaGrOrg, txtIme_GrupaGrOrg)
        ZavrsiGroup(624)

        NovBezGroup()
        lstGrupaGrOrg = New NasLstEd("cengr", 10, 110, 550, 300, Nothing, True, fontTekProk, fontTekst)
        With lstGrupaGrOrg
            .PocniCrtanje()
            ' ProveriStavki reads this column by its key "grorg", so the key must stay in step
            ' with that code.
            .DodajKolona("grorg", resTek.GetStrRob("Sifra"), txtSifGrOrg, 80, False, Nothing)
            .DodajKolona("imegr", resTek.GetStrRob("p-gr_orged"), txtImeGrOrg, 260, True, Nothing)
            ' The grid starts with a single empty row, so a new group can be typed in straight
            ' away.
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(New NasLstEd.PromenaNaRed(AddressOf OdiVoNovRed))
            DodajHandleri()
            .Pocni()
        End With
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstGrupaGrOrg, txtSifGrOrg, txtImeGrOrg})

        txtGrupa_GrOrg.DelOdKluc = True

    End Sub

    ''' <summary>
    ''' These handlers set bGridAktiven: false when focus enters a header field and true when it
    ''' enters either grid editor.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtGrupa_GrOrg.Enter, AddressOf Pole_Enter
        AddHandler txtIme_GrupaGrOrg.Enter, AddressOf Pole_Enter
        AddHandler txtSifGrOrg.Enter, AddressOf Pole_Enter1
        AddHandler txtImeGrOrg.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' This callback is handed to the grid and returns True for every row, so it never blocks a
    ''' move to a new row.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtGrupa_GrOrg
        Me.Width += 90
    End Sub

    Protected Overrides Sub OdPocetok()
        MojGrpGrOrg.Odnovo()
        MojGrpGrOrg_DodeliOdObj()
        If txtGrupa_GrOrg.Visible AndAlso txtGrupa_GrOrg.Enabled Then
            Me.ActiveControl = txtGrupa_GrOrg
        End If
    End Sub

    Private Sub MojGrpGrOrg_DodeliOdObj() Handles MojGrpGrOrg.DodeliOdObj
        Dim ix As Integer

        txtGrupa_GrOrg.Text = MojGrpGrOrg.Grupa_GrOrg
        txtIme_GrupaGrOrg.Text = MojGrpGrOrg.Ime_GrupaGrOrg
        Dim StavkiGrOrg() As BazaGrpGrpOrg.GrupiOrg
        ' Starting at -1 means the loop below runs zero times when the object has no members;
        ' three members give indexes 0 to 2.
        Dim MaxRbrGrOrg As Integer = -1
        With MojGrpGrOrg
            If .StavkiGrOrg Is Nothing Then
                StavkiGrOrg = Nothing
            Else
                StavkiGrOrg = .StavkiGrOrg
                MaxRbrGrOrg = StavkiGrOrg.Length - 1
            End If
        End With
        Dim Tekust() As String
        With lstGrupaGrOrg
            .PocniCrtanje()
            .BrisiLista()
            For ix = 0 To MaxRbrGrOrg
                ReDim Tekust(1)
                Tekust(0) = StavkiGrOrg(ix).Sif_GrOrg
                Tekust(1) = StavkiGrOrg(ix).Ime_GrOrg
                .DodajRedica(Tekust)
            Next
            ' A trailing empty row is added after the loaded members so there is always a row for
            ' a new entry.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With

        ' If the header code converts to a number below 1, focus goes to the code field; otherwise
        ' it goes to the name field.
        If txtGrupa_GrOrg.Visible AndAlso txtGrupa_GrOrg.Enabled AndAlso Konv.TxtVoInt(txtGrupa_GrOrg.Text) < 1 Then
            Me.ActiveControl = txtGrupa_GrOrg
        Else
            Me.ActiveControl = txtIme_GrupaGrOrg
        End If
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean

        Return ProveriStavki()

    End Function

    Private Function ProveriStavki() As Boolean
        Dim StKolMak As Integer = lstGrupaGrOrg.BrojNaRedici

        Dim StavkiGrOrg() As BazaGrpGrpOrg.GrupiOrg

        Dim Pocetok As Integer
        Dim SledIx As Integer

        Dim Postoi As String
        Dim Tekst As String
        ' Rows are numbered from 1, and each non-empty code is compared with every code in a later
        ' row. For the codes "A", "", "A", rows 1 and 3 match, so the message is shown with "r. 1,
        ' 3" and saving is refused.
        For Pocetok = 1 To StKolMak
            Tekst = lstGrupaGrOrg.Pole("grorg", Pocetok).Trim()
            If Tekst <> "" Then
                For SledIx = Pocetok + 1 To StKolMak
                    Postoi = lstGrupaGrOrg.Pole("grorg", SledIx).Trim
                    If Postoi = Tekst Then
                        Msg.Por("IstiRedovi", "r. " + Pocetok.ToString + ", " + SledIx.ToString())
                        Return False
                    End If
                Next
            End If
        Next
        ' Allocating StKolMak + 1 slots leaves room even when every row is filled; the array is
        ' trimmed to the filled part further down.
        ReDim StavkiGrOrg(StKolMak)

        ' With zero grid rows, the object's member array is left as it was.
        If StKolMak > 0 Then
            Dim AktuelenRed As Integer = -1

            For ix As Integer = 0 To StKolMak - 1
                If lstGrupaGrOrg.Pole("grorg", ix + 1).Trim <> "" Then
                    AktuelenRed += 1
                    StavkiGrOrg(AktuelenRed).Sif_GrOrg = lstGrupaGrOrg.Pole("grorg", ix + 1).Trim
                    ' Sequence numbers count only the filled rows. For the codes "5", "", "7", the
                    ' result is 5 with number 1 and 7 with number 2. Only the code and the number
                    ' are filled in here; the names are not.
                    StavkiGrOrg(AktuelenRed).RbrGrOrg = AktuelenRed + 1
                End If
            Next
            ' If every row is blank, AktuelenRed stays at -1, so the array shrinks to zero
            ' elements instead of keeping blank entries.
            ReDim Preserve StavkiGrOrg(AktuelenRed)
            MojGrpGrOrg.StavkiGrOrg = StavkiGrOrg
        End If

        Return True

    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then
            Return False
        End If
        Return True
    End Function

    Private Sub txtGrupa_GrOrg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrupa_GrOrg.Validated
        MojGrpGrOrg.Grupa_GrOrg = txtGrupa_GrOrg.Text.Trim
    End Sub

    Private Sub txtIme_GrupaGrOrg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme_GrupaGrOrg.Validated
        MojGrpGrOrg.Ime_GrupaGrOrg = txtIme_GrupaGrOrg.Text
        ' Once the name has been accepted, focus moves on to the grid's code editor, so entering
        ' member rows follows directly.
        Me.ActiveControl = txtSifGrOrg
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-orged", "a-pregorg", "-", "a-grorg", "a-pr_gr_orged"}
    End Function

    Protected Overrides Sub CistPregled()
        IzvMatic.PregGrpGrpOrg("G")
    End Sub

End Class
