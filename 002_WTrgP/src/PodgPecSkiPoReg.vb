''' <summary>
''' Collects a filter of region, org unit, document code, a from/to document number range and a
''' from/to date range, then hands it to IzvMater.PecSki3Vo1 together with KadeIzv when the report
''' is shown. NacrtajEkran lays out the fields. DrugoLoad sets the focus, the start date and the
''' checkbox caption, and IzvrsiPrikaz reads the fields at the moment of the call. The chSite
''' checkbox and the two date pickers are linked: checking it sends no dates, and editing either
''' date clears it again.
''' </summary>
Public Class PodgPecSkiPoReg

    '''''''''''''''''
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function

    Protected Overrides Function ImeIzvestaj() As String
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        '--- Opsta postavka ---
        OpstiPodatociForma("p-pr_dev_kalk", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Mala)

        '--- levo --- 
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("m-region", 4, lblRegion, txtRegion, lblImeRegion, 10)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-SifDok", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)
        DodPoleMe("m-brdok", 6, lblBrDok, txtBrDok)
        DodPoleMeDesnoTxt(1, 6, lblBrDok, txtBrDokDo)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)


        DodPoleMe("prazen", 9, lblch, chSite)
        ZavrsiNovBezGroup()

        '--- desno ---
        NovContainer(pnlDesen)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtRegion
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chSite.Text = resTek.GetStrRob("p-check")
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtRegion
    End Sub

    Protected Overrides Function TocnaVisina() As Integer      'vo slucaj da sakame posebno
        Return ZgolemenaVisina(1.5)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim OdDatum As String
        Dim DoDatum As String

        ' When chSite is checked, both date strings stay Nothing, so the report call gets no date
        ' bounds; otherwise each picker's value is passed as its ToString text.
        If chSite.Checked = False Then
            OdDatum = txtOd.Value.ToString
            DoDatum = txtDo.Value.ToString
        End If

        IzvMater.PecSki3Vo1(Me.KadeIzv, txtOrgEd.Text.Trim, txtSifraDok.Text, txtBrDok.Text, txtBrDokDo.Text, OdDatum, DoDatum, txtRegion.Text)

    End Sub

    ''' <summary>
    ''' One handler serves both date pickers, so any date change unchecks chSite and the next show
    ''' is filtered by date again.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged, txtOd.ValueChanged
        chSite.Checked = False
    End Sub



    Protected Overrides Function DefMeniLevo() As String()
        ' An upper bound of 5 gives six slots, 0 through 5, and slot 0 is left empty.
        Dim MeniLevo(5) As String

        MeniLevo(0) = ""
        MeniLevo(1) = "a-pregart"
        MeniLevo(2) = "a-pregkomint"
        MeniLevo(3) = "a-kartart"
        MeniLevo(4) = "a-kartkup"
        MeniLevo(5) = "a-analmatdok"

        Return MeniLevo
    End Function


End Class
