' A report parameter form that lays out filter fields in a left and a right panel and, on display,
' hands their values to IzvAfter.NulaProdazba together with Excel export settings. The base class
' drives the order: NacrtajEkran builds the layout, DrugoLoad and NaknPoPotv put the cursor back
' in the organisational-unit box, and IzvrsiPrikaz gathers the inputs. ExpExcelTivko is read once
' per form instance and shared with the display step.
Option Strict On
Option Explicit On 

Imports Microsoft.VisualBasic
Imports System.Windows.Forms

Public Class PodgNulaProdazba

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub
    Private GreskaProv As New ErrorProvider

#Region "Definicija varijabli za tekoven opstinu i drugo..."

    ''' <summary>
    ''' Read and trimmed when the form instance is created, then passed unchanged as the first
    ''' argument of NulaProdazba on every display.
    ''' </summary>
    Private ExpExcelTivko As String = TekParam.ZemiStr("exp_excel_tivko").Trim

#End Region

    Protected Overrides Sub NacrtajEkran()
        ' Attaching the ErrorProvider to this form lets it show error marks beside this form's
        ' controls.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Mala)

        ' Fields added after NovContainer go into that panel, so the organisational unit, dates
        ' and checkbox sit on the left and the filters on the right.
        NovContainer(pnlLev)

        NadoluTekMe(0.01)

        NovGroup(grpBox)

        DodPoleOpis("p-OE", 4, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        DodPole("m-datod", 8, lblDatumOd, txtDatumOd)
        DodPole("m-datdo", 8, lblDatumDo, txtDatumDo)
        DodPole("a-bile-na-zaliha", 8, lblBilZalDatum, txtBilZalDatum)
        DodPoleCheckBox("p-prik_art", chPrikArt)

        NadoluTekMe(0.5)

        ZavrsiGroup(400)

        NovContainer(pnlDesen)

        NovGroup(grpBoxD)

        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)

        DodPoleOpis("Podgrupa", 6, lblPodg, txtPodg, lblImePodg, 10)

        DodPoleOpis("komint", 6, lblKom, txtKom, lblImeKom, 10)

        DodPoleOpis("brend", 4, lblBrands, txtBrand, lblImeBrand, 10)
        DodPole("Lokacija", 10, lblLok, txtLok)

        DodPoleOpis("p-divizija", 10, lblDiv, txtSifraDiv, lblImeDiv, 10)

        NadoluTekMe(0.5)

        ZavrsiGroup(400)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        DefKontrola()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Fixed height of 620 reported to the base form.
        Return 620
    End Function

    Private Sub DefKontrola()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub NaknPoPotv()
        DefKontrola()
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        ' Starts as Ne and becomes Da only when the checkbox is ticked, so an unticked box always
        ' sends Ne.
        Dim PrikNaArt As DaNe
        PrikNaArt = DaNe.Ne
        If chPrikArt.Checked = True Then
            PrikNaArt = DaNe.Da
        End If

        Dim ExportParam As New OfficeExcel.ExcelGenerator.ExcelParamStru
        ExportParam.SamoVoExcel = "D"
        ExportParam.SkrijRepDali = True
        ExportParam.ZacuvajVoTisina = True
        ' Text filters are trimmed so surrounding spaces never reach the report, and "C:\" is
        ' passed as a fixed path argument.
        IzvAfter.NulaProdazba(ExpExcelTivko, ExportParam, "C:\", _
        txtDatumOd.Value, txtDatumDo.Value, txtBilZalDatum.Value, PrikNaArt _
        , txtGr.Text.Trim, txtPodg.Text.Trim, txtKom.Text.Trim _
        , txtBrand.Text.Trim, txtLok.Text.Trim _
        , txtSifraDiv.Text.Trim, txtOrgEd.Text.Trim, _
        txtArtOd.Text.Trim, txtArtDo.Text.Trim)
    End Sub

End Class
