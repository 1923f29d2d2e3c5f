' Gathers filters for a credit report on one parameter screen and passes them to
' IzvEdnost.PreglKredit. NacrtajEkran lays the controls out in the left and right panels,
' DrugoLoad then sizes and fills the check lists and sets the default dates, and IzvrsiPrikaz
' reads every selection and starts the report. All three steps work on the same control instances,
' which are created as fields when the form is built. Editing either date bound clears the check
' box placed beside them.
Option Strict Off
Option Explicit On 
Public Class PodgKredit
	Inherits PodgOpst

	''' <summary>
	''' Forwards AktMoznost to the base form, with an empty first argument and True, before the
	''' designer components are set up.
	''' </summary>
	Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Bound to this form in NacrtajEkran by setting its ContainerControl.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider
	
    Dim lblSifOE As New System.Windows.Forms.Label
    Dim lblImeOE As New System.Windows.Forms.Label
    Dim lblDatum As New System.Windows.Forms.Label
    Dim lblSifra_kor As New System.Windows.Forms.Label
    Dim lblImeKor As New System.Windows.Forms.Label
    Dim lblDatum_Kredit_od As New System.Windows.Forms.Label
    Dim lblDatum_Kredit_Do As New System.Windows.Forms.Label
    Dim lblDAtumPoc_Kredit As New System.Windows.Forms.Label
    Dim lblBroj_rati As New System.Windows.Forms.Label
    Dim lblVkupenProcQualerex As New System.Windows.Forms.Label
    Dim lblNacin_Presm As New System.Windows.Forms.Label
    Dim lblVkupnaGlavnica As New System.Windows.Forms.Label
    Dim lblVkupnaKamata As New System.Windows.Forms.Label
    Dim lblPlatenoVednas As New System.Windows.Forms.Label
    Dim lblPlatenoRati As New System.Windows.Forms.Label
    Dim lblKurs As New System.Windows.Forms.Label
    Dim lblOpisKredit As New System.Windows.Forms.Label
    Dim lblStatusKredit As New System.Windows.Forms.Label
    Dim lblDatum_Sud As New System.Windows.Forms.Label
    Dim lblDatum_SudDo As New System.Windows.Forms.Label
    Dim lblDatum_posl_Opomena As New System.Windows.Forms.Label
    Dim lblDatum_posl_OpomenaDo As New System.Windows.Forms.Label
    Dim lblTip_posl_opomena As New System.Windows.Forms.Label
    Dim lblDatum_odzemeno As New System.Windows.Forms.Label
    Dim lblDatum_OdzemenoDo As New System.Windows.Forms.Label
    Dim lblImeStatus As New System.Windows.Forms.Label
    Dim lblImeOpomena As New System.Windows.Forms.Label
    ''' <summary>
    ''' Each TugaSifra gets a lookup key, a field length and the label that shows the looked-up
    ''' name. Those labels are declared above and initialise first; declared below, they would still
    ''' be Nothing here.
    ''' </summary>
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, Nothing)
    Private WithEvents txtSifra_Kor As New TugaSifra("KartKor", 8, lblImeKor, Nothing)
    Private WithEvents txtDatumOd As New DatumTextBox
    Private WithEvents txtDatumDo As New DatumTextBox
    Private WithEvents txtDatumPoc_Kredit As New DatumTextBox
    Private WithEvents txtBroj_rati As New NumTextBox
    Private WithEvents txtVkupenProcQualerex As New NumTextBox
    Private WithEvents txtNacin_presm As New NumTextBox
    Private WithEvents txtVkupnaGlavnica As New NumTextBox
    Private WithEvents txtVkupnaKamata As New NumTextBox
    Private WithEvents txtPlatenoVednas As New NumTextBox
    Private WithEvents txtPLatenoRati As New NumTextBox
    Private WithEvents txtKurs As New NumTextBox
    Private WithEvents txtOpisKredit As New StrTextBox(1000, "", True, Nothing)
    Private WithEvents txtStatus_kredit As New TugaSifra("KreditStatus", 3, lblImeStatus, Nothing)
    Private WithEvents txtDatum_Sud As New DatumTextBox
    Private WithEvents txtDatum_posl_Opomena As New DatumTextBox
    Private WithEvents txtDatum_Odzemeno As New DatumTextBox
    Private WithEvents txtDatum_SudDo As New DatumTextBox
    Private WithEvents txtDatum_posl_OpomenaDo As New DatumTextBox
    Private WithEvents txtDatum_OdzemenoDo As New DatumTextBox
    Dim lblCh As New System.Windows.Forms.Label
    Dim chSite As New OpstCheckBox
    Dim txtImeArt As New OpstTextBox
    ''' <summary>
    ''' Shows its looked-up name in txtImeArt, which is declared just above so that it already
    ''' exists when this initialiser runs.
    ''' </summary>
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtKolicina As New NumTextBox
    Dim txtDokCena As New NumTextBox
    Dim txtPOsnPren As New OpstTextBox
    Private WithEvents txtKontrSer As New OpstTextBox
    Private WithEvents txtRok As New OpstTextDatum(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim txtRokKontrDali As New OpstTextBox
    Dim grboxOsn As New System.Windows.Forms.GroupBox
    Dim Stavki() As BazaKredit.KreditSta
    Dim sPoraka As String = ""
    Dim Transakcii() As BazaKredit.KreditTra
    Dim lblPopis As New System.Windows.Forms.Label
    Dim txtIDPopis As New TugaSifra("POPIS", 6, lblPopis, Nothing)
    Private WithEvents cmdPrevzMagDok As New System.Windows.Forms.Button
    Dim RokKontrOE As String
    Dim bCenaFormat As String
    Dim strLotoviIma As String
    Dim lblLstStatus As New System.Windows.Forms.Label
    Private WithEvents lstStatus As New OpstChkListBox
    Dim lblLstStatusZatv As New System.Windows.Forms.Label
    Private WithEvents lstStatusZatv As New OpstChkListBox
    Dim grboxKojIzvestaj As New System.Windows.Forms.GroupBox
    Private WithEvents optKratok As New OpstRadioButton
    Private WithEvents optOpsiren As New OpstRadioButton
    Private WithEvents optSoRati As New OpstRadioButton
    Dim lblTipOpom As New System.Windows.Forms.Label
    Private WithEvents lstTipOpom As New OpstChkListBox

    ''' <summary>
    ''' Always reports that the run may be interrupted.
    ''' </summary>
    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' The internal name is the user name followed by "PreglRes", so each user gets a separate
    ''' name.
    ''' </summary>
    Protected Overrides Function ImeInterno() As String


        Return ImeNaUserot & "PreglRes"
    End Function

    Protected Overrides Function ImeIzvestaj() As String

    End Function
    Protected Overrides Sub NacrtajEkran()
        ' Lets the error provider show its markers on this form's controls.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(1)
        ' Code fields sit beside the label that shows the name found for the typed code.
        DodPoleOpisMe("p-OE", 3, lblSifOE, txtSifOE, lblImeOE, 30)
        DodPoleOpisMe("m-sifkor", 8, lblSifra_kor, txtSifra_Kor, lblImeKor, 20)
        NadoluTekMe(1)
        DodPoleMe("m-dat-otv", 8, lblDatum_Kredit_od, txtDatumOd)
        DodPoleMe("do", 8, lblDatum_Kredit_Do, txtDatumDo)
        ' The check box starts checked, and the date handler at the end clears it once a bound is
        ' edited.
        DodPoleMe("prazen", 9, lblCh, chSite)
        chSite.Text = resTek.GetStrRob("p-check")
        chSite.Checked = True
        NadoluTekMe(1)
        ZavrsiNovBezGroup()

        ' The three layout options map to report codes in IzvrsiPrikaz. Checking optKratok makes
        ' the short layout "K" the default.
        NovGroupRadio(grboxKojIzvestaj, pnlLev, "izgled")
        DodPoleRadio("osnoven", optKratok)
		DodPoleRadio("so-rati", optSoRati)
        DodPoleRadio("p-opsiren", optOpsiren)
		optKratok.Checked = True
		ZavrsiGroupRadio(210)
		
        ' The right panel holds the calculation method and the three multi-select lists.
        NovContainer(pnlDesen)
		NovBezGroup()
		NadoluTekMe(1)
		DodPoleMe("m-nacpresm", 5, lblNacin_Presm, txtNacin_presm)
        DodPoleMe("status", 10, lblLstStatus, lstStatus)
        ' Leaves space under the status list before the closed-status list is placed.
        NadoluTekMe(7)
        DodPoleMe("p-zatv", 10, lblLstStatusZatv, lstStatusZatv)
        NadoluTekMe(5)
		DodPoleMe("m-tipopomena", 10, lblTipOpom, lstTipOpom)
		ZavrsiNovBezGroup()
		DefContainer()
	End Sub
 
    Protected Overrides Sub DrugoLoad()

        ' Focus starts on the unit code, the first field of the left panel.
        Me.ActiveControl = txtSifOE
        btnEkran.Checked = True
      lstStatus.Height = 200
        lstStatus.Width = 200
        lstStatusZatv.Height = 150
		lstStatusZatv.Width = 200
		' Both lists come from KreditStatus. The second argument, "1" or "2", selects which
		' entries each list receives.
		lstStatus.PopolniLista("KreditStatus", "1")
		lstStatusZatv.PopolniLista("KreditStatus", "2")
        ' The default range runs from ten years before today to ten years after.
        txtDatumOd.Value = Date.Today.AddYears(-10)
        txtDatumDo.Value = Date.Today.AddYears(10)
        lstTipOpom.Height = 100
        lstTipOpom.Width = 200
		lstTipOpom.PopolniLista("KreditTipOpomena")
    End Sub
 
    ''' <summary>
    ''' Fixed form height, in step with the list heights set in DrugoLoad.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    Protected Overrides Sub NaknPoPotv()
        ' After a confirmation, focus returns to the first field so that a new query can be
        ' entered.
        Me.ActiveControl = txtSifOE

    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' Each list gives its checked entries as one string, which is passed on without being
        ' parsed here.
        Dim sStatusi As String = lstStatus.DajCekiraniPoNovo()
        Dim sStatusiZatv As String = lstStatusZatv.DajCekiraniPoNovo()
        Dim sTipoviOpom As String
        sTipoviOpom = lstTipOpom.DajCekiraniPoNovo()
		Dim sVidIzv As String
        ' "K" holds unless a radio button overrides it: optOpsiren gives "S" and optSoRati gives
        ' "R". Because the options are exclusive, only one branch can apply.
        sVidIzv = "K"
        If optOpsiren.Checked Then
            sVidIzv = "S"
        ElseIf optSoRati.Checked Then
            sVidIzv = "R"
        End If
		' The arguments are positional and must keep PreglKredit's order. The two Date values come
		' from the date bounds, and the reminder, removal and court bounds are passed as raw text.
		IzvEdnost.PreglKredit(KadeIzv, txtSifOE.Text, txtSifra_Kor.Text,chSite.Checked, Me.txtDatumOd.Value, Me.txtDatumDo.Value, _
		txtNacin_presm.Text, Me.txtDatum_posl_Opomena.Text, txtDatum_posl_OpomenaDo.Text, Me.txtDatum_Odzemeno.Text, _
		txtDatum_OdzemenoDo.Text, Me.txtDatum_Sud.Text, Me.txtDatum_SudDo.Text, sStatusi, sTipoviOpom, sVidIzv, sStatusiZatv)
    End Sub

    ''' <summary>
    ''' One handler serves both date bounds. A change to either one unchecks chSite, so an explicit
    ''' range is used instead of the checked option.
    ''' </summary>
    Private Sub txtDatumOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumOd.ValueChanged, txtDatumDo.ValueChanged
        chSite.Checked = False
   End Sub
End Class
