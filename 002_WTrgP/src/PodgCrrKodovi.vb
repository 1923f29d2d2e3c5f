' Shows the CRR code overview with two filters, type and level, in a small group box. IzvrsiPrikaz
' trims both values and passes them to IzvMatic.PregCrrKodovi. The window height is the fixed
' value 400 rather than one computed from the fields.
#If Almahahaha Then
#Else
#End If

Partial Public Class PodgCrrKodovi : Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "PREGLED NA CRR KODOVI"
    End Function

    Protected Overrides Sub NacrtajEkran()


        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-art", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Mala)
        NovGroup(grboxOsn)

        DodPole("m-tipcrr", 8, lblTip, txtTip)
        DodPole("m-nivocrr", 5, lblNivo, txtNivo)

        ' Closes the group box with 354 as its parameter.
        ZavrsiGroup(354)

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 400
    End Function

    Protected Overrides Sub DrugoLoad()

        SamoEkran_i_Def()
        Me.ActiveControl = txtTip

    End Sub

    Protected Overrides Sub IzvrsiPrikaz()


        ' Trimming means stray spaces in either box do not change the filter sent.
        IzvMatic.PregCrrKodovi(KadeIzv, txtTip.Text.Trim(), txtNivo.Text.Trim())

    End Sub

End Class

#If Almahahaha Then
#Else
#End If
