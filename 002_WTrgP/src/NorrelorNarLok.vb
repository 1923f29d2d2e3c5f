''' <summary>
''' Collects a code, a document number and a location on a small NorrelorOpst form. The constructor
''' keeps the default code and bSifraPrim, and NacrtajEkran lays out the fields, putting the default
''' code into txtSifNar. When the code is validated, UnvMater.NajdiPoslNar, called with bSifraPrim,
''' fills in the document number. The location field is limited to a fixed set of values.
''' </summary>
Public Class NorrelorNarLok
    Inherits NorrelorOpst

    ''' <summary>
    ''' bDefSifNar is the first text shown in txtSifNar, and bSifraPrim goes with every code lookup.
    ''' </summary>
    Private bDefSifNar, bSifraPrim As String

    Public Sub New(ByVal AktMoznost As String, ByVal wDefSifNar As String, ByVal wSifraPrim As String)

        MyBase.New("", AktMoznost)

        bDefSifNar = wDefSifNar
        bSifraPrim = wSifraPrim
        InitializeComponent()
    End Sub
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        KonfSirinaLevPanel = 600
        OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        Me.Text = modPrv.resTek.GetStrRob("prevzemanje-od-nar")
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(1 / 100)
        ' Set before DodPoleOpisMe registers the field, so the form opens with the default code
        ' already shown.
        txtSifNar.Text = bDefSifNar
        DodPoleOpisMe("m-SifNar", 4, lblSifNar, txtSifNar, lblImeNar, 20)

        DodPoleMe("m-brdok", 12, lblBrDok, txtBrDok)
        DodPoleMe("Lokacija8", 2, lblLokac, txtLokac, lblDodLokac, "izbor-lok-qualerex")

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Focus starts on the document number, since the code usually arrives filled in.
        Me.ActiveControl = txtBrDok
    End Sub
    Protected Overrides Function TocnaVisina() As Integer

        Return 270
    End Function

    Private Sub txtSifNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifNar.Validated
        Dim SifNar As String
        Dim BrDok As Integer
        SifNar = txtSifNar.Text.Trim
        ' An empty code returns at once and leaves txtBrDok as it was.
        If SifNar = "" Then Exit Sub
        BrDok = UnvMater.NajdiPoslNar(bSifraPrim, SifNar)
        ' Only a positive result is shown. Zero or a negative value clears the field so an old
        ' number does not stay, for example when the lookup returns 0.
        If BrDok > 0 Then
            txtBrDok.Text = BrDok.ToString
        Else
            txtBrDok.Text = ""
        End If

    End Sub

    Private Sub txtSifNar_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifNar.Enter
        txtSifNar.SelectAll()
    End Sub

    Private Sub txtLokac_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLokac.Validated
        ' Upper-casing and trimming come before the match, so " s " becomes "S" and is accepted.
        txtLokac.Text = txtLokac.Text.ToUpper.Trim
        Select Case txtLokac.Text
            ' Listed values are kept as they are. Anything else, including an empty field or "8",
            ' is replaced by "S".
            Case "S", "D", "N", "7", "9", "10", "11"
            Case Else
                txtLokac.Text = "S"
        End Select

    End Sub
End Class
