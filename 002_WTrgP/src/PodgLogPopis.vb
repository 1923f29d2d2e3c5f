' Builds a small parameter form that collects an organizational unit, a from/to date pair and an
' "all" checkbox, then passes them to IzvPopis.PreglLogPopis. NacrtajEkran lays out the fields and
' DrugoLoad sets focus, the checkbox caption and control names. IzvrsiPrikaz reads the fields, and
' the ValueChanged handler keeps the checkbox consistent with the dates.
Option Strict On
Public Class PodgLogPopis
    Inherits WTrgP.PodgOpst

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""

    End Function

    Protected Overrides Function ImeInterno() As String
        Return ""

    End Function

    Protected Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = DirectCast(Me, System.Windows.Forms.ContainerControl)
        Me.OpstiPodatociForma("p-kniganasl", 550, TekProm.fontTekNum, 9, 880)
        Me.SetirajParamForma(TekProm.TipoviMaski.Mala)

        Me.NovContainer(Me.pnlLev)
        Me.DodPoleOpisMe("p-OE", 3, Me.lblOe, Me.txtOe, Me.lblImeOe, 15)
        Me.DodPoleMe("datum", 8, Me.lblOd, Me.txtOd)
        ' The "to" date reuses lblOd and is placed to the right of the "from" date, so both dates
        ' sit on one row under a single label.
        Me.DodPoleMeDesnoTxt(1, 8, Me.lblOd, Me.txtDo)
        Me.DodPoleMe("prazen", 12, Me.lblch, Me.chSite)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = Me.txtOe
        Me.chSite.Text = resTek.GetStrRob("p-check")

        Me.btnEkran.Checked = True
        Me.IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        ' The controls get fixed names here, after the layout is built, so any code that finds
        ' them by name sees these names.
        Me.txtOe.Name = "tOrgEd"
        Me.txtOd.Name = "tOd"
        Me.txtDo.Name = "tDo"
        Me.chSite.Name = "cSite"

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.txtOe
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim cDo As String, cOd As String
        ' Dates are read only when chSite is unchecked. When it is checked, cOd and cDo stay
        ' Nothing and are passed on as Nothing.
        If Not Me.chSite.Checked Then
            cOd = Konv.ObjVoStr(Me.txtOd.Value)
            cDo = Konv.ObjVoStr(Me.txtDo.Value)
        End If
        IzvPopis.PreglLogPopis("G", Me.txtOe.Text.Trim, cOd, cDo)
    End Sub

    ''' <summary>
    ''' Changing either date clears chSite, so a date the user has just set is used on the next
    ''' display and not dropped.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        Me.chSite.CheckState = System.Windows.Forms.CheckState.Unchecked
    End Sub
End Class
