''' <summary>
''' A small form built on NorrelorOpst that lays out one labelled text field and exposes that
''' field's text as a Decimal through Popust. NacrtajEkran builds the layout. DrugoLoad then focuses
''' the field and appends a percent suffix to its label, and callers read Popust.
''' </summary>
Public Class NorrelorPopustDok
    Inherits NorrelorOpst

#Region " Nov Ekran "

    Dim GreskaProv As New ErrorProvider
    Protected Overrides Sub NacrtajEkran()

        'Ova treba da ja namesti greskata
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 200, TekProm.fontTekNum, 9, 350)

        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.01)

        DodPoleOpisMe("m-rabat", 6, lblRabatCelDok, txtRabatCelDok, New Label(), 8)

        ZavrsiNovBezGroup()

        DefContainer()

    End Sub 'NacrtajEkran

    Protected Overloads Overrides Sub DrugoLoad()

        Me.ActiveControl = txtRabatCelDok
        lblRabatCelDok.Text = lblRabatCelDok.Text & "(%)"

    End Sub 'DrugoLoad

#End Region

#Region "Konstruktor"

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    ''' <summary>
    ''' Returns the same 200 that NacrtajEkran passes to OpstiPodatociForma.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 200
    End Function

    Public ReadOnly Property Popust() As Decimal
        Get
            ' The text is converted again on every read, so Popust reflects whatever is in the box
            ' at that moment.
            Return Konv.ObjVoDec(txtRabatCelDok.Text)
        End Get
    End Property


End Class 'NorrelorPopustDok
