''' <summary>
''' A parameter form whose report depends on KojIzv, which the caller sets. For "rab" or "plan"
''' IzvPlan produces one of two reports from the same arguments; any other value, including an unset
''' one, produces nothing. The layout holds six code fields, each paired with a name label, plus a
''' from/to date range. Each code goes to the report together with its displayed name.
''' </summary>
Public Class PodgRabPoOper
    Inherits WTrgP.PodgOpst

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub
#End Region

    ''' <summary>
    ''' Holds Nothing until KojIzv is assigned and is read only by IzvrsiPrikaz.
    ''' </summary>
    Private SKojIzv As String

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function


    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)

        DodPoleOpisMe("m-oe", 3, lblSifra_Oe, txtOrged, lblImeOe, 20)
        ' The caption key for this field is looked up through AltIm.NajdiOpcImeMaska rather than
        ' given as a literal.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 6, lblSifra_Div, txtSifraDiv, lblImeDiv, 10)
        DodPoleOpisMe("m-imetrosm", 6, lblSifra_TrosM, txtSifraTrosM, lblImeTrosM, 10)
        DodPoleOpisMe("m-sifrab", 6, lblSifra_Rab, txtSifraRab, lblImeRab, 15)
        DodPoleOpisMe("l-sifr-mas", 6, lblSifra_Mas, txtSifraMas, lblImeMas, 15)
        DodPoleOpisMe("operacija", 6, lblSif_Oper, txtSifraOper, lblImeOper, 15)

        DodPoleMe("m-datod", 10, lblDatum_Od, CType(txtDatumOd, Control))
        DodPoleMe("p-DatumDo", 10, lblDatum_Do, CType(txtDatumDo, Control))

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrged
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        ' Both branches pass "G" and the date values, followed by code and name pairs in an order
        ' that differs from the screen order: org unit, division, operation, machine, cost centre,
        ' worker.
        If SKojIzv = "rab" Then
            IzvPlan.PreglRabPoOper("G", txtDatumOd.Value, txtDatumDo.Value, txtOrged.Text, lblImeOe.Text, txtSifraDiv.Text, _
                                   lblImeDiv.Text, txtSifraOper.Text, lblImeOper.Text, txtSifraMas.Text, lblImeMas.Text, _
                                   txtSifraTrosM.Text, lblImeTrosM.Text, txtSifraRab.Text, lblImeRab.Text)
        ElseIf SKojIzv = "plan" Then
            IzvPlan.PreglPlanRabPoOper("G", txtDatumOd.Value, txtDatumDo.Value, txtOrged.Text, lblImeOe.Text, txtSifraDiv.Text, _
                                   lblImeDiv.Text, txtSifraOper.Text, lblImeOper.Text, txtSifraMas.Text, lblImeMas.Text, _
                                   txtSifraTrosM.Text, lblImeTrosM.Text, txtSifraRab.Text, lblImeRab.Text)

        End If

    End Sub

    ''' <summary>
    ''' Must be assigned before the report is run, or IzvrsiPrikaz does nothing.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            KojIzv = SKojIzv
        End Get
        Set(ByVal Value As String)
            SKojIzv = Value
        End Set
    End Property
End Class
