' A report-parameter form that collects a date range and a price-list type and passes them to
' IzvMater.PregledCenovnikAkcija. NacrtajEkran places the type field and the two date boxes in the
' left panel. DrugoLoad then sets the initial focus and the default start date and copies the
' default organisational group, if one is set, into its field. The KojIzv property sets sKojIzv,
' which DrugoLoad reads, so it must be assigned before the form loads to have any effect.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Imports WTrgCom
Partial Public Class PodgPreglAkcija

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'okolu windows-ot
        InitializeComponent()
        'end okolu windows

    End Sub
    Private GreskaProv As New ErrorProvider
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblGOrgEd1 As New Label
    Private lblGImeOrgEd1 As New Label
    Private WithEvents txtGOrgEd1 As New TugaSifra("GrOrg", 6, lblGImeOrgEd1, True, Nothing)
    Private lblSifra_TipC As New Label
    Private lblImeTipPerCen As New Label
    ''' <summary>
    ''' Only this lookup receives GreskaProv, so its validation errors show on this form's
    ''' ErrorProvider.
    ''' </summary>
    Private WithEvents txtTipPerCen As New TugaSifra("TipPerCenovnik", 4, lblImeTipPerCen, GreskaProv)
    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Dim sKojIzv As String
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(pnlLev)
        If sKojIzv = "" Then
        End If

        NovBezGroup()
        NadoluTekMe(0.01F)
        DodPoleOpisMe("m-tippercen", 4, lblSifra_TipC, txtTipPerCen, lblImeTipPerCen, 20)

        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' Places txtDo on the same row to the right of txtOd, reusing lblOd as the row's caption.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        ZavrsiNovBezGroup()

        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()

        ' An empty KojIzv puts the cursor in txtGOrgEd1 when it is on the form; otherwise it goes to txtOd.
        If sKojIzv = "" AndAlso Me.Contains(txtGOrgEd1) Then ' Ako ne doagja od poggroups 
            Me.ActiveControl = txtGOrgEd1
        Else
            Me.ActiveControl = txtOd
        End If
        ' The start date is filled from the current time through DatVre.PrvDatumGod on every load;
        ' the end date is left as it is.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        If TekParam.DefGrOrg <> "" Then
            txtGOrgEd1.Text = TekParam.DefGrOrg
        End If
        If sKojIzv <> "" Then
            ' A non-empty KojIzv also preselects the screen output option.
            btnEkran.Checked = True
        End If
    End Sub

    Protected Overrides Sub NaknPoPotv()
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.2)
    End Function
    Protected Overrides Sub IzvrsiPrikaz()  ' Sub za stampanje na izveshtaj
        Dim dDo As String
        Dim dOd As String
        dOd = Convert.ToString(txtOd.Value)
        dDo = Convert.ToString(txtDo.Value)
        ' The type code text is converted to an integer, and the looked-up type name is passed
        ' along with it; the first argument is always "G".
        IzvMater.PregledCenovnikAkcija("G", dOd, dDo, Konv.TxtVoInt(txtTipPerCen.Text), lblImeTipPerCen.Text)
    End Sub

    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

End Class
