''' <summary>
''' Asks for a range of posting dates and passes it to IzvNal.ExportGLK together with the
''' destination KadeIzv chosen on the base form. The start date defaults to PrvDatumGod of the
''' current moment, and focus returns to the start-date field after each confirmation. Both date
''' fields sit on one line under a single label, with the end field to the right, and the right-hand
''' panel holds no fields.
''' </summary>
Public Class PodgExportGLK
    Inherits PodgOpst

    Dim GreskaProv As New ErrorProvider
    Dim lblDatNalOd As New Label
    Dim lblDatNalDo As New Label
    Shadows WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Shadows WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim grboxOpt As New Windows.Forms.GroupBox

    Protected Overrides Function ImeIzvestaj() As String

    End Function

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call 

    End Sub


    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-brutobilans", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleMe("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleMeDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        ZavrsiNovBezGroup()


        NovContainer(pnlDesen)

        NovBezGroup()
        NadoluTekMe(0.01)

        ZavrsiNovBezGroup()
        DefContainer()


    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtDatNalOd
        txtDatNalOd.Value = PrvDatumGod(Now)
        btnEkran.Checked = True

    End Sub

    Protected Overrides Sub NaknPoPotv()

        Me.ActiveControl = txtDatNalOd

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 400
    End Function


    Protected Overrides Sub IzvrsiPrikaz()

        Dim DatNalO, DatNalD As String

        ' Both dates reach ExportGLK as text produced by Convert.ToString rather than as date
        ' values, so ExportGLK receives whatever format that conversion yields.
        DatNalO = Convert.ToString(txtDatNalOd.Value)
        DatNalD = Convert.ToString(txtDatNalDo.Value)

        IzvNal.ExportGLK(KadeIzv, DatNalO, DatNalD)

    End Sub

    ''' <summary>
    ''' The codes are returned in this order, including the two empty strings, for the base class's
    ''' left-hand menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()

        Return New String() _
            {"a-gknal", _
             "", _
             "a-preglnalog", _
             "a-kartanal", _
             "a-kartsint", _
             "a-pregl_nalozi", _
             "a-brutobilans", _
             "", _
             "a-pregtipnal", _
             "a-ktoan", _
             "h-F8p", _
             "h-F12" _
             }

    End Function

End Class
