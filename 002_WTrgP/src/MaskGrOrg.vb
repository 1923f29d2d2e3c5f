' A form built on MaskOpst that edits one BazaGrOrg record, along with a checked list of related
' units. Several fields are added only when a TekParam setting equals "D", or when Drzava is "BH".
' DodeliOdObj copies the object's values into the controls and ticks the list items found in
' OrgEdinici. Each Validated handler writes one control back to the object. DrugoProveriAkc runs
' the uniqueness and FinIzvKod checks before the record is accepted.
Imports System.Resources

Public Class MaskGrOrg
    Inherits MaskOpst
    Private WithEvents MojGrOrg As BazaGrOrg
    Private WithEvents txtSifra As Kluc
	
    Dim bGridAktiven As Boolean = False
    ''' <summary>
    ''' These settings are read once, when the form instance is created, and decide which optional
    ''' fields NacrtajEkran adds.
    ''' </summary>
    Dim bProizvOpcOrg As String = TekParam.ZemiStr("proizvopcorg")
	
    Dim bFinIzvSys As String = TekParam.ZemiStr("FinIzvSys")
	
    Dim GreskaProv As New ErrorProvider
    Dim lblSifra As New Label
    Dim lblIme As New Label
    Dim lblImeOrg As New Label
    Dim lblEdin As New Label
    Dim lblDaNe As New Label
    Dim lblDaNe2 As New Label
    Private WithEvents txtEdinstvena As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    Dim lblAktivna As New Label
    Dim lblDaNe1 As New Label
    Dim lblGotovPro As New Label
    Private WithEvents txtAktivna As New StrTextBox(1, "ND", False, GreskaProv)
    Private WithEvents txtGotovPro As New StrTextBox(1, "DN", False, GreskaProv)
    Dim lblEdinCeniPl As New Label
    Dim lblOpisEdinCeniPl As New Label
    Private WithEvents txtEdinCeniPl As New StrTextBox(1, "DN", False, GreskaProv)
    Dim lblDaliPogon As New Label
    Private WithEvents txtDaliPogon As New StrTextBox(1, "DN ", False, GreskaProv)
    Dim lblOznaka As New Label
    Private WithEvents txtOznaka As New StrTextBox(10, "", True, Nothing)
    Dim lblDanCena As New Label
    Dim lblOpisDanCena As New Label
	
    Dim lblZaokr_ZC As New Label
    Dim lblOpisZaokr_ZC As New Label
    Private WithEvents txtZaokr_ZC As New StrTextBox(1, "M012345 ", False, GreskaProv)
    Private WithEvents txtDanCena As New StrTextBox(1, "ND", False, GreskaProv)
	
    Dim lblFinIzvKod As New Label
    Private WithEvents txtFinIzvKod As New NumTextBox(True)
	
	
    Dim grboxOsn As New GroupBox
    Dim sPoraka As String = ""
    Private WithEvents lstOrgEd As New OpstChkListBox
    ''' <summary>
    ''' sOrgEd is the form's own copy of the object's unit list; it is used to tick items in
    ''' lstOrgEd.
    ''' </summary>
    Dim sOrgEd() As String
    Dim TrebaArtSurov As String = TekParam.ZemiStr("Art_Surov")
    Dim OrgVoPovekeGrpCeni As String
	
	
    Public Sub New(ByVal LokObj As BazaGrOrg, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        MojGrOrg = LokObj
        ' Only the exact value "D" sets the object's flag; any other value leaves the flag as it
        ' was. DrugoProveriAkc reads this flag.
        OrgVoPovekeGrpCeni = TekParam.ZemiStr("OrgVoPovekeGrpCeni")
        If OrgVoPovekeGrpCeni = "D" Then
            MojGrOrg.OrgVoPovekeGrpCeni = True
        End If
        ' Unlike the key box on the other form, this one has length 6 and takes an extra True
        ' argument.
        txtSifra = New Kluc("GrOrg", 6, MojGrOrg, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub
	
    Protected Overrides Sub NacrtajEkran()
		
        Dim MojFont As System.Drawing.Font = New System.Drawing.Font(TekProm.fontTekNum, 10.0F)
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("p-gr_orged", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
		
        NovGroup(grboxOsn)
		
        DodPole("p-gr_orged", 6, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
		
        ' The tax-price field appears only when "dalidancenacenpooe" is "D", but DodeliOdObj fills
        ' txtDanCena either way.
        DodPole("m-zaedceni", 2, lblEdin, txtEdinstvena, lblDaNe, "m-dod-dane")
        If TekParam.ZemiStr("dalidancenacenpooe") = "D" Then
            DodPole("p-cena_so_danok", 2, lblDanCena, txtDanCena, lblDaNe2, "m-dod-dane")
        End If
		
        If TekParam.Drzava = "BH" Then
            DodPole("m-zaokrZC", 2, lblZaokr_ZC, txtZaokr_ZC, lblOpisZaokr_ZC, "m-opis-zaokrZC")
        End If
		
        DodPole("m-aktiven", 2, lblAktivna, txtAktivna, lblDaNe1, "m-dod-dane")
		
        If TrebaArtSurov = "D" Then
            DodPole("m-gotovpro", 2, lblGotovPro, txtGotovPro)
        End If
		
        DodPoleOpis("m-zaedplanc", 2, lblEdinCeniPl, txtEdinCeniPl, lblOpisEdinCeniPl, 15)
        DodPole("m-ozn", 10, lblOznaka, txtOznaka)
		
        ' The description label gets its text after DodPoleOpis has added it.
        lblOpisEdinCeniPl.Text = resTek.GetStrRob("m-dod-dane")
        If bProizvOpcOrg = "D" Then
            DodPole("m-pogon", 2, lblDaliPogon, txtDaliPogon)
        End If
		
        If bFinIzvSys = "D" Then
            DodPole("fin-izv-kod", 3, lblFinIzvKod, txtFinIzvKod)
        End If
		
        ' The group is closed first so that the unit list is placed outside grboxOsn.
        ZavrsiGroup(624)
        NovBezGroup()
        DodPoleMe("p-OE", 15, lblImeOrg, lstOrgEd)
		
    End Sub
	
    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtSifra
        lstOrgEd.Height = 220
        lstOrgEd.Width += 100
        ' The list is filled with its items here, so that CekirajOdLista has entries to tick.
        lstOrgEd.PopolniLista("OrgEd")
        Me.Height = Me.Height + 20
    End Sub
	
    Protected Overrides Sub OdPocetok()
        MojGrOrg.Odnovo()
        MojGrOrg_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = Me.txtSifra
        End If
    End Sub
	
    Private Sub MojGrOrg_DodeliOdObj() Handles MojGrOrg.DodeliOdObj
		
        With MojGrOrg
            ' The array is sized from the upper bound, and the copy takes UBound+1 elements. For
            ' example, indexes 0 to 4 give 5 slots and 5 copied items, leaving sOrgEd as a
            ' separate array.
            ReDim sOrgEd(UBound(.OrgEdinici))
            txtSifra.Text = .Sif_GrOrg
            txtIme.Text = .ImeGrOrg
            txtEdinstvena.Text = .Edinstvena
            txtAktivna.Text = .Aktivna
            txtGotovPro.Text = .GotovPro
            txtEdinCeniPl.Text = .ZaedPlanCeni
            txtDaliPogon.Text = .DaliPogon
            txtOznaka.Text = .Oznaka
            Array.Copy(.OrgEdinici, sOrgEd, UBound(.OrgEdinici) + 1)
            ' The rounding value is loaded only for "BH", the same condition under which
            ' NacrtajEkran adds its field.
            If TekParam.Drzava = "BH" Then
                txtZaokr_ZC.Text = .Zakor_ZC
            End If
            txtDanCena.Text = .DanCeni
            txtFinIzvKod.Text = Konv.ObjVoStr(.FinIzvKod)
        End With
        ' Ticking happens after the With block, once sOrgEd holds the freshly copied list.
        lstOrgEd.CekirajOdLista(sOrgEd)
		
    End Sub
	
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojGrOrg.ImeGrOrg = txtIme.Text
    End Sub
	
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        ReDim sOrgEd(0)
        sOrgEd = lstOrgEd.DajListaCekirani()
        ' The object's unit list is replaced as a whole by whatever is checked when the list loses
        ' focus.
        MojGrOrg.OrgEdinici = sOrgEd
    End Sub
	
    ''' <summary>
    ''' Returns False to reject the record. The uniqueness check runs only when Edinstvena is "D"
    ''' and OrgVoPovekeGrpCeni is True. If that check fails, the user is asked whether to continue,
    ''' with Ne as the default, and rejection happens only if they decline. For example, Edinstvena
    ''' "D" with the flag False skips the check entirely.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim tmpGreski As Greski
		
        If MojGrOrg.Edinstvena = "D" AndAlso MojGrOrg.OrgVoPovekeGrpCeni Then
            If Not MojGrOrg.ProveriEdinstvena(True, tmpGreski) Then
                If Not Msg.Norrelor("prodolzi", DaNe.Ne, True) Then
                    Return False
                End If
            End If
        End If
		
        ' A FinIzvKod of 0 skips this check. Any other value that fails ProveriSoFinIzvKod rejects
        ' the record without asking the user.
        If MojGrOrg.FinIzvKod <> 0 Then
            If Not MojGrOrg.ProveriSoFinIzvKod(True, tmpGreski) Then
                Return False
            End If
        End If
        Return True
    End Function
	
    Protected Overrides Function MozePreviewNavig() As Boolean
        ' While bGridAktiven is True, navigation preview is refused.
        If bGridAktiven Then
            Return False
        End If
        Return True
    End Function
	
    Protected Overrides Function DefMeniLevo() As String()
        Return (New String() {"a-orged", "a-pregorg", "-", "a-grorg", "a-pr_gr_orged"})
    End Function
	
    Private Sub txtEdinstvena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEdinstvena.Validated
        MojGrOrg.Edinstvena = txtEdinstvena.Text
    End Sub
    Private Sub txtAktivna_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAktivna.Validated
        MojGrOrg.Aktivna = txtAktivna.Text
    End Sub
    Private Sub txtGotovPro_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGotovPro.Validated
        MojGrOrg.GotovPro = txtGotovPro.Text
    End Sub
	
    Private Sub txtEdinCeniPl_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEdinCeniPl.Validated
        MojGrOrg.ZaedPlanCeni = txtEdinCeniPl.Text
    End Sub
	
    Private Sub txtDaliPogon_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliPogon.Validated
        MojGrOrg.DaliPogon = txtDaliPogon.Text
    End Sub
	
    Private Sub txtOznaka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOznaka.Validated
        MojGrOrg.Oznaka = txtOznaka.Text
    End Sub
    Private Sub txtZaokr_ZC_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZaokr_ZC.Validated
        MojGrOrg.Zakor_ZC = txtZaokr_ZC.Text
    End Sub
	
    Private Sub txtDanCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDanCena.Validated
        MojGrOrg.DanCeni = txtDanCena.Text
    End Sub
	
    Private Sub txtFinIzvKod_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFinIzvKod.Validated
        ' The text is converted by Konv.ObjVoInt; a nonzero result triggers the ProveriSoFinIzvKod
        ' check in DrugoProveriAkc.
        MojGrOrg.FinIzvKod = Konv.ObjVoInt(txtFinIzvKod.Text)
    End Sub
	
End Class
