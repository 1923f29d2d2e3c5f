' Collects the parameters for one report and runs it. The constructor creates every label,
' TugaSifra code box, date box and the check box before InitializeComponent. NacrtajEkran lays
' them out as a single block in the left panel, and DrugoLoad sets focus, the check-box caption
' and the From date. IzvrsiPrikaz hands the unit code, unit-group code and an optional date pair
' to IzvKomerc.ProdNaplPoDistr. The Validated and ValueChanged handlers keep the two code fields
' mutually exclusive and untick the check box whenever either date changes.
Imports System.ComponentModel
Imports WTrgP.VarGlobConst


Public Class PodgProdNaplPoDistr
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider
    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        lblOrgEd = New Label
        lblImeOrgEd = New Label

        ' The unit code box writes its looked-up name into lblImeOrgEd. The unit-group box below
        ' passes an extra True argument that this one does not.
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

        lblGOrgEd = New Label
        lblGImeOrgEd = New Label

        txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

        lblOd = New Label
        lblDo = New Label

        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

        chSite = New OpstCheckBox
        lblch = New Label

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "PRODA@BA / NAPLATA PO DISTRIBUTERI"
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-anal_fin_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(Me.pnlLev)
        NovBezGroup()
        NadoluTekMe(0.1F)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' The To date sits to the right of the From date and shares lblOd, so both dates have one
        ' caption.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)


        ZavrsiNovBezGroup()
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chSite.Text = resTek.GetStrRob("p-check")

        ' Only From is given a starting value, derived from Now by PrvDatumGod. To keeps its
        ' default.
        txtOd.Value = PrvDatumGod(Now)
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer

        Return ZgolemenaVisina(2.9)
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Dim sOd, sDo As String
        ' When the check box is not ticked, both dates are passed as strings. When it is ticked,
        ' sOd and sDo stay Nothing.
        If chSite.CheckState = False Then
            sOd = Convert.ToString(txtOd.Value) 'datum
            sDo = Convert.ToString(txtDo.Value) 'datum
        End If
        ' The code fields go through as typed. Once one has been validated the other has been
        ' cleared, so an entered code reaches the report in at most one of them.
        IzvKomerc.ProdNaplPoDistr(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, sOd, sDo)
    End Sub
    ''' <summary>
    ''' Editing either date unticks the check box, so choosing a date always brings the date range
    ''' back into use.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        Me.chSite.CheckState = Windows.Forms.CheckState.Unchecked
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' A non-blank unit-group code clears the single-unit code, keeping only one of the two
        ' filters set.
        If txtGOrgEd.Text.Trim <> "" Then Me.txtOrgEd.Text = ""
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' The reverse rule: a non-blank unit code clears the unit-group code.
        If txtOrgEd.Text.Trim <> "" Then Me.txtGOrgEd.Text = ""
    End Sub
End Class
