''' <summary>
''' Builds a parameter form on the PodgOpst base with one txtOrgEd code field and a txtOd/txtDo date
''' range. DrugoLoad presets the start date and output choice. IzvrsiPrikaz passes the raw field
''' values and KadeIzv to IzvMater.PregIzvKrs.
''' </summary>
Public Class PodgIzvKrs
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("p-DatumOd", 8, lblOd, txtOd)
        DodPoleMe("p-DatumDo", 8, lblDo, txtDo)
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' Only txtOd is preset, from PrvDatumMesec applied to today's date. txtDo keeps whatever
        ' value it starts with.
        txtOd.Value = PrvDatumMesec(Date.Today)
        ' Preselects btnEkran, so the form opens with that output choice already set.
        btnEkran.Checked = True
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' The unit code is passed exactly as typed, without trimming.
        IzvMater.PregIzvKrs(KadeIzv, txtOrgEd.Text, txtOd.Value, txtDo.Value)
    End Sub

#Region " Objekti "


    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged

    End Sub

#End Region
    ''' <summary>
    ''' Returns six fixed resource keys for the left-hand menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Lista() As String = {"a-sifr-mas", "a-opermas", "a-pricini-zastoj", _
                                                "a-vnes-def-normi", "a-zastoi", "a-izvzastoi"}

        Return Lista
    End Function
End Class
