' A selection form for a report: it builds its layout, fills defaults and passes the user's
' choices to IzvFin.SpecKomintNaplata. NacrtajEkran places code ranges, accounts, a date range,
' five check lists and optional parallel-database boxes. DrugoLoad and DrugoLoadPoUserPref then
' fill the lists, dates and default accounts and apply the account privilege. IzvrsiPrikaz reads
' the controls, merges the typed accounts into a quoted list and runs the report. ImeParBaza is
' shared state: it is blanked for one run when the parallel box is off and reloaded afterwards.
Option Strict Off
Option Explicit On 
Partial Public Class PodgSpecKomNaplata
	Inherits WTrgP.PodgOpst
    ''' <summary>
    ''' Comma-separated item lists read from parameters when the form is constructed. DrugoLoad uses
    ''' them to pre-check entries in lstPod1 and lstPod2.
    ''' </summary>
    Private sPodKomint1() As String = Split(TekParam.ZemiStr("PodKomint1"), ",")
    Private sPodKomint2() As String = Split(TekParam.ZemiStr("PodKomint2"), ",")
    ''' <summary>
    ''' A non-blank value makes NacrtajEkran add the two parallel-database checkboxes. IzvrsiPrikaz
    ''' sends this value, or an empty string when chParBaza is unchecked, as the database name.
    ''' </summary>
    Private ImeParBaza As String = TekParam.ZemiStr("Paralelna_Baza")

	Public Sub New(ByVal AktMoznost As String)
		MyBase.New("", AktMoznost)
		InitializeComponent()
	End Sub
	
	Protected Overrides Function ImeInterno() As String
		ImeInterno = ImeNaUserot & "SpecKomNaplata"
	End Function
	
	Protected Overrides Function PregledKadeDef() As String
		PregledKadeDef = "G"
	End Function
	
	Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = ""
	End Function
	
	Protected Overrides Sub NacrtajEkran()
		GreskaProv.ContainerControl = Me
		
		OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
		SetirajParamForma(TekProm.TipoviMaski.Gusta)
		NovContainer(pnlLev)
        NovTabCelAnchorGore(MojTabCel, 390)

        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        '--Od-do
        '--40--6pozic
        NovGroup(grboxKomint, MojTabOsnoven, "p-kup_dob")
        DodPoleOpis("od", 6, lblSifra, txtSifraOd, lblImeSifraOd, 10)
        DodPoleOpis("do", 6, lblSifraDo, txtSifraDo, lblImeSifraDo, 10)
        ZavrsiGroup(390)

        NovGroup(grboxKonta, MojTabOsnoven, "m-kto")
        DodPoleOpis("m-kupuvac", 8, lblKto, txtKto, lblImeKto, 10)
        DodPoleOpis("m-dobavuvac", 8, lblKtoKontra, txtKtoKontra, lblImeKtoKontra, 10)
        DodPole("p-po_izbor", 18, lblKonta, lstKonta)
        NadoluTekMe(1.4)
        ZavrsiGroup(390)

        NovBezGroup()
        '--Od-Do za  datum
        '----------
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        '--Paralelna baza
        '------------------
        '20 poz x cel 'Data Baze'
        If ImeParBaza.Trim <> "" Then
            DodPoleMe("prazen", 20, lblParBaza, chParBaza)
            DodPoleMe("prazen", 20, lblPrikZaedno, chPrikZaedno)
        End If
        ZavrsiNovBezGroup()

        NovTabEden("p-pod_kom", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)

        NovBezGroup()
        'PodKomint1
        DodPoleMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 18, lblPod1, lstPod1)
        NadoluTekMe(5.8)
        DodPoleMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 18, lblPod2, lstPod2)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        DodPoleMe(AltIm.NajdiOpcImeMaska("meni-kdr3"), 18, lblPod3, lstPod3)
        NadoluTekMe(5.3)
        DodPoleMe(AltIm.NajdiOpcImeMaska("podelba4"), 18, lblPod4, lstPod4)
        NadoluTekMe(5.3)
        DodPoleMe(AltIm.NajdiOpcImeMaska("podelba5"), 18, lblPod5, lstPod5)
        ZavrsiNovBezGroup()

        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtSifraOd

        chSite.Text = resTek.GetStrRob("p-check")
        lblch.Top = chSite.Top

        ' Setting txtOd raises txtOd_ValueChanged, which clears chSite. The form therefore checks
        ' chSite on the next line, so it opens with all dates selected.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chSite.CheckState = CheckState.Checked
        ' Fills the extra account list from a stored procedure. Checked items are later returned
        ' already quoted for the report call.
        lstKonta.PopolLstOdProcedura("sp_ListBoxKta", "", "-1")
        lstKonta.Height = lstKonta.Height + 50

        lstPod1.PopolniLista("KDrugo1")
        lstPod2.PopolniLista("KDrugo2")
        lstPod3.PopolniLista("KDrugo3")
        lstPod4.PopolniLista("KDrugo4")
        lstPod5.PopolniLista("KDrugo5")

        lstPod1.Height = 180
        lstPod2.Height = 180
        lstPod3.Height = 160
        lstPod4.Height = 160
        lstPod5.Height = 160

        ' Runs after PopolniLista so that the items to check already exist.
        lstPod1.CekirajOdLista(sPodKomint1)
        lstPod2.CekirajOdLista(sPodKomint2)

        chParBaza.Text = resTek.GetStrRob("p-par_baza")
        chPrikZaedno.Text = resTek.GetStrRob("p-prik_zaedno")


        btnEkran.Checked = True
        IminjataPostavi()
    End Sub
    Protected Overrides Sub DrugoLoadPoUserPref()
        txtKto.Text = TekParam.ZemiStr("DefKonto")
        txtKtoKontra.Text = TekParam.ZemiStr("DefKontoDob")

        ' If the privilege check returns "N", the user keeps the parameter default accounts but
        ' cannot edit them. Any checked extra accounts are cleared and the list is hidden, so only
        ' the defaults reach the report.
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.IzborKonto).Trim = "N" Then
            txtKto.ReadOnly = True
            txtKtoKontra.ReadOnly = True
            lstKonta.Decekiraj()
            lblKonta.Visible = False
            lstKonta.Visible = False
        End If
    End Sub

    Private Sub IminjataPostavi()
        txtKto.Name = "tKto"
        txtKtoKontra.Name = "tKtoKontra"

        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"
        chParBaza.Name = "cParBaza"
        chPrikZaedno.Name = "cPrikZaedno"
        txtDivizija.Name = "tDivizija"
    End Sub
	Protected Overrides Sub NaknPoPotv()
		
		Me.ActiveControl = txtKto
		
	End Sub
	Protected Overrides Function TocnaVisina() As Integer
		TocnaVisina = ZgolemenaVisina(2.9)
	End Function
	Protected Overrides Sub IzvrsiPrikaz()
		Dim Do1, od1 As String
        ' Read before anything else, so the typed accounts are appended after the listed ones.
        Dim sKonta As String = lstKonta.DajCekiraniSoNavodnici
        Dim sPod1 As String = lstPod1.DajCekiraniPoNovo
        Dim sPod2 As String = lstPod2.DajCekiraniPoNovo
        Dim sPod3 As String = lstPod3.DajCekiraniPoNovo
        Dim sPod4 As String = lstPod4.DajCekiraniPoNovo
        Dim sPod5 As String = lstPod5.DajCekiraniPoNovo
        Dim ParBaza, ZedBaza As DaNe
        'ZedBaza property važi samo kada ima vistenska vrednost paralelna baza
        ParBaza = DaNe.Da
        ZedBaza = DaNe.Da
        ' An unchecked parallel box forces both flags to Ne, whatever chPrikZaedno says.
        ' chPrikZaedno can only turn off ZedBaza.
        If chParBaza.Checked = False Then
            ImeParBaza = ""
            ParBaza = DaNe.Ne
            ZedBaza = DaNe.Ne
        End If
        If chPrikZaedno.Checked = False Then
            ZedBaza = DaNe.Ne
        End If
        ' When chSite is checked, od1 and Do1 stay Nothing, so no date bounds are passed.
        If chSite.Checked = False Then
            od1 = Convert.ToString(txtOd.Value)
            Do1 = Convert.ToString(txtDo.Value)
        End If
        'Pre se pobaruva so navodnici, vo izvestaj sekade set sprema std karakteri
        'na linuks ne znam kako ke raboti. Kaj Visual se reprodukuva so ',' i kako takvi se prakjaat na SQL server
        If txtKto.Text <> "" Then
            ' Example: sKonta "'100','200'" with txtKto "120" becomes "'100','200','120'". An
            ' empty list gives "'120'". Single quotes inside the text are doubled.
            If sKonta.Trim <> "" Then
                sKonta = sKonta & ",'" & txtKto.Text.Replace("'", "''") & "'"
            Else
                sKonta = sKonta & "'" & txtKto.Text.Replace("'", "''") & "'"
            End If
        End If
        If txtKtoKontra.Text <> "" Then
            If sKonta.Trim <> "" Then
                sKonta = sKonta & ",'" & txtKtoKontra.Text.Replace("'", "''") & "'"
            Else
                sKonta = sKonta & "'" & txtKtoKontra.Text.Replace("'", "''") & "'"
            End If
        End If
        ' Argument order must match SpecKomintNaplata. The parallel-database values sit between
        ' sPod2 and sPod3.
        IzvFin.SpecKomintNaplata(KadeIzv, txtSifraOd.Text, txtSifraDo.Text, sKonta, od1, Do1, sPod1, sPod2, ImeParBaza, ParBaza, ZedBaza, sPod3, sPod4, sPod5, txtDivizija.Text)
        ' Restores the parameter value so a later run with chParBaza checked uses the real
        ' database name again.
        ImeParBaza = TekParam.ZemiStr("Paralelna_Baza")

    End Sub
	''' <summary>
	''' Picking any start date means a specific range, so the all-dates box is cleared.
	''' </summary>
	Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
		chSite.Checked = False
	End Sub
	''' <summary>
	''' Same reasoning as for txtOd: an edited end date switches off chSite.
	''' </summary>
	Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
		chSite.Checked = False
	End Sub
	Protected Overrides Function DefMeniLevo() As String()
		' Five entries, indexes 0 to 4. The first is an empty string and the others are keys for
		' related actions.
		Dim sRez(4) As String
		sRez(0) = ""
		sRez(1) = "a-kartdob"
		sRez(2) = "a-kartkup"
		sRez(3) = "a-pregkomint"
		sRez(4) = "a-analfindok"
		DefMeniLevo = sRez
	End Function
End Class
