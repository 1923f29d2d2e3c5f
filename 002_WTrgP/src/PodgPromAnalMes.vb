' A parameter form for an account-turnover report per organisational unit. When KojIzv is "A" it
' shows the analytic account field, and otherwise the synthetic account field. IzvrsiPrikaz passes
' the unit, both account codes, the period and KojIzv to IzvMater.PromAnalMes. DrugoLoad presets
' the start date, names controls, applies privileges through PrivFilt and selects screen output.
' Periods spanning two calendar years are refused, and leaving the start date recomputes the end
' date.
Partial Public Class PodgPromAnalMes
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider
    Private cPrivFilt As PrivFilt
    Private KojaFirma As String = TekParam.KojaFirma.Trim

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblKto As New Label
    Private lblImeKto As New Label
    ''' <summary>
    ''' Analytic account lookup, placed on the screen only when KojIzv is "A".
    ''' </summary>
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, True, GreskaProv)
    Private lblSKto As New Label
    Private lblSImeKto As New Label
    ''' <summary>
    ''' Synthetic account lookup, placed on the screen for every other KojIzv.
    ''' </summary>
    Private WithEvents txtSKto As New TugaSifra("Sint", 3, lblSImeKto, True, GreskaProv)

    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private grboxOpt As New GroupBox
    Private sKojIzv, sAnalSint As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
    End Function

    Protected Overrides Function ImeInterno() As String
        ' Internal name from the user name, KojIzv and "KartArt", for example "...AKartArt" when
        ' KojIzv is "A".
        Return modPrv.ImeNaUserot & sKojIzv & "KartArt"
    End Function

    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-kart_art", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01F)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, Me.txtOrgEd, lblImeOrgEd, 10)


        ' Exactly "A" selects the analytic field. Any other value, including unset, shows the
        ' synthetic one.
        If Me.sKojIzv = "A" Then
            DodPoleOpisMe("m-kto", 9, lblKto, txtKto, lblImeKto, 10)
        Else
            DodPoleOpisMe("m-kto", 4, lblSKto, txtSKto, lblSImeKto, 10)
        End If

        DodPoleMe("m-datfakt", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd

        ' Only the start date is preset, to DatVre.PrvDatumGod of today.
        txtOd.Value = DatVre.PrvDatumGod(Now)

        IminjataPostavi()
        PostaviPrivFilt()
        btnEkran.Checked = True
    End Sub

    Private Sub IminjataPostavi()
        ' Unlike the buttons alone, the unit field is renamed too. This happens before
        ' PostaviPrivFilt passes the form to RazresiPrivil.
        txtOrgEd.Name = "tOrgEd"
        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Fixed form height, independent of which account field is shown.
        Return 620
    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        Dim sa As String = sKojIzv

        ' Only the years are compared, so a period crossing New Year is rejected before any report
        ' call.
        If txtOd.Value.Year <> txtDo.Value.Year Then
            MsgBox("Periodot mora da bide vo ista godina!")
            Exit Sub
        End If


        ' Both account fields are sent whatever KojIzv is. The hidden one contributes whatever
        ' text it holds.
        IzvMater.PromAnalMes(Me.KadeIzv, txtOrgEd.Text, txtKto.Text, txtSKto.Text, _
        Konv.ObjVoDate(txtOd.Text), Konv.ObjVoDate(txtDo.Text), sa)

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
    ''' Builds a new PrivFilt on each load and applies it to this form for its AktMoznost.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, Me.AktMoznost)
    End Sub

    ''' <summary>
    ''' After the start date is validated, DatVre.DatumDoIntelGLK derives the end date from both
    ''' current values.
    ''' </summary>
    Private Sub txtOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.Validated
        txtDo.Value = DatVre.DatumDoIntelGLK(txtOd.Value, txtDo.Value)
    End Sub

End Class
