' A report-parameter form that lays out its filter controls, fills defaults and turns the user's
' choices into one call to IzvNal.SpecMatNal. It overrides hooks from PodgOpst: NacrtajEkran
' builds the layout, DrugoLoad seeds values and the partner-type list, and IzvrsiPrikaz reads the
' control state into arguments. The discount checkbox chRabat stays hidden unless txtVlIz holds
' "I" and the organizational unit typed in txtOrgEd is found with its Nabavni field equal to "P".
Imports ADODB
Public Class PodgSpecMatNal
    Inherits PodgOpst

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-spec_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        ' The left panel holds the direction, partner type, order type, date and number ranges and
        ' the two option checkboxes; the right panel holds the organizational-unit group and the
        ' discount checkbox.
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)

        DodPoleOpisMe("prazen", 2, lblVlIz, txtVlIz, lblOpisVlIz, 15)
        DodPoleMe("p-TipKom", 15, lblTipKomint, lstTipKomint)
        DodPoleOpisMe("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)

        DodPoleMe("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        ' The "to" date sits to the right of the "from" date and shares its label, and the number
        ' range below is laid out the same way.
        DodPoleMeDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPoleMe("prazen", 20, lblch, chSite)

        DodPoleMe("m-brnal", 8, lblBrNalOd, txtBrNalOd)
        DodPoleMeDesnoTxt(1, 8, lblBrNalOd, txtBrNalDo)

        DodPoleMe("prazen", 11, lblPrikStavki, chPrikStavki)
        DodPoleMe("prazen", 18, lblPoOrgEd, chPoOrgEd)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        NovGroup(grboxPodr, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-org_ed_prim", 6, lblPrOrgEd, txtPrOrgEd, lblPrImeOrgEd, 10)
        ZavrsiGroup(400)

        NovBezGroup()
        DodPoleMe("prazen", 11, lblRabat, chRabat)
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtVlIz
        ' "V" maps to VlezIzlez.Vlez in IzvrsiPrikaz; any other text, including an empty box, maps
        ' to Izlez.
        txtVlIz.Text = "V"
        PopolniListi()

        lblOpisVlIz.Text = resTek.GetStrRob("p-lblVI")
        chSite.Text = resTek.GetStrRob("p-check")

        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        chRabat.Text = resTek.GetStrRob("p-odob_rabat")
        ' Hidden at start; only txtVlIz_Validated can make it visible again.
        chRabat.Visible = False
        chPrikStavki.Text = resTek.GetStrRob("p-stavki")

        chPoOrgEd.Text = resTek.GetStrRob("p-po_orged")
    End Sub


    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtVlIz
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2)
    End Function

    Private Sub PopolniListi()
        ' The order of these entries matters, because IzvrsiPrikaz maps the selected index, not
        ' the stored code, to SpecTipKomint.
        Dim dizvori As New ArrayList
        lstTipKomint.Font = New Font(TekProm.fontTekNum, 9)

        With dizvori
            .Add(New ArrListBox(resTek.GetStrRob("m-za_site"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-kupuvac"), "Kupuva~"))
            .Add(New ArrListBox(resTek.GetStrRob("m-dobavuvac"), "Dobavuva~"))
            .Add(New ArrListBox(resTek.GetStrRob("m-prenosnica"), "Prenosnica"))
        End With


        With lstTipKomint
            .DataSource = dizvori
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

        lstTipKomint.BorderStyle = BorderStyle.FixedSingle
        ' Selecting the first entry makes SpecTipKomint.Site the default choice.
        lstTipKomint.SelectedIndex = 0
    End Sub


    Protected Overrides Sub IzvrsiPrikaz()
        Dim dPocDat, dKrajDat As String, VrstiOrgED As DaNe, PokStavki As DaNe, PoOrgEd As DaNe
        Dim TipKomint As SpecTipKomint, VlezIzlez1 As VlezIzlez = VlezIzlez.Izlez, IzvUsp As Boolean = True

        VrstiOrgED = DaNe.Ne : PokStavki = DaNe.Ne : PoOrgEd = DaNe.Ne
        If txtVlIz.Text.Trim = "V" Then VlezIzlez1 = VlezIzlez.Vlez
        ' Index 0 to 3 follow the four entries added in PopolniListi, so index 2, for example,
        ' gives Dobavuvac.
        If lstTipKomint.SelectedIndex = 0 Then
            TipKomint = SpecTipKomint.Site
        ElseIf lstTipKomint.SelectedIndex = 1 Then
            TipKomint = SpecTipKomint.Kupuvac
        ElseIf lstTipKomint.SelectedIndex = 2 Then
            TipKomint = SpecTipKomint.Dobavuvac
        ElseIf lstTipKomint.SelectedIndex = 3 Then
            TipKomint = SpecTipKomint.Prenosnica
        ElseIf lstTipKomint.SelectedIndex = 4 Then
            TipKomint = SpecTipKomint.InterenDokument
        End If
        ' When chSite is checked, empty strings are passed instead of the picked dates.
        If chSite.Checked = False Then
            dPocDat = Convert.ToString(txtDatNalOd.Value) : dKrajDat = Convert.ToString(txtDatNalDo.Value)
        Else
            dPocDat = "" : dKrajDat = ""
        End If
        ' IzvUsp is always True here, so each flag becomes DaNe.Da exactly when its checkbox is
        ' checked.
        If chRabat.Checked = IzvUsp Then VrstiOrgED = DaNe.Da
        If chPrikStavki.Checked = IzvUsp Then PokStavki = DaNe.Da
        If chPoOrgEd.Checked = IzvUsp Then PoOrgEd = DaNe.Da
        IzvNal.SpecMatNal(KadeIzv, VlezIzlez1, TipKomint, txtTipNal.Text.Trim, dPocDat, dKrajDat, txtBrNalOd.Text.Trim, txtBrNalDo.Text.Trim, txtOrgEd.Text.Trim, txtPrOrgEd.Text.Trim, VrstiOrgED, PokStavki, PoOrgEd)

    End Sub

    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalDo.ValueChanged, txtDatNalOd.ValueChanged
        ' Changing either date clears chSite, so the edited range is used instead of the empty
        ' date strings.
        chSite.Checked = False
    End Sub

    Private Sub txtVlIz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVlIz.Validated
        Dim objOrgEd As BazaOrgEd, Grska As Greski
        ' With "I", the unit in txtOrgEd is looked up. If the lookup fails, chRabat keeps whatever
        ' visibility it already had.
        If txtVlIz.Text.Trim = "I" Then
            objOrgEd = New BazaOrgEd
            With objOrgEd
                If .Podigni(txtOrgEd.Text.Trim, PodigniOpcii.Postoecki, Grska) = True Then
                    If Konv.ObjVoStr(objOrgEd.Nabavni).Trim = "P" Then
                        chRabat.Visible = True
                    Else : chRabat.CheckState = CheckState.Unchecked : chRabat.Visible = False
                    End If
                End If
            End With
        Else
            ' Any direction other than "I" clears and hides the checkbox, so a discount choice
            ' from an earlier "I" cannot reach IzvrsiPrikaz.
            chRabat.CheckState = CheckState.Unchecked : chRabat.Visible = False
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' These are the keys for the left-side menu entries; the first entry is an empty string.
        Return New String() {"", "a-ispfakt", "a-kalk", "a-pregtipnal", "a-pregkomint", "a-pregart", "a-pregtipdok"}
    End Function
End Class
