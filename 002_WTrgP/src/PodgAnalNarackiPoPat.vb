' Collects parameters for an order analysis by GrPat and hands them to IzvMater.AnalNarackiPoPat.
' NacrtajEkran lays out a group code, an order type code and a from/to date pair. DrugoLoad
' prefills the type from the DefSifNar parameter and selects screen output. When the report is
' shown, the dates are sent only if chSite is unchecked, and editing either date unchecks it.
Option Strict Off
Option Explicit On
Public Class PodgAnalNarackiPoPat
	
	Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost)
		txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
		txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
		lblCh = New System.Windows.Forms.Label
		chSite = New OpstCheckBox
		txtTipNar = New TugaSifra("TipNarac", 6, lblImeTipNar, Nothing)
		txtGrPat = New TugaSifra("GrPat", 6, lblImeGrPat, True, Nothing)
		InitializeComponent()
	End Sub

	Protected Overrides Function ImeIzvestaj() As String
	End Function
	
	Protected Overrides Function ImeInterno() As String
        ' Prefixing the user name makes this internal name differ for each user.
        Return modPrv.ImeNaUserot & "AnalNaracPoPat"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01F)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-gr_pat"), 5, lblGrPat, txtGrPat, lblImeGrPat, 10)
        DodPoleOpisMe("Sifra", 6, lblTipNar, txtTipNar, lblImeTipNar, 10)
        DodPoleMe("datum", 8, lblOd, txtOd)
        ' Puts txtDo to the right of txtOd on the same date row, so both share lblOd.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtGrPat
        chSite.Text = modPrv.resTek.GetStrRob("p-check")
        btnEkran.Checked = True
        txtTipNar.Text = Konv.ObjVoStr(TekParam.ZemiInt("DefSifNar"))
        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        txtGrPat.Name = "tGrPat"
        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"
        txtTipNar.Name = "tTipNar"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus returns to the group field, as on load.
        ActiveControl = txtGrPat
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 400
    End Function

	Protected Overrides Sub IzvrsiPrikaz()
		Dim pOd, dOd As String
        ' If chSite is checked, both dates stay Nothing, so the report gets no date limits. Note
        ' that dOd takes txtOd and pOd takes txtDo.
        If chSite.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            dOd = Convert.ToString(txtOd.Value)
            pOd = Convert.ToString(txtDo.Value)
        End If
		IzvMater.AnalNarackiPoPat(KadeIzv, txtTipNar.Text.Trim, dOd, pOd, txtGrPat.Text)
	End Sub

	''' <summary>
	''' Handles both date boxes, so any date edit clears chSite and IzvrsiPrikaz then uses the
	''' range.
	''' </summary>
	Private Sub txtOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = System.Windows.Forms.CheckState.Unchecked
	End Sub
End Class
