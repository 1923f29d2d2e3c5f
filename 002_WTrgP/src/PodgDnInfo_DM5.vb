' A report-parameter form built on PodgOpst. NacrtajEkran lays out two panels of fields and
' checkboxes, DrugoLoad sets focus and the start date, and IzvrsiPrikaz reads the controls and
' passes them to IzvDM5. Event handlers keep the choices consistent: weekly mode and the hit-list
' option exclude each other, the column option forces the per-unit option on, the two unit fields
' clear each other, and editing either date unchecks chSite.
Imports WTrgP.ModulKadr
Imports System.Windows.Forms
Imports WTrgP.DatVre

Public Class PodgDnInfo_DM5
    Inherits WTrgP.PodgOpst
    Private sKojIzv As String = ""



    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub
    Protected Overloads Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 550, fontTekNum, 9, 880)
        Me.SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("prazen", 18, lblPoOrged, chPoOrgEd)
        chPoOrgEd.Text = resTek.GetStrRob("p-po_orged")
        DodPoleMe("prazen", 18, lblOrgKoloni, chOrgKoloni)
        chOrgKoloni.Text = resTek.GetStrRob("p-orged_pokol")
        ' The first unit field takes its label from AltIm.NajdiOpcImeMaska rather than from a
        ' fixed key like the group field below it.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-OE"), 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        DodPoleMe("datum", 8, lblOd, txtOd)
        ' txtDo is placed to the right of txtOd and shares the lblOd label, so the two form a
        ' from-to date range.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        chSite.Text = resTek.GetStrRob("p-check")

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(2)
        DodPoleMe("prazen", 18, lblNedelno, chNedelno)
        chNedelno.Text = resTek.GetStrRob("po-nedeli")
        NadoluTekMe(1)
        DodPoleMe("prazen", 12, lblHitLista, chHitLista)
        chHitLista.Text = resOpisi.GetStrRob("rt-hit-lista")
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        Me.txtOd.Value = DatVre.PrvDatumGod(Now)

        grpKadePrikazi.Visible = False
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 400
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        ' eKojNed is used only in the daily branch; the weekly call takes no hit-list argument,
        ' which matches the checkboxes excluding each other.
        Dim eKojNed As DaNe = DaNe.Ne
        If chHitLista.Checked Then
            eKojNed = DaNe.Da
        End If
        If chNedelno.Checked Then
            ' Both branches pass "G" as the first argument and the same date range and chSite
            ' value.
            IzvDM5.NedelenDnevenInfo("G", txtOd.Value, txtDo.Value, chSite.Checked, txtOrgEd.Text, chPoOrgEd.Checked, txtGOrgEd.Text, chOrgKoloni.Checked)
        Else
            IzvDM5.DnevenInfo("G", txtOd.Value, txtDo.Value, chSite.Checked, txtOrgEd.Text, eKojNed, chPoOrgEd.Checked, txtGOrgEd.Text, chOrgKoloni.Checked)
        End If
    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged, txtOd.ValueChanged
        ' Any change to either date clears chSite, so the user must tick it again after adjusting
        ' the range.
        chSite.Checked = False
    End Sub


    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' Filling one unit field clears the other field and its name label, so after validation at
        ' most one of txtOrgEd and txtGOrgEd holds text; emptying a field blanks only its own name
        ' label.
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lblImeOrgEd.Text = ""
        Else
            lblGImeOrgEd.Text = ""
        End If
    End Sub
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' Mirror of the group-field handler, with the roles of the two fields swapped.
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lblGImeOrgEd.Text = ""
        Else
            lblImeOrgEd.Text = ""
        End If

    End Sub

    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
    Private Sub chHitLista_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chHitLista.CheckedChanged
        ' Only checking one of the pair unchecks the other; unchecking does nothing, so both may
        ' be off.
        If chHitLista.Checked Then
            chNedelno.Checked = False
        End If
    End Sub
    Private Sub chNedelno_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNedelno.CheckedChanged
        If chNedelno.Checked Then
            chHitLista.Checked = False
        End If
    End Sub


    Private Sub chPoOrgEd_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPoOrgEd.CheckedChanged
        ' chOrgKoloni depends on chPoOrgEd: unchecking the parent clears it, and checking
        ' chOrgKoloni turns the parent on in its own handler.
        If Not chPoOrgEd.Checked Then
            chOrgKoloni.Checked = False
        End If
    End Sub


    Private Sub chOrgKoloni_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chOrgKoloni.CheckedChanged
        If chOrgKoloni.Checked Then
            chPoOrgEd.Checked = True
        End If
    End Sub
End Class
