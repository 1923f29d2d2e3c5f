''' <summary>
''' Collects the parameters for the plan-with-discount report and passes them to
''' IzvPlan.PreglPlanRabat: organisational units or a group code for them, a date range, plan name,
''' year, groups, subgroups and a tax flag. The base class drives the form through the overrides.
''' NacrtajEkran lays out the fields, DrugoLoad fills the lists and sets defaults, and IzvrsiPrikaz
''' reads the controls and runs the report. Validated handlers show a reset companion checkbox
''' beside a list or text box once it holds a selection, and hide it otherwise. Changing either date
''' unchecks chSite.
''' </summary>
Public Class PodgPlanRabat
    Inherits PodgOpst


    Public Sub New(ByVal AktMoznost As String)

        ' MyBase.New must be the first statement, so the base form is built before the designer
        ' creates its components.
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

   Dim GreskaProv As New ErrorProvider
   ''' <summary>
   ''' Read once, when the form instance is created; in DrugoLoad the value "L" switches the group
   ''' and subgroup lists to the numeric font.
   ''' </summary>
   Dim KirLatGrPodg As String = TekParam.P_KirLatGrupi

   Protected Overrides Function ImeIzvestaj() As String
        Return "PREGLED NA PLAN SO RABAT"
    End Function

   ''' <summary>
   ''' The first tab gets the organisational units, the group code with its description, the dates,
   ''' plan name and year. The second tab gets the group and subgroup lists, and the right panel
   ''' gets only the tax checkbox. NadoluTekMe leaves vertical space below each tall list.
   ''' </summary>
   Protected Overrides Sub NacrtajEkran()

      GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovTabCelAnchorGore(MojTabCel, 350)
        NovTabEden("p-OE", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        NovBezGroup()
       DodPoleMe("p-OE", 17, lblOrged, lstOrgEd)
        NadoluTekMe(2.5)
      DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

      DodPoleMe("o-datpromet", 8, lblDatOd, txtDatOd)
        ' The end date reuses lblDatOd, so both date boxes sit under one label.
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)
      DodPoleMe("p-ime_plan", 8, lblImePlan, txtImePlan)
        DodPoleMe("m-godina", 4, lblGodina, txtGodina)
        ZavrsiNovBezGroup()

      NovTabEden("Grupa", MojTabProba, MojTabCel)
      NovContainer(MojTabProba)
        NovBezGroup()
      DodPoleMe("Grupa", 17, lblGrupa, lstGrupa)
      NadoluTekMe(2)
      ' The subgroup label key comes from AltIm.NajdiOpcImeMaska instead of a fixed string.
      DodPoleMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 17, lblPGrupa, lstPGrupa)
      NadoluTekMe(2)
        ZavrsiNovBezGroup()

      NovContainer(pnlDesen)
        NovBezGroup()
        DodPoleMe("prazen", 10, lblChSoDanok, chSoDanok)
        ZavrsiNovBezGroup()

      DefContainer()

   End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = lstOrgEd

        chSite.Text = resTek.GetStrRob("p-check")
      lblch.Top = chSite.Top

      txtDatOd.Value = DatVre.PrvDatumGod(Now)

        lstOrgEd.PopolniLista("OrgEd")

      ' If PodrComboPoIme contains "G", groups are filled with ImePaSifra; "P" does the same for
      ' subgroups. A value of "GP" switches both lists.
      If TekParam.PodrComboPoIme.IndexOf("G") >= 0 Then
         lstGrupa.PopolniLista("Grupi", OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
      Else
         lstGrupa.PopolniLista("Grupi")
      End If

        If TekParam.PodrComboPoIme.IndexOf("P") >= 0 Then
            lstPGrupa.PopolniLista("Podgrupi", OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
        Else
            lstPGrupa.PopolniLista("Podgrupi")
        End If
        lstBrand.PopolniLista("DrgPodel")

       lstOrgEd.Height = 100
        lstGrupa.Height = 100
        lstPGrupa.Height = 100
        lstBrand.Height = 100

        chOrged.Text = resTek.GetStrRob("p-kontra")
        ' The "kontra" checkboxes start hidden and appear only through the Validated handlers.
        chOrged.Visible = False

      chSoDanok.CheckState = CheckState.Checked
        chSoDanok.Text = resTek.GetStrRob("p-cena_so_danok")


      chGrupa.Text = resTek.GetStrRob("p-kontra")
        chPGrupa.Text = resTek.GetStrRob("p-kontra")
        chGrupa.Visible = False
        chPGrupa.Visible = False

        chBrand.Visible = False
        chKto.Visible = False
        chKto.Text = resTek.GetStrRob("p-kontra")
        chBrand.Text = resTek.GetStrRob("p-kontra")

      ' The year defaults to one more than the current year.
      txtGodina.Text = (Year(Date.Today) + 1).ToString

      If KirLatGrPodg = "L" Then
         lstPGrupa.Font = New Font(TekProm.fontTekNum, 9, FontStyle.Regular)
         lstGrupa.Font = New Font(TekProm.fontTekNum, 9, FontStyle.Regular)
      End If
   End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtDatOd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim PoveqeMagacini As Boolean = True
        Dim scNizaOrg, sGrupa, sPGrupa, SBrand, Scsd As String
      Dim Sifrata1 As DaNe = DaNe.Da
        Dim MalOpt1, PoGrupa, PoProdMesto, PoArt, PoDob, PoBrand As DaNe

        PoArt = DaNe.Ne : MalOpt1 = DaNe.Ne : PoGrupa = DaNe.Ne : PoDob = DaNe.Ne : PoBrand = DaNe.Ne : PoProdMesto = DaNe.Ne

      ' A non-blank group code takes priority over the checked units. If Podigni returns False,
      ' scNizaOrg is left Nothing and is passed on as such.
      If txtGOrgEd.Text.Trim <> "" Then
         Dim Br As New BazaGrOrg
         Dim GreskiPodig As Greski
         If Br.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, GreskiPodig) Then
            scNizaOrg = Br.DajNizaOrgEd
         End If
      Else
         scNizaOrg = lstOrgEd.DajCekirani
      End If

      sGrupa = lstGrupa.DajCekiraniSoNavodnici()
        sPGrupa = lstPGrupa.DajCekiraniSoNavodnici()
      Scsd = txtDob.Text.Trim

      ' Only the brand list uses DajCekiraniPoNovo, while groups and subgroups use the quoted
      ' form.
      SBrand = lstBrand.DajCekiraniPoNovo

      ' Sifrata1 starts as Da and becomes Ne only when the checkbox is fully Unchecked, so an
      ' Indeterminate state still counts as Da. The report receives the year through
      ' Konv.TxtVoInt, with subgroups placed before groups.
      If chSoDanok.CheckState = CheckState.Unchecked Then Sifrata1 = DaNe.Ne


      ''''' Izvestaj
      IzvPlan.PreglPlanRabat(KadeIzv, Konv.TxtVoInt(txtGodina.Text), txtImePlan.Text, scNizaOrg, sPGrupa, sGrupa, "", SBrand, Sifrata1, txtArtOd.Text, txtArtDo.Text, txtDatOd.Value, txtDatDo.Value)
   End Sub

    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        Proveri(lstOrgEd, chOrged)
    End Sub

    Private Sub lstGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGrupa.Validated
        Proveri(lstGrupa, chGrupa)
    End Sub
    Private Sub lstPGrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPGrupa.Validated
        Proveri(lstPGrupa, chPGrupa)
    End Sub
    Private Sub lstBrand_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstBrand.Validated
        Proveri(lstBrand, chBrand)
    End Sub

    ''' <summary>
    ''' The checkbox is reset and shown when any item in lst is checked, and hidden otherwise. The
    ''' returned flag matches that visibility, and the Validated handlers ignore it.
    ''' </summary>
    Private Function Proveri(ByVal lst As OpstChkListBox, ByVal ch As OpstCheckBox) As Boolean
        If lst.DaliECekirano Then
           ch.CheckState = CheckState.Unchecked
            ch.Visible = True
            Proveri = True
        Else
            ch.Visible = False
            Proveri = False
        End If
    End Function

   Dim sKojIzv As String
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property


    ''' <summary>
    ''' Applies the same show-and-reset rule as Proveri to the group code box and chOrged.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            chOrged.CheckState = CheckState.Unchecked
            chOrged.Visible = True
        Else
            chOrged.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Applies the same rule to txtDob and chKto.
    ''' </summary>
    Private Sub txtDob_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDob.Validated
        If txtDob.Text.Trim <> "" Then
            chKto.CheckState = CheckState.Unchecked
            chKto.Visible = True
        Else
            chKto.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Any edit to either date unchecks chSite.
    ''' </summary>
    Private Sub txtDatOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDatDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub


End Class
