' Parameter form for IzvDM5.PrometPoSati, which is always called with the literal "G". It gathers
' a date range, the OrgEd, Patnici and Operatori lookup codes, the txtBrKasa number and a 1 to 24
' value in txtCas. The constructor builds the controls, NacrtajEkran lays them out, DrugoLoad
' seeds the start date and hides grpKadePrikazi, and IzvrsiPrikaz reads everything back. Ticking
' chSite drops the date range, changing a date clears the tick, and txtCas is blanked when it
' holds a value outside 1 to 24.
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports WTrgP.TekProm
Imports WTrgP.Konv
Imports System.Windows.Forms

Public Class PodgPromet_DM5

    ''' <summary>
    ''' Backing field for KojIzv; it is set to an empty string in the constructor and otherwise
    ''' changes only through the property.
    ''' </summary>
    Private sKojIzv As String

    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

	Public Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost, True)

		GreskaProv = New System.Windows.Forms.ErrorProvider
		lblOd = New System.Windows.Forms.Label
		lblDo = New System.Windows.Forms.Label
		txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
		txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
		chSite = New OpstCheckBox
		lblch = New System.Windows.Forms.Label

        lblOrgEd = New System.Windows.Forms.Label
        lblImeOrgEd = New System.Windows.Forms.Label
        ' Only txtOrgEd is given GreskaProv; the Patnici and Operatori lookups receive Nothing in
        ' that position.
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv, False)

        lblPatMan = New System.Windows.Forms.Label
        lblImePatMan = New System.Windows.Forms.Label
        txtPatMan = New TugaSifra("Patnici", 4, lblImePatMan, Nothing, True)

        lblOper = New System.Windows.Forms.Label
        lblImeOper = New System.Windows.Forms.Label
        txtOper = New TugaSifra("Operatori", 6, lblImeOper, Nothing, True)

        lblBrKasa = New System.Windows.Forms.Label

        ' txtBrKasa is built with the NulaKakoBlank option, while txtCas takes the "0+" format
        ' string.
        txtBrKasa = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
        lblCas = New System.Windows.Forms.Label
        txtCas = New NumTextBox("0+")

        sKojIzv = ""

		'This call is required by the Windows Form Designer.
		InitializeComponent()
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = Me

		OpstiPodatociForma("prazen", 550, fontTekNum, 9, 880)
		SetirajParamForma(TipoviMaski.Gusta)
		NovContainer(pnlLev)
		NovBezGroup()

		NadoluTekMe(0.01)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-OE"), 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("man-org"), 3, lblPatMan, txtPatMan, lblImePatMan, 9)

        DodPoleMe("datum", 8, lblOd, txtOd)
		DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
		DodPoleMe("prazen", 10, lblch, chSite)
		NadoluTekMe(0.5)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-operator"), 4, lblOper, txtOper, lblImeOper, 15)
        DodPoleMe("p-br_kasa", 6, lblBrKasa, txtBrKasa)
        DodPoleMe("p-cas", 3, lblCas, txtCas)

		ZavrsiNovBezGroup()
		NovContainer(pnlDesen)
		DefContainer()
	End Sub

	Protected Overrides Sub DrugoLoad()
		Me.ActiveControl = txtOrgEd
		' Unlike the other forms, this passes Now(), which carries the time of day, into
		' PrvDatumGod.
		txtOd.Value = PrvDatumGod(Now())
		chSite.Text = resTek.GetStrRob("p-check")
		grpKadePrikazi.Visible = False
	End Sub

	Protected Overrides Sub NaknPoPotv()
		Me.ActiveControl = txtOrgEd
	End Sub

	Protected Overrides Function TocnaVisina() As Integer
		' The height comes from ZgolemenaVisina(2.8) rather than a fixed pixel count.
		Return ZgolemenaVisina(2.8)
	End Function

	Protected Overrides Sub IzvrsiPrikaz()
		Dim sCas As String = ""

        Dim dtOd As String, dtDo As String

        ' With chSite ticked, dtOd and dtDo stay Nothing and are passed to PrometPoSati as such.
        If chSite.Checked = False Then
            dtOd = txtOd.Value.ToString
            dtDo = txtDo.Value.ToString
        End If

        ' An empty txtCas, including one blanked by txtCas_Validated, leaves sCas as ""; any other
        ' text is passed through SrediSifra with 2.
        If Not txtCas.Text = "" Then
            sCas = SrediSifra(txtCas.Text, 2)
        End If
        IzvDM5.PrometPoSati("G", dtOd, dtDo, txtOrgEd.Text, txtPatMan.Text, sCas, txtOper.Text, txtBrKasa.Text)
    End Sub

	Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged, txtOd.ValueChanged
		chSite.Checked = False
	End Sub

    ''' <summary>
    ''' Runs once the field has validated on losing focus. Any value above 24 or below 1, such as 25
    ''' or 0, is replaced by an empty string, so IzvrsiPrikaz then sends sCas as "".
    ''' </summary>
    Private Sub txtCas_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCas.Validated
        If ObjVoInt(txtCas.Text) > 24 OrElse ObjVoInt(txtCas.Text) < 1 Then
            txtCas.Text = ""
        End If
    End Sub

End Class
