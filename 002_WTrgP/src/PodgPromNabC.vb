' Builds a parameter form on PodgOpst and passes its values to IzvMater.PromNabC. NacrtajEkran
' lays out the unit, unit-group, date-range, checkbox and article-range fields, DrugoLoad sets
' focus and defaults, and IzvrsiPrikaz reads the fields and makes the call. Event handlers keep
' the unit and group fields mutually exclusive and keep the checkbox in step with the dates.
Option Strict Off
Option Explicit On
Public Class PodgPromNabC
	Inherits WTrgP.PodgOpst
	#Region "Windows Form Designer generated code "
	Public Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost)
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	#End Region 
    Protected Overrides Function ImeIzvestaj() As String

    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        NovBezGroup()                 'prva grupa
        NadoluTekMe(0.01F)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' The end-date box txtDo is placed beside txtOd and shares lblOd rather than having its
        ' own label.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 15, lblCh, chSite)
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chSite.Text = resTek.GetStrRob("p-check")
        txtOd.Value = PrvDatumGod(Now)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9F)
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim KrDat, OdDat As String
        ' When chSite is checked, both date strings stay Nothing, so no range is passed. Otherwise
        ' the date values are converted to String implicitly under Option Strict Off.
        If chSite.Checked = False Then
            OdDat = txtOd.Value
            KrDat = txtDo.Value
        End If

        IzvMater.PromNabC(KadeIzv, OdDat, KrDat, txtArtOd.Text, txtArtDo.Text, txtOrgEd.Text, txtGOrgEd.Text)
    End Sub

    ''' <summary>
    ''' Entering a unit clears the group and vice versa, so PromNabC never receives both.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub

    ''' <summary>
    ''' Editing either date unchecks chSite, so IzvrsiPrikaz uses the typed range.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub
End Class
