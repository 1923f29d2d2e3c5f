''' <summary>
''' Builds a filter form and, on run, passes the entered filter values to IzvKomerc.SporCenPoOrged.
''' NacrtajEkran lays out the fields, DrugoLoad finishes setup after layout by filling the OrgEd
''' list, numbering the labels and renaming controls, and IzvrsiPrikaz reads the controls back.
''' OrgEd values can come from three sources: the txtOrgEd field, the group field txtGOrgEd, or the
''' checked items of lstOrgEd. The Validated handlers clear the other sources whenever one is
''' filled, so normally only one is set when IzvrsiPrikaz chooses among them.
''' </summary>
Public Class PodgSporCenOrgEd
    Inherits PodgOpst

    Private cPrivFilt As PrivFilt

    Public Sub New(ByVal AktMoznost As String)
        ' The base receives an empty first argument plus AktMoznost, and InitializeComponent runs
        ' only after the base constructor has finished.
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub
    Protected Overrides Function ImeInterno() As String
        ' The internal name is ImeNaUserot with the form's fixed name appended.
        Return ImeNaUserot & "PodgSporCenOrgEd"
    End Function
    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        ' Fields are placed in call order inside the current container, and each
        ' NovBezGroup/NovGroup must be closed by its matching Zavrsi call before the next block
        ' starts.
        OpstiPodatociForma("meni-prom_art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        DodPoleMe("prazen", 12, lblSamoRazl, chSamoRazl)

        DodPoleOpisMe("m-orged_ceni", 6, lblOrgEdCeni, txtOrgEdCeni, lblImeOrgEdCeni, 10)

        ZavrsiNovBezGroup()
        ' Only this group uses DodPoleOpis and DodPole rather than the "Me" variants, so the three
        ' OrgEd sources sit together inside it.
        NovGroup(grboxSporedba, pnlLev, "m-orged_sopredba")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("p-OE", 10, lblLstOE, lstOrgEd)

        NadoluTekMe(3.5)
        ZavrsiGroup(400)

        NovBezGroup()

        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        DodPoleOpisMe("m-dobavuvac", 6, lblKom, txtKom, lblImeKom, 10)

        NadoluTekMe(0.5)
        ' These five fields all get the same "komint" caption, and DrugoLoad later appends " 1" to
        ' " 5" to tell them apart.
        DodPoleOpisMe("komint", 6, lblKup1, txtKup1, lblImeKup1, 10)
        DodPoleOpisMe("komint", 6, lblKup2, txtKup2, lblImeKup2, 10)
        DodPoleOpisMe("komint", 6, lblKup3, txtKup3, lblImeKup3, 10)
        DodPoleOpisMe("komint", 6, lblKup4, txtKup4, lblImeKup4, 10)
        DodPoleOpisMe("komint", 6, lblKup5, txtKup5, lblImeKup5, 10)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        NovBezGroup()
        ' These captions come from AltIm.NajdiOpcImeMaska rather than fixed keys, so the label
        ' text can vary with that lookup.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrand, lblImeBrand, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        ' The price OrgEd field gets focus on load, and NaknPoPotv sets the same focus again after
        ' confirmation.
        Me.ActiveControl = txtOrgEdCeni

        chSamoRazl.Text = resTek.GetStrRob("p-samo_razl")

        lstOrgEd.Height = 120
        lstOrgEd.Width = 200
        ' The list is sized and filled here because its control only exists once NacrtajEkran has
        ' run.
        lstOrgEd.PopolniLista("OrgEd")

        grpKadePrikazi.Visible = False

        ' Each caption keeps its resource text, for example "<text>" becomes "<text> 3" for the
        ' third field.
        lblKup1.Text &= " 1"
        lblKup2.Text &= " 2"
        lblKup3.Text &= " 3"
        lblKup4.Text &= " 4"
        lblKup5.Text &= " 5"

        IminjataPostavi()
    End Sub

    ''' <summary>
    ''' Assigns fixed Name values to the listed controls; controls not listed here keep the names
    ''' they already had.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEdCeni.Name = "tOrgEdCeni"
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtKom.Name = "tKom"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        txtLok.Name = "tLok"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtDrugo6.Name = "tDrugo6"
        txtDrugo7.Name = "tDrugo7"
        chSamoRazl.Name = "cSamoRazl"
        txtKup1.Name = "tKup1"
        txtKup2.Name = "tKup2"

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEdCeni
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' The form's height is derived by ZgolemenaVisina from the factor 2.9.
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim lOrgEd As String
        Dim b As DaNe = DaNe.Da
        Dim BazaOrgEd As BazaGrOrg
        Dim Gres As Greski

        ' Priority order is txtOrgEd, then the group in txtGOrgEd, then the checked list items. If
        ' Podigni returns false, lOrgEd keeps txtOrgEd.Text, which is empty on that branch.
        lOrgEd = txtOrgEd.Text
        If txtOrgEd.Text <> "" Then
            lOrgEd = txtOrgEd.Text
        ElseIf txtGOrgEd.Text <> "" And txtOrgEd.Text = "" Then
            BazaOrgEd = New BazaGrOrg
            With BazaOrgEd
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Gres) Then
                    ' For example, with txtOrgEd empty and a group code in txtGOrgEd, the existing
                    ' group is loaded and its DajNizaOrgEd string is used in place of a single
                    ' OrgEd.
                    lOrgEd = .DajNizaOrgEd
                End If
            End With
        Else
            lOrgEd = lstOrgEd.DajCekiraniPoNovo
        End If

        ' The checkbox is converted to the DaNe enum expected by the report call.
        If chSamoRazl.Checked = False Then b = DaNe.Ne Else b = DaNe.Da

        ' Arguments are positional, so their order must stay aligned with the SporCenPoOrged
        ' parameter list; "G" is always passed as the first argument.
        IzvKomerc.SporCenPoOrged("G", txtOrgEdCeni.Text, lOrgEd, txtArtOd.Text, txtArtDo.Text, txtBrand.Text, txtKom.Text, txtGr.Text, txtPodg.Text, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, txtDivizija.Text, b, txtKup1.Text, txtKup2.Text, txtKup3.Text, txtKup4.Text, txtKup5.Text)
    End Sub


    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' A direct OrgEd clears the list checks, the group and all five komint fields.
        If txtOrgEd.Text <> "" Then
            lstOrgEd.Decekiraj()
            txtGOrgEd.Text = ""
            txtKup1.Text = ""
            txtKup2.Text = ""
            txtKup3.Text = ""
            txtKup4.Text = ""
            txtKup5.Text = ""
        End If
    End Sub

	Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
		If txtGOrgEd.Text <> "" Then
			lstOrgEd.Decekiraj()
			txtOrgEd.Text = ""
			txtKup1.Text = ""
			txtKup2.Text = ""
			txtKup3.Text = ""
			txtKup4.Text = ""
			txtKup5.Text = ""
		End If
	End Sub

	''' <summary>
	''' Checking any list item clears both text OrgEd sources and the five komint fields.
	''' </summary>
	Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
		If lstOrgEd.DaliECekirano = True Then
			txtOrgEd.Text = ""
			txtGOrgEd.Text = ""
			txtKup1.Text = ""
			txtKup2.Text = ""
			txtKup3.Text = ""
			txtKup4.Text = ""
			txtKup5.Text = ""
		End If
	End Sub

	''' <summary>
	''' A single handler serves all five komint fields, and if any one of them is filled, every
	''' OrgEd source is cleared.
	''' </summary>
	Private Sub txtKup1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKup1.Validated, txtKup2.Validated, _
		 txtKup3.Validated, txtKup4.Validated, txtKup5.Validated
		If txtKup1.Text <> "" OrElse txtKup2.Text <> "" OrElse txtKup3.Text <> "" OrElse txtKup4.Text <> "" OrElse txtKup5.Text <> "" Then
			lstOrgEd.Decekiraj()
			txtOrgEd.Text = ""
			txtGOrgEd.Text = ""
		End If
	End Sub

    Protected Overrides Function DefMeniLevo() As String()
    End Function
End Class
