' Builds a form with organizational unit, date range and style fields, plus an article field on
' the right panel. On confirmation it passes those values, with Excel export settings, to
' IzvAfter.PregKartStil. When the article field is validated, the matching article's AltIme2 is
' loaded into the style field, so choosing an article fills in the style the report uses.
Imports System.Windows.Forms


Public Class PodgPreglKartStil
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Read once when the form is constructed; the trimmed value becomes the first argument of
    ''' PregKartStil.
    ''' </summary>
    Private ExpExcelTivko As String = TekParam.ZemiStr("exp_excel_tivko").Trim

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImaCrystal() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        '=======Opsti podatoci========
        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)
        NadoluTekMe(0.01)
        ' dole se DodPole; koristime kontrola i/ili label; ovde samo kontrola npr. tekst boxovi i sl. 
        ' KAKO: DodPole(<Caption za resource>, <nova visina posle dodadenoto pole>, <objekt od klasata label>, <objekt od klasata kontrolata>) 
        NovGroup(grpBox)
        DodPoleOpis("p-OE", 4, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPole("m-datod", 8, lblDatumOd, txtDatumOd)
        DodPole("m-datdo", 8, lblDatumDo, txtDatumDo)

        DodPole("p-stil", 16, lblStil, txtStil)
        txtStil.Font = New Font(TekProm.fontTekNum, 10, FontStyle.Regular)
        NadoluTekMe(0.5)
        ZavrsiGroup(400)
        NovContainer(pnlDesen)

        NovGroup(grpBoxD)
        DodPoleOpis("stil-od-art", 8, lblArt, txtArt, lblImeArt, 15)
        ZavrsiGroup(400)


        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()

        ' The default range ends today; its start is DatVre.PrvDatumGod applied to today.
        txtDatumDo.Value = Date.Today
        txtDatumOd.Value = DatVre.PrvDatumGod(Date.Today)
        grpKadePrikazi.Visible = False
        DefKontrola()

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Private Sub DefKontrola()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub NaknPoPotv()
        DefKontrola()
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' Only three fields of the structure are set here; the rest keep their default values.
        Dim ExParni As OfficeExcel.ExcelGenerator.ExcelParamStru
        ExParni.SamoVoExcel = "D"
        ExParni.SkrijRepDali = True
        ExParni.ZacuvajVoTisina = True
        ' Only the style text is sent; the article field matters only through the style it copies
        ' in on validation.
        IzvAfter.PregKartStil(ExpExcelTivko, ExParni, "C:\", False, txtDatumOd.Value, txtDatumDo.Value, txtOrgEd.Text.Trim, "", "L", txtStil.Text.Trim)
    End Sub

    Private Sub txtArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArt.Validated
        Dim sArtStr As String = txtArt.Text.Trim
        Dim g As Greski
        ' Empty input is ignored, and the style field stays unchanged when Podigni finds no
        ' existing article.
        If sArtStr <> "" Then
            Dim BazaA As New BazaArtikl()
            If BazaA.Podigni(sArtStr, PodigniOpcii.Postoecki, g) Then
                txtStil.Text = BazaA.AltIme2
            End If
        End If
    End Sub

End Class
