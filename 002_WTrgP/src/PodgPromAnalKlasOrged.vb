' A parameter form for a report by class. The user gives a period, an organisational group code, a
' synthetic account and any number of classes ticked in a check list. IzvrsiPrikaz sends these
' with KojIzv to IzvNal.PromAnalKlasOrgEd. DrugoLoad presets the start date, names the output
' buttons, applies privileges through PrivFilt, selects screen output and fills the class list
' from "Klas". A period spanning two calendar years is refused with a message, and leaving the
' start date recomputes the end date.
Partial Public Class PodgPromAnalKlasOrged
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider
    Private cPrivFilt As PrivFilt
    Private KojaFirma As String = TekParam.KojaFirma.Trim

    Private lblSKto As New Label
    Private lblSImeKto As New Label
    Private WithEvents txtSKto As New TugaSifra("Sint", 3, lblSImeKto, True, GreskaProv)

    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private grboxOpt As New GroupBox

    '''<summary>
    '''Lista so komponenti
    '''</summary>
    Private lblKlasi As New Label
    ''' <summary>
    ''' Filled in DrugoLoad. DajCekirani returns the ticked classes as one string, which goes to the
    ''' report in place of a unit code.
    ''' </summary>
    Private lstKlasi As New OpstChkListBox

    Private sKojIzv, sAnalSint As String

    Private lblGOrgEd As New System.Windows.Forms.Label
    Private lblGImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
    End Function

    ''' <summary>
    ''' The internal name joins the user name, KojIzv and "KartArt". With KojIzv "A" it ends in
    ''' "AKartArt".
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return modPrv.ImeNaUserot & sKojIzv & "KartArt"
    End Function

    Protected Overrides Function PregledKadeDef() As String
        ' "G" is the output target this form offers by default.
        Return "G"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-kart_art", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01F)

        DodPoleMe("m-datnal", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, Me.txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("m-kto", 4, lblSKto, txtSKto, lblSImeKto, 10)
        DodPoleMe("m-klas", 18, lblKlasi, lstKlasi)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        ' The right panel is opened and closed at once with no fields in it.
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = lstKlasi

        txtOd.Value = DatVre.PrvDatumGod(Now)

        ' The buttons are named before PostaviPrivFilt hands the whole form to RazresiPrivil, so
        ' privilege handling sees the new names.
        IminjataPostavi()
        PostaviPrivFilt()
        btnEkran.Checked = True

        ' The height is fixed at 100 before the list is filled.
        lstKlasi.Height = 100
        lstKlasi.PopolniLista("Klas")
    End Sub

    Private Sub IminjataPostavi()
        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = lstKlasi
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim sa As String = sKojIzv
        Dim OE As String

        OE = Me.lstKlasi.DajCekirani

        ' Only the years are compared. A December start with a January end shows the message and
        ' runs nothing, while January to December of one year passes.
        If txtOd.Value.Year <> txtDo.Value.Year Then
            MsgBox("Periodot mora da bide vo ista godina!")
            Exit Sub
        End If


        ' The dates are re-read from the Text of each box through Konv.ObjVoDate rather than taken
        ' from Value.
        IzvNal.PromAnalKlasOrgEd(Me.KadeIzv, OE, Konv.ObjVoDate(txtOd.Text), _
        Konv.ObjVoDate(txtDo.Text), sa, txtSKto.Text, txtGOrgEd.Text)

    End Sub

    Public Property KojIzv() As String
        Get
            Return Me.sKojIzv
        End Get
        Set(ByVal Value As String)
            Me.sKojIzv = Value
        End Set
    End Property


    Protected Overrides Function DefMeniLevo() As String()
    End Function


    ''' <summary>
    ''' A new PrivFilt is created on each load and applied to this form under its AktMoznost.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, Me.AktMoznost)
    End Sub

    ''' <summary>
    ''' Once the start date is validated, the end date is recomputed from both dates by
    ''' DatVre.DatumDoIntelGLK.
    ''' </summary>
    Private Sub txtOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.Validated
        txtDo.Value = DatVre.DatumDoIntelGLK(txtOd.Value, txtDo.Value)
    End Sub

End Class
