''' <summary>
''' Parameter form that collects an org unit, a location and a checkbox, then on display fixes a set
''' of Excel export options and hands them with the entered values to IzvMatic.ExportZaVaga.
''' NacrtajEkran builds the controls, DrugoLoad sets the focus, the checkbox caption and the control
''' names, and IzvrsiPrikaz reads those controls to run the export. After confirmation, focus goes
''' back to the org unit field.
''' </summary>
Public Class PodgExpVaga

    Inherits WTrgP.PodgOpst

    Dim PorakaCekajPec As JaviPor

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String

    End Function

    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "PodgExpVaga"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        Dim Font10 As New Font(TekProm.fontTekNum, 10)
        Dim Font10R As New Font(TekProm.fontTek, 10)
        OpstiPodatociForma("meni-toplist", 550, TekProm.FontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'CrtanjeForma
        NovContainer(pnlLev)
        NovGroup(grboxOsn)

        ' The checkbox caption comes from the resource key set in DrugoLoad, not from this layout
        ' call.
        DodPole("prazen", 10, lblSamoPregl, chSamoPregl)
        DodPoleOpis("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPole("plu-sifra", 10, lblLok, txtLok)
        ZavrsiGroup(624)

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chSamoPregl.Text = resTek.GetStrRob("samo-pregled")
        IminjataPostavi()
    End Sub
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtLok.Name = "tLok"
        chSamoPregl.Name = "cSamoPregl"
    End Sub


    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim Toplist As OfficeExcel.ExcelGenerator.ExcelParamStru
        Toplist.SkrijNslRepDali = True
        Toplist.ImeSheet = "Sheet1"
        Toplist.SKRATIPosledniDvaReda = True
        Toplist.KonvPodatociVoMk = True
        Toplist.SkrijRamki = True
        ' The org unit is passed as typed and the location trimmed, with "G", the same code
        ' PregledKadeDef returns.
        IzvMatic.ExportZaVaga(Toplist, "G", txtOrgEd.Text, txtLok.Text.Trim, chSamoPregl.Checked)
    End Sub
End Class
