''' <summary>
''' A small dialog that edits an order date and description, seeded from the values given to the
''' constructor. The constructor keeps them in bDatum and bOpis, and NacrtajEkran copies them into
''' the boxes before adding the fields. A parameter decides which caption key the date field uses.
''' </summary>
Public Class NorrelorZaNar
    Inherits NorrelorOpst

    ''' <summary>
    ''' These hold the constructor's values until NacrtajEkran puts them into the controls.
    ''' </summary>
    Dim bDatum As Date
    Dim bOpis As String
    Sub New(ByVal AktMoznost As String, ByVal wDatum As Date, ByVal wOpis As String)
        MyBase.New("", AktMoznost)

        GreskaProv = New System.Windows.Forms.ErrorProvider

        lblDatum = New System.Windows.Forms.Label
        lblOpis = New System.Windows.Forms.Label

        txtDatNar = New DatumTextBox
        txtOpis = New OpstTextBox

        bDatum = wDatum
        bOpis = wOpis

        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

#Region " funkcii "
    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)

        txtDatNar.Value = bDatum
        txtOpis.Text = bOpis
        Dim NazProm As String = "p-dat_naracka"
        ' Only the exact value "D" switches the caption key to m-dat-ispor. Any other value,
        ' including an empty one, keeps p-dat_naracka. The same control is used either way.
        Dim vrDatIspor As String = TekParam.ZemiStr("DatNarDatIspor")
        If vrDatIspor = "D" Then
            NazProm = "m-dat-ispor"
        End If
        DodPoleMe(NazProm, 9, lblDatum, txtDatNar)
        DodPoleMe("m-opis", 15, lblOpis, txtOpis)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Focus starts on the date, the first field placed.
        Me.ActiveControl = txtDatNar
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 250
    End Function

#End Region

End Class
