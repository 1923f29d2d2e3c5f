' Collects the parameters for a general-plan report in two variants, chosen through KojIzv: "R"
' gives the plan-realization report and "P" the general-plan overview. NacrtajEkran lays out
' several inputs in one group: a plan code range, a date range, a check box that covers all dates,
' and an article code range. IzvrsiPrikaz passes all these values, with KojIzv, to
' IzvMater.IzvPlanRealiz. The title and the internal name are both built from sKojIzv, so the
' stored variant decides how the form is labelled and kept apart.
#Region " Imports "
Imports System.Drawing
#End Region

Public Class PodgIzvPlanRealiz
	Inherits PodgOpst

#Region " Deklaracii "
	Private GreskaProv As New ErrorProvider
	Private lblPlanOd As New Label, lblImePlanOd As New Label
	Private WithEvents txtPlanOd As New TugaSifra("PlanGener", 6, lblImePlanOd, GreskaProv, True)
	Private lblPlanDo As New Label, lblImePlanDo As New Label
	Private WithEvents txtPlanDo As New TugaSifra("PlanGener", 6, lblImePlanDo, GreskaProv, True)
	Private lblOd As New Label, lblDo As New Label
	Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema), txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
	Private WithEvents chSite As New OpstCheckBox
	Private lblch As New Label
	Private lblArtOd As New Label, lblImeArtOd As New Label
	Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, GreskaProv, True)
	Private lblArtDo As New Label, lblImeArtDo As New Label
	Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, GreskaProv, True)
	Private grboxOsn As New System.Windows.Forms.GroupBox
	''' <summary>
	''' Variant code. It is empty until KojIzv is set, and it is read by ImeIzvestaj, by ImeInterno
	''' and, through KojIzv, by IzvrsiPrikaz.
	''' </summary>
	Dim sKojIzv As String = ""
#End Region

	Public Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost, False)
		Me.InitializeComponent()
	End Sub

	Protected Overrides Function ImeIzvestaj() As String
		' Only "R" and "P" have a title. Any other value, including the initial empty string,
		' reaches End Function without a Return, so the result is Nothing.
		If sKojIzv = "R" Then
			Return "IZVE[TAJ REALIZACIJA NA PLAN"
		ElseIf sKojIzv = "P" Then
			Return "PREGLED NA GENERALEN PLAN"
        End If
	End Function

    Protected Overrides Function ImeInterno() As String
        ' Appending the variant code gives the same user two separate internal names, one for "R"
        ' and one for "P".
        Return ImeNaUserot & sKojIzv
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' The ErrorProvider is attached to this form so it can show its markers beside the form's
        ' controls. The four TugaSifra boxes were built with this same provider.
        GreskaProv.ContainerControl = Me

        Me.OpstiPodatociForma("meni-toplist", 550, fontTekNum, 9, 880)
		Me.SetirajParamForma(TekProm.TipoviMaski.Gusta)

		Me.NovContainer(pnlLev)
		Me.NovGroup(grboxOsn, pnlLev, "prazen")
		Me.DodPoleOpis("plan-od", 6, lblPlanOd, txtPlanOd, lblImePlanOd, 10)
		Me.DodPoleOpis("plan-do", 6, lblPlanDo, txtPlanDo, lblImePlanDo, 10)

		Me.DodPole("m-datod", 8, lblOd, txtOd)
		Me.DodPoleDesnoTxt(1, 8, lblDo, txtDo)

		' The check box gets its caption later, in DrugoLoad, from resTek.
		Me.DodPole("prazen", 12, lblch, chSite)

		Me.DodPoleOpis("p-art_od", 6, lblArtOd, txtArtOd, lblImeArtOd, 10)
		Me.DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)

		Me.ZavrsiGroup(390)
		Me.NovContainer(pnlDesen)
		Me.DefContainer()
	End Sub

    Protected Overrides Sub DrugoLoad()
		Me.ActiveControl = txtPlanOd
		chSite.Text = resTek.GetStrRob("p-check")
    End Sub

    Protected Overrides Sub NaknPoPotv()
		Me.ActiveControl = txtPlanOd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
		' The date values are passed even while chSite is checked and the date boxes are disabled.
		' The check box state goes along as a separate argument.
		IzvMater.IzvPlanRealiz(KadeIzv, txtPlanOd.Text, txtPlanDo.Text, txtOd.Value, txtDo.Value, chSite.Checked, txtArtOd.Text, txtArtDo.Text, KojIzv.ToString)
	End Sub

	''' <summary>
	''' Runs on CheckedChanged. Checking the box disables both date boxes and clearing it enables
	''' them again, so the dates can be edited only while the box is clear.
	''' </summary>
	Private Sub chSite_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSite.CheckedChanged
		Select Case chSite.Checked
			Case True
				txtOd.Enabled = False
				txtDo.Enabled = False
			Case False
				txtOd.Enabled = True
				txtDo.Enabled = True
		End Select
	End Sub

    Public Property KojIzv() As String
        Get
            KojIzv = sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
End Class
