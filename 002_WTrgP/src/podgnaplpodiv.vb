''' <summary>
''' Builds a report screen where a code typed into txtSifNal, a From/To date pair and an "all" check
''' box are collected and passed to IzvFin.NaplataPoDiv. NacrtajEkran lays out the fields in the
''' left panel, and DrugoLoad fills in the defaults. IzvrsiPrikaz sends the choices out, and the
''' date ValueChanged handler keeps the check box in step with the dates.
''' </summary>
Public Class PodgNaplPoDiv
    Inherits PodgOpst

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

    Protected Overrides Function ImeIzvestaj() As String
        Return "NAPLATA PO DIVIZII"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01!)
        DodPoleOpisMe("p-TN", 5, lblSifNal, txtSifNal, lblImeNal, 10)
        DodPoleMe("m-datdok", 8, lblDatOd, txtDatOd)
        DodPoleMeDesnoTxt(1, 8, lblDatDo, txtDatDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifNal
        chSite.Text = resTek.GetStrRob("p-check")
        txtDatOd.Value = PrvDatumGod(Now)
        ' The box is ticked only after the start date is assigned, because any ValueChanged raised
        ' by that assignment would run the handler below and clear it.
        chSite.CheckState = CheckState.Checked
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifNal
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9!)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim DatOd As String = "", DatDo As String = ""
        ' While the box is ticked, both dates stay empty strings and the picker values are
        ' ignored.
        If Not chSite.Checked Then
            DatOd = Convert.ToString(txtDatOd.Value)
            DatDo = Convert.ToString(txtDatDo.Value)
        End If
        IzvFin.NaplataPoDiv(KadeIzv, DatOd, DatDo, txtSifNal.Text)
    End Sub

    ''' <summary>
    ''' Editing either date unticks the box, so IzvrsiPrikaz then passes the chosen range.
    ''' </summary>
    Private Sub txtDatOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatOd.ValueChanged, txtDatDo.ValueChanged
        chSite.Checked = False
    End Sub

End Class
