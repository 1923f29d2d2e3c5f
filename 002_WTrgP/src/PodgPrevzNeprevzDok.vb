' Collects the filter values for a listing of documents by their taken-over status and passes them
' to IzvMater.PreglPrevzNeprevzDok. NacrtajEkran builds the left-panel inputs: organizational
' unit, document code, a document-number range, a date range, a checkbox, and three radio options.
' DrugoLoad then sets the captions and default values. IzvrsiPrikaz reads the controls and turns
' the radio choice into a one-letter flag.
Imports VB = Microsoft.VisualBasic
Public Class PodgPrevzNeprevzDok
    Inherits PodgOpst
    Private SKojIzv As String

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        '*******************************************
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01F)
        DodPoleOpisMe("m-oe", 3, lblSifra_Oe, txtOrged, lblImeOe, 20)
        DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblOpisDok, 20)
        ' txtBrDokOd and txtBrDokDo share lblBrDok, so they form one from–to number range on a
        ' single row.
        DodPoleMe("m-brdok", 6, lblBrDok, txtBrDokOd)
        DodPoleMeDesnoTxt(1, 6, lblBrDok, txtBrDokDo)
        DodPoleMe("m-datod", 10, lblDatum_Od, txtDatumOd)
        DodPoleMe("p-DatumDo", 10, lblDatum_Do, txtDatumDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        ZavrsiNovBezGroup()

        ' optSite is checked here, so a fresh form sends an empty status flag unless the user
        ' picks another option.
        NovGroupRadio(grbox, pnlLev, "p-prik")
        DodPoleRadio("prazen", optSite)
        DodPoleRadio("prazen", optPrevz)
        DodPoleRadio("prazen", optNeprevz)
        optSite.Checked = True
        ZavrsiGroupRadio(190)

        NovContainer(pnlDesen)

        DefContainer()
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrged
    End Sub

    ''' <summary>
    ''' Maps the radio choice to the status flag: optPrevz gives "D", optNeprevz gives "N", and
    ''' optSite leaves it "".
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim dokpre As String = ""
        If optPrevz.Checked Then
            dokpre = "D"
        ElseIf optNeprevz.Checked Then
            dokpre = "N"
        End If
        IzvMater.PreglPrevzNeprevzDok("G", _
        txtDatumOd.Value, txtDatumDo.Value, txtOrged.Text, lblImeOe.Text, _
        chSite.Checked, dokpre, txtSifDok.Text, txtBrDokOd.Text, txtBrDokDo.Text)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrged
        chSite.Text = resTek.GetStrRob("p-check")
        chSite.Text = resTek.GetStrRob("site")
        optSite.Text = resTek.GetStrRob("site")
        optPrevz.Text = resTek.GetStrRob("prevzemeni")
        optNeprevz.Text = resTek.GetStrRob("neprevzemeni")
        ' Sets the radio group box 30 units below the checkbox's top edge.
        grbox.Top = chSite.Top + 30
        txtDatumOd.Value = PrvDatumGod(Now)
        btnEkran.Checked = True
    End Sub


    Public Property KojIzv() As String
        Get
            Return SKojIzv
        End Get
        Set(ByVal Value As String)
            SKojIzv = Value
        End Set
    End Property

    ''' <summary>
    ''' If only one bound of the number range is filled, it is copied into the other, so "120" with
    ''' an empty upper bound becomes 120–120. If both bounds are empty or both are filled, nothing
    ''' changes.
    ''' </summary>
    Private Sub txtBrDokDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDokDo.Validated
        If txtBrDokOd.Text <> "" OrElse txtBrDokDo.Text <> "" Then
            If txtBrDokOd.Text = "" Then
                txtBrDokOd.Text = txtBrDokDo.Text
            ElseIf txtBrDokDo.Text = "" Then
                txtBrDokDo.Text = txtBrDokOd.Text
            End If
        End If
    End Sub

End Class
