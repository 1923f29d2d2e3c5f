' A report parameter form built on PodgOpst collects an organizational unit, division, cost
' center, machine and operation code, a date range and a checkbox. It then hands them all to
' IzvPlan.PreglIzvRabSrab. NacrtajEkran lays out the fields, DrugoLoad sets the initial focus,
' caption and start date, and IzvrsiPrikaz forwards each code together with the name shown in its
' lookup label.
Option Strict Off
Option Explicit On 

Imports VB = Microsoft.VisualBasic
Public Class PodgIzvRabSrab
    Inherits PodgOpst
    ''' <summary>
    ''' One error provider is shared by all five code lookup fields, and NacrtajEkran ties it to
    ''' this form as its container.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private SKojIzv As String

    Private lblDatum_Od As New Label
    Private lblDatum_Do As New Label
    Private lblSifra_Oe As New Label
    Private lblSifra_Div As New Label
    Private lblSifra_TrosM As New Label
    Private lblSifra_Rab As New Label
    Private lblSifra_Mas As New Label
    Private lblSif_Oper As New Label
    Private lblImeOe As New Label
    Private lblImeDiv As New Label
    Private lblImeTrosM As New Label
    Private lblImeRab As New Label
    Private lblImeMas As New Label
    Private lblImeOper As New Label
    ''' <summary>
    ''' Each lookup field is given the label that displays the name for its code, and IzvrsiPrikaz
    ''' sends that label's text next to the code.
    ''' </summary>
    Private txtOrged As New TugaSifra("OrgEd", lblImeOe, GreskaProv, True)
    Private txtSifraDiv As New TugaSifra("Divizii", lblImeDiv, GreskaProv, True)
    Private txtSifraTrosM As New TugaSifra("TrosokMesto", lblImeTrosM, GreskaProv, True)
    Private txtSifraMas As New TugaSifra("Masini", lblImeMas, GreskaProv, True)
    Private txtSifraOper As New TugaSifra("Operac", lblImeOper, GreskaProv, True)
    Private WithEvents txtDatumOd As New DatumTextBox
    Private WithEvents txtDatumDo As New DatumTextBox
    Private lblch As New Label
    Private chSite As New OpstCheckBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 220 + 660)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        ' The fields are placed in the left panel, and the right panel is opened empty before
        ' DefContainer completes the layout.
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("m-oe", 3, lblSifra_Oe, txtOrged, lblImeOe, 20)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 6, lblSifra_Div, txtSifraDiv, lblImeDiv, 10)
        DodPoleOpisMe("m-imetrosm", 6, lblSifra_TrosM, txtSifraTrosM, lblImeTrosM, 10)
        DodPoleOpisMe("l-sifr-mas", 6, lblSifra_Mas, txtSifraMas, lblImeMas, 15)
        DodPoleOpisMe("operacija", 6, lblSif_Oper, txtSifraOper, lblImeOper, 15)
        DodPoleMe("m-datod", 10, lblDatum_Od, txtDatumOd)
        DodPoleMe("p-DatumDo", 10, lblDatum_Do, txtDatumDo)

        DodPoleMe("prazen", 9, lblch, chSite)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)

        DefContainer()
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus goes back to the unit field, the same field that gets focus on
        ' load.
        Me.ActiveControl = txtOrged
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' Dates are passed from the date boxes' Value and codes from Text, each paired with the
        ' name from its lookup label.
        IzvPlan.PreglIzvRabSrab("E", txtDatumOd.Value, txtDatumDo.Value, txtOrged.Text, lblImeOe.Text, txtSifraDiv.Text, lblImeDiv.Text, txtSifraOper.Text, lblImeOper.Text, txtSifraMas.Text, lblImeMas.Text, txtSifraTrosM.Text, lblImeTrosM.Text, chSite.Checked)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrged
        chSite.Text = resTek.GetStrRob("p-check")
        chSite.Text = resTek.GetStrRob("site")
        ' The start date defaults to what DatVre.PrvDatumGod returns for the current moment, and
        ' the end date is left as the control sets it.
        txtDatumOd.Value = DatVre.PrvDatumGod(Now)

    End Sub

    Public Property KojIzv() As String
        Get
            KojIzv = SKojIzv
        End Get
        Set(ByVal Value As String)
            SKojIzv = Value
        End Set
    End Property

End Class
