' Builds a parameter form that collects an OrgEd code and a date range, then passes them to
' IzvMater.OstvVoProizPoBrivalin together with KadeIzv. NacrtajEkran lays out the fields,
' DrugoLoad sets the first focus and the start date, and IzvrsiPrikaz hands the entered values to
' the report routine.
Imports System
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Math
Imports WTrgP.ModMaster
Imports WTrgP.ModPrint
Imports WTrgP.Izvestai
Imports WTrgP.ModSoEvenKniz

Public Class PodgOstvVoProizPoBrivalin
    Dim GreskaProv As New ErrorProvider
    Dim lblOrgEd As New Label, lblImeOrgEd As New Label
    ''' <summary>
    ''' lblImeOrgEd is given to the code box here and is also placed beside it in NacrtajEkran.
    ''' </summary>
    WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Dim lblOd As New Label, lblDo As New Label
    WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' GreskaProv is bound to this form before any fields are added.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' The fields are added between NovBezGroup and ZavrsiNovBezGroup, inside the container
        ' opened on pnlLev. DefContainer follows once they are placed.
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
        ' The start date is seeded from DatVre.PrvDatumMesec applied to today's date. txtDo is not
        ' set here, so it keeps the value it was created with.
        txtOd.Value = DatVre.PrvDatumMesec(CDate(Today))
    End Sub
    Protected Overrides Sub NaknPoPotv()
        ' Focus goes back to the OrgEd box, as it does on first load.
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Dim DatOd As String
        DatOd = Convert.ToString(txtOd.Value)
        Dim DatDo As String
        DatDo = Convert.ToString(txtDo.Value)

        ' The Value of each date box is passed directly, not the strings built above, together
        ' with the OrgEd text.
        IzvMater.OstvVoProizPoBrivalin(KadeIzv, txtOrgEd.Text, txtOd.Value, txtDo.Value)

    End Sub


    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged, txtOd.ValueChanged

    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-obr-narac-kup", "a-pnar_odloz_ispor"}
    End Function

End Class
