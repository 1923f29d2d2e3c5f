' Collects a per-price-list type, an optional "as of" date and a checked list of organisational
' units, then calls IzvMater.ZalPoPerC. The output target is always "G": PregledKadeDef returns
' it, DrugoLoad hides the output-choice group, and IzvrsiPrikaz passes the literal instead of
' KadeIzv. The date field stays hidden until the checkbox is ticked, and its CheckedChanged
' handler keeps the two in step.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Public Class PodgZalihaPoPerC
    Inherits PodgOpst

#Region "ErrorProvider"
    Dim GreskaProv As New ErrorProvider
#End Region

#Region "Constructor"
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)
        ' Required for Windows Form Designer support
        txtTipPerCen = New TugaSifra("TipPerCenovnik", 4, lblImeTipPerCen, GreskaProv)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call

    End Sub

#End Region

#Region "Metodi"

    ''' <summary>
    ''' Has no Return, so the report name is Nothing.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
    End Function

    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 750, _
        TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("prazen", 17, lblNaDatum, chNaDatum)
        DodPoleMe("datum", 10, lblDatum, txtDatum)
        DodPoleOpisMe("m-tippercen", 4, lblTipPerCen, txtTipPerCen, lblImeTipPerCen, 20)

        DodPoleMe("p-OE", 15, lblLstOE, lstOrgEd)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtTipPerCen
        txtDatum.Visible = False
        lblDatum.Visible = False
        ' The org-unit list is filled from the OrgEd source on every load and given a fixed height
        ' of 120.
        lstOrgEd.PopolniLista("OrgEd")
        lstOrgEd.Height = 120
        chNaDatum.Text = resTek.GetStrRob("p-ceni_na_datum")
        grpKadePrikazi.Visible = False
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtTipPerCen
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.5)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim lstOEWide As String
        Dim daliNa As Boolean = True
        Dim strDatum As String
        ' DajCekirani returns the checked org units as one string, which goes to the report as it
        ' is.
        lstOEWide = lstOrgEd.DajCekirani()
        strDatum = ""
        ' strDatum stays empty when the box is unchecked; when it is checked, it holds
        ' txtDatum.Value converted by ToString.
        If chNaDatum.Checked = daliNa Then
            strDatum = txtDatum.Value.ToString()
        End If
        Call IzvMater.ZalPoPerC("G", lstOEWide, strDatum, txtTipPerCen.Text)
    End Sub
#End Region

#Region "Validiranje"
    'Form Specific

#End Region

    Private Sub chNaDatum_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNaDatum.CheckedChanged
        ' Shows or hides the date and its label together, matching the startup state where both
        ' are hidden.
        txtDatum.Visible = chNaDatum.Checked
        lblDatum.Visible = chNaDatum.Checked
    End Sub
End Class
