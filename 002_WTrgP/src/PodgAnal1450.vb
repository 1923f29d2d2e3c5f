' A report-parameter form that collects an ordering-party code, a bank code, a document-number
' range and two optional date ranges (entry date and due date), then hands them all as strings to
' IzvFin.Analitika1450. NacrtajEkran lays out the fields, DrugoLoad seeds the defaults, and
' IzvrsiPrikaz reads the fields when the report is run. Each date range is paired with an "all"
' check box: the ValueChanged handlers clear that box whenever its dates change, and IzvrsiPrikaz
' only sends the dates whose box is unchecked.
Imports System.Data.OleDb

Partial Public Class PodgAnal1450
    Inherits PodgOpst

    Dim GreskaProv As New ErrorProvider

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'Required by the Windows Form Designer
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub	'New

    Protected Overrides Function ImeInterno() As String
        ' The internal name depends on the user: it is the current user's name with "Anal1450"
        ' appended.
        ImeInterno = modPrv.ImeNaUserot + "Anal1450"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = "ANALITIKA NA DOZNAKI"
    End Function
#End Region

#Region "Dizajn forma"

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        'First screen
        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.5)
        DodPoleOpisMe("p-nalogodavac", 6, lblNal, txtNal, lblImeNal, 10)
        DodPoleOpisMe("m-banka", 6, lblBanka, txtBanka, lblImeBanka, 10)
        DodPoleMe("broj", 5, lblBrDok, txtBrDok)
        ' Each upper-bound field sits to the right of its lower-bound field and shares its label,
        ' so each range takes one row.
        DodPoleMeDesnoTxt(1, 5, lblBrDok, txtBrDokDo)
        DodPoleMe("p-dat_vnes", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        DodPoleMe("p-datdosp", 8, lblValOd, txtValOd)
        DodPoleMeDesnoTxt(1, 8, lblValOd, txtValDo)
        DodPoleMe("prazen", 9, lblchVal, chSiteVal)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)

        DefContainer()

    End Sub	'NacrtajEkran
#End Region	' Dizajn forma

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtNal
        ' Both ranges default to the first day of the current year. The check boxes must be set
        ' after these assignments, because assigning a date raises ValueChanged, which would
        ' uncheck them.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        txtValOd.Value = DatVre.PrvDatumGod(Now)
        chSite.Checked = True
        chSite.Text = resTek.GetStrRob("p-check")
        chSiteVal.Checked = True
        chSiteVal.Text = resTek.GetStrRob("p-check")
        IminjataPostavi()
    End Sub	'DrugoLoad

    Private Sub IminjataPostavi()
        txtBrDok.Name = "tBrDok"
        txtBrDokDo.Name = "tBrDokDo"
        txtNal.Name = "tNal"
        txtBanka.Name = "tBanka"
    End Sub 'IminjataPostavi

    'Overrides PodgOpst - exact height
    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtNal
    End Sub	'NaknPoPotv

    Protected Overrides Sub IzvrsiPrikaz()

        Dim datumOd As String = ""
        Dim datumDo As String = ""
        Dim ValDatumOd As String = ""
        Dim ValDatumDo As String = ""

        ' When "all" is checked, the date strings stay empty. Otherwise the upper date is moved
        ' forward one day before conversion, so a Do date of 31 March is sent as 1 April.
        If chSite.CheckState = CheckState.Unchecked Then
            datumOd = Convert.ToString(txtOd.Value)
            datumDo = Convert.ToString(DateAdd(DateInterval.Day, 1, txtDo.Value))
        End If
        If chSiteVal.CheckState = CheckState.Unchecked Then
            ValDatumOd = Convert.ToString(txtValOd.Value)
            ValDatumDo = Convert.ToString(DateAdd(DateInterval.Day, 1, txtValDo.Value))
        End If
        IzvFin.Analitika1450(KadeIzv, datumOd, datumDo, ValDatumOd, ValDatumDo, txtNal.Text, txtBanka.Text, txtBrDok.Text, txtBrDokDo.Text)

    End Sub 'IzvrsiPrikaz

    ''' <summary>
    ''' Any change to either entry date, whether made by the user or by code, switches off the "all"
    ''' option.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub 'txtOd_ValueChanged

    Private Sub txtValOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtValOd.ValueChanged, txtValDo.ValueChanged
        chSiteVal.Checked = False
    End Sub 'txtValOd_ValueChanged

    Protected Overrides Function DefMeniLevo() As String()
        Dim moznosti() As String = {"a-1450", "a-anal_1450", "h-F8p", "h-F12"}
        Return moznosti
    End Function 'DefMeniLevo 

End Class 'PodgAnal1450
