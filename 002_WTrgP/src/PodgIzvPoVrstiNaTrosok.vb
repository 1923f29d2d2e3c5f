' Gathers the filters for the report built by IzvMater.IzvVrstiTros: an organizational unit, a
' date range, a unit group, a division and a location code. NacrtajEkran stacks these fields
' without a group box. DrugoLoad focuses the unit field and presets the start date, and
' IzvrsiPrikaz sends the trimmed codes and both dates to the report routine.
Imports System.Data.SqlClient

Public Class PodgIzvPoVrstiNaTrosok
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider
	Private lblOrgEd As New Label, lblImeOrgEd As New Label
	Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
	Private lblGrOrg As New Label, lblImeGrOrg As New Label
	''' <summary>
	''' Unlike the other lookup boxes, this one is Public, so code outside the form can read or set
	''' the group code.
	''' </summary>
	Public WithEvents txtGrOrg As New TugaSifra("GrOrg", 6, lblImeGrOrg, True, Nothing)
	Private lblDivizija As New Label, lblImeDivizija As New Label
	Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, Nothing)

	Private lblTrosM As New Label, lblImeTrosM As New Label, txtImeTrosM As New OpstTextBox
	Private WithEvents txtSifTrosM As New TugaSifra("TrosokMesto", 4, lblImeTrosM, Nothing)
	Private lblDatumOd As New Label, lblDatumDo As New Label
	Private WithEvents txtDatum_Od As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatum_Do As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
	Dim sKojIzv As String = ""

	Public Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost, False)
		Me.InitializeComponent()
    End Sub

    Protected Overrides Function ImeInterno() As String
		' The internal name is fixed here; sKojIzv is not appended to it.
		Return ImeNaUserot & "PodgIzvPoVrstiNaTrosok"
    End Function

    Protected Overrides Sub NacrtajEkran()
		GreskaProv.ContainerControl = Me

		OpstiPodatociForma("-", 550, fontTekNum, 9, 880)
		SetirajParamForma(TekProm.TipoviMaski.Gusta)

		Me.NovContainer(pnlLev)
		Me.NovBezGroup()
		Me.NadoluTekMe(0.5)

		Me.DodPoleOpisMe("m-oe", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 30)

		Me.DodPoleMe("m-datod", 9, lblDatumOd, txtDatum_Od)
		Me.DodPoleMe("m-datdo", 9, lblDatumDo, txtDatum_Do)

		Me.DodPoleOpisMe("p-gr_orged", 6, lblGrOrg, txtGrOrg, lblImeGrOrg, 30)
		' The division caption key comes from AltIm.NajdiOpcImeMaska instead of the fixed key used
		' for the other fields.
		Me.DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 6, lblDivizija, txtDivizija, lblImeDivizija, 30)

		Me.DodPoleOpisMe("m-imetrosm", 6, lblTrosM, txtSifTrosM, lblImeTrosM, 30)

		Me.ZavrsiNovBezGroup()
	End Sub

    Protected Overrides Sub DrugoLoad()
		Me.ActiveControl = txtOrgEd
		' Only the start date is preset, to what DatVre.PrvDatumMesec returns for today. The end
		' date keeps the box's default.
		txtDatum_Od.Value = DatVre.PrvDatumMesec(Today.Date)
	End Sub


    Protected Overrides Sub NaknPoPotv()
		Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
		' Codes are trimmed so that padding spaces never reach the report routine. A box left
		' blank passes an empty string.
		IzvMater.IzvVrstiTros(KadeIzv, txtOrgEd.Text.Trim, Me.txtGrOrg.Text.Trim, Me.txtDivizija.Text.Trim, txtSifTrosM.Text.Trim, txtDatum_Od.Value, txtDatum_Do.Value)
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
