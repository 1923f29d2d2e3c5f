' Collects a unit, an order type and an order number, plus a second unit to compare against, and
' passes all four, trimmed, to IzvMater.SporedbaCeniOdNaracLanvenex. NacrtajEkran places all
' fields in the left panel, DrugoLoad focuses the first unit box, and NaknPoPotv puts focus back
' on it after a confirmation.
Imports System.ComponentModel

Public Class PodgSporCeniNaracLanvenex
    Inherits PodgOpst
    ''' <summary>
    ''' Shared by the two unit lookup boxes only; the order-type box passes Nothing, so it reports
    ''' no errors here.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub
    Private cPrivFilt As PrivFilt
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "PodgSporCeniNaracLanvenex"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblTipNar As New Label
    Private lblImeTipNar As New Label
    Private WithEvents txtTipNar As New TugaSifra("TipNarac", 6, lblImeTipNar, Nothing)
    Private lblBrNar As New Label
    Private WithEvents txtBrNar As New OpstTextBox
    Private lblOrgEdZaSpor As New Label
    Private lblImeOrgEdZaSpor As New Label
    Private WithEvents txtOrgEdZaSpor As New TugaSifra("OrgEd", 6, lblImeOrgEdZaSpor, GreskaProv)
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-prom_art", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.1)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-SifNar", 6, lblTipNar, txtTipNar, lblImeTipNar, 10)
        DodPoleMe("p-br_naracka", 8, lblBrNar, txtBrNar)

        NadoluTekMe(3)
        DodPoleOpisMe("p-OEzapor", 6, lblOrgEdZaSpor, txtOrgEdZaSpor, lblImeOrgEdZaSpor, 10)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        IminjataPostavi()
    End Sub

    ''' <summary>
    ''' Only the first unit box gets a fixed name; the other three fields keep their default names.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        'postavi fokus prvo bidejki messagebox vraka fokus na komponenta od 
        'forma procedurata KesirajPodatoci()    
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' Every field is trimmed first, so a value made only of spaces is passed as an empty string.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        IzvMater.SporedbaCeniOdNaracLanvenex(KadeIzv, _
                                          txtOrgEd.Text.Trim(), txtTipNar.Text.Trim(), txtBrNar.Text.Trim(), txtOrgEdZaSpor.Text.Trim)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()

    End Function

End Class
