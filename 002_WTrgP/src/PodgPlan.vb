''' <summary>
''' Collects parameters for a plan report and passes them to IzvPlan.PreglPlanPoMes; sKojIzv, set
''' through KojIzv, picks the variant. "PPL" changes the title, drops the article and sort fields
''' and sets the ssu flag, "PPM" adds a quantity/SSU radio group, and any other value gives the
''' entered-plans view. The left panel holds the org unit, the months, the year and the plan name.
''' The right panel offers a group code or a checklist of org units. IzvrsiPrikaz reduces these
''' choices to a year, a month string, an org unit string and a sort order before making the call.
''' </summary>
Public Class PodgPlan
    Inherits PodgOpst

#Region "Пол,глобални- општи промелниви"

    ' Основни контроли од кои зависи работата на формата
    Private GreskaProv As New System.Windows.Forms.ErrorProvider()
    Private lblOrgEd As New System.Windows.Forms.Label()
    Private lblImeOrgEd As New System.Windows.Forms.Label()
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd As New System.Windows.Forms.Label()
    Private lblGImeOrgEd As New System.Windows.Forms.Label()
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblLstOE As New System.Windows.Forms.Label()
    Private lstOrgEd As New WTrgP.OpstChkListBox()
    Private grboxOrgEd As New System.Windows.Forms.GroupBox()

    Private lblArt As New System.Windows.Forms.Label()
    Private lblImeArt As New System.Windows.Forms.Label()
    Private WithEvents txtArt As New TugaSifra("KatArt", 10, lblImeArt, Nothing)

    Private lblGodina As New System.Windows.Forms.Label()
    Private WithEvents txtGodina As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblMesec As New System.Windows.Forms.Label()
    Private WithEvents lstMesec As New WTrgP.OpstChkListBox
    Private lblPodr As New System.Windows.Forms.Label()
    Private WithEvents lstPodr As New OpstListBox()
    Private lblImePlan As New System.Windows.Forms.Label()
    Private txtImePlan As New WTrgP.OpstTextBox()
    Private optSSU As New WTrgP.OpstRadioButton
    Private optKolic As New WTrgP.OpstRadioButton
    Private grboxOpt As New System.Windows.Forms.GroupBox()
    ''' <summary>
    ''' Starts as "", so until KojIzv is set, the title and layout are those of the entered-plans
    ''' view.
    ''' </summary>
    Private sKojIzv As String = "" 'Се чита и се топи

#End Region

#Region "Пол,глобални-форма"
    'Податоци за формата

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost, True)
        ' Add any initialization after the InitializeComponent() call
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        If sKojIzv = "PPL" Then 'ppl да означи: преглед на планови по месеци (не е прегл на внесени планови)
            Return "PREGLED NA PLAN PO MESECI"
        Else
            Return "PREGLED NA VNESENI PLANOVI"
        End If
    End Function

    Protected Overrides Function ImeInterno() As String

        ' The internal name joins the user name, the variant and "Plan", so each user and variant
        ' gets its own name.
        Return modPrv.ImeNaUserot & sKojIzv & "Plan"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("p-mes_god", 10, lblMesec, lstMesec)
        ' The year field is placed right of the month list here, and DrugoLoad moves it again
        ' after it resizes the list.
        DodPoleMeDesnoTxt(1, 6, lblGodina, txtGodina)
        NadoluTekMe(2)
        ' "PPL" omits the article field, but IzvrsiPrikaz still passes txtArt.Text, which stays
        ' empty when the field is not shown.
        If sKojIzv <> "PPL" Then ' Вклучувај арт само за прегл вне план
            DodPoleOpisMe("p-art", 6, lblArt, txtArt, lblImeArt, 10)
        End If

        DodPoleMe("p-ime_plan", 8, lblImePlan, txtImePlan)
        If sKojIzv <> "PPL" Then 'Не овозможувај за преглед на план по месеци (PPL)
            DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        End If
        ZavrsiNovBezGroup()

        ' Only "PPM" shows the radio group; DrugoLoad checks optSSU for every variant, so outside
        ' "PPM" Pri always ends up as PrikaziSto.SSU.
        If sKojIzv = "PPM" Then
            NovGroupRadio(grboxOpt, pnlLev, "vnes_vo")
            DodPoleRadio("p-kolicina", optKolic)
            DodPoleRadio("p-ssu", optSSU)
            ZavrsiGroupRadio(190)
        End If

        NovContainer(pnlDesen)
        NovGroup(grboxOrgEd, "p-OE")
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("p-po_izbor", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(2)
        ZavrsiGroup(390)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd

        ' The org unit checklist is sized before it is filled.
        lstOrgEd.Height = 100
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")
        PopolniListi()
        PopolniMeseci()

        ' Formats the date picker to show and step only the year; IzvrsiPrikaz uses only the year
        ' part of its value.
        txtGodina.Format = DateTimePickerFormat.Custom
        txtGodina.CustomFormat = "yyyy"
        txtGodina.ShowUpDown = True
        ' Puts the year 5 pixels past the right edge of the month list, after the list has its
        ' final width.
        txtGodina.Left = lstMesec.Left + lstMesec.Width + 5
        lstMesec.Height = 100

        optSSU.Checked = True

        IminjataPostavi()

    End Sub

    Private Sub IminjataPostavi()
        'Sekoja napravena kontrola na formana mora da ima razl. ime !!  default е door numer
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        optKolic.Name = "oKolic"
        optSSU.Name = "oSSU"

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd

    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2)
    End Function

    ''' <summary>
    ''' Fills the sort list with three entries whose codes are all empty; IzvrsiPrikaz chooses the
    ''' sort order from the row position, not from the code.
    ''' </summary>
    Private Sub PopolniListi()
        Dim lst As New ArrayList
        lstPodr.Font = New Font(TekProm.fontTekNum, 9)

        With lst
            .Add(New ArrListBox(resTek.GetStrRob("priv-vnes"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-azbucen"), ""))

        End With

        With lstPodr
            .DataSource = lst
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub
    ''' <summary>
    ''' Each month's code is its number as text, from "1" for January to "12" for December.
    ''' </summary>
    Private Sub PopolniMeseci()
        Dim lst As New ArrayList
        lstMesec.Font = New Font(TekProm.fontTekNum, 9)

        With lst
            .Add(New ArrListBox(resTek.GetStrRob("p-jan"), "1"))
            .Add(New ArrListBox(resTek.GetStrRob("p-feb"), "2"))
            .Add(New ArrListBox(resTek.GetStrRob("p-mar"), "3"))
            .Add(New ArrListBox(resTek.GetStrRob("p-apr"), "4"))
            .Add(New ArrListBox(resTek.GetStrRob("p-maj"), "5"))
            .Add(New ArrListBox(resTek.GetStrRob("p-jun"), "6"))
            .Add(New ArrListBox(resTek.GetStrRob("p-jul"), "7"))
            .Add(New ArrListBox(resTek.GetStrRob("p-avg"), "8"))
            .Add(New ArrListBox(resTek.GetStrRob("p-sep"), "9"))
            .Add(New ArrListBox(resTek.GetStrRob("p-okt"), "10"))
            .Add(New ArrListBox(resTek.GetStrRob("p-noe"), "11"))
            .Add(New ArrListBox(resTek.GetStrRob("p-dek"), "12"))

        End With

        With lstMesec
            .DataSource = lst
            .DisplayMember = "getIme"
            .ValueMember = "getKod"

            'Vo slucaj da ne sakam da sme da vrakjam vrednosti od listata treba da go dodaja ova vo lista.Da nema da moze da se snimi vo nea 
            ' Дodadeno na 11.8.2005 
            .DodeliEksternoArr(lst)
        End With

    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        Dim Tocno As Boolean = True

        Dim god As Integer

        Dim sOrgEd As String
        Dim sMes As String
        Dim podr As PodreduvanjeKomerc
        Dim pod As Integer
        Dim ssu As DaNe
        Dim Pri As PrikaziSto

        podr = PodreduvanjeKomerc.PoSifra
        sMes = ""
        sOrgEd = ""
        ssu = DaNe.Ne
        Pri = PrikaziSto.Kolicina

        If sKojIzv <> "PPL" Then

            ' Reads the list's TopIndex, selects that row, and maps it: 0 gives PoVrednost, 2
            ' gives PoIme, and any other value keeps PoSifra; for example, TopIndex 1 keeps
            ' PoSifra.
            pod = lstPodr.TopIndex
            lstPodr.SetSelected(pod, True)

            If lstPodr.TopIndex = 0 Then 'Во VFP Radio Button. Старт од 1.
                podr = PodreduvanjeKomerc.PoVrednost
            ElseIf lstPodr.TopIndex = 2 Then
                podr = PodreduvanjeKomerc.PoIme
            End If

        Else
            ' "PPL" skips the sort list, so podr stays PoSifra and only the ssu flag changes.
            ssu = DaNe.Da

        End If

        ' Only the year of the picker's date is used; for example, a value in 2015 gives god =
        ' 2015.
        god = DatePart(DateInterval.Year, txtGodina.Value)
        sMes = lstMesec.DajCekirani()
        ' When lstOrgEd.DaliECekirano is true, both text fields are cleared, so the code below
        ' falls through to the checklist.
        If lstOrgEd.DaliECekirano = Tocno Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If

        ' Sets the precedence: a single org unit code first, then the org units of the group, then
        ' the checked list, which may give an empty string.
        If txtOrgEd.Text.Trim() <> "" Then
            sOrgEd = txtOrgEd.Text.Trim()
        ElseIf txtGOrgEd.Text.Trim() <> "" And txtOrgEd.Text.Trim() = "" Then
            Dim BazaGrOE As New BazaGrOrg
            Dim mGr As Greski
            ' If the group cannot be loaded, sOrgEd keeps its initial "".
            If BazaGrOE.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, mGr) = Tocno Then
                sOrgEd = BazaGrOE.DajNizaOrgEd
            End If
        Else
            sOrgEd = lstOrgEd.DajCekirani
        End If


        ' Pri starts as Kolicina and becomes SSU only when optSSU is checked.
        If optSSU.Checked = Tocno Then
            Pri = PrikaziSto.SSU
        End If

        IzvPlan.PreglPlanPoMes(KadeIzv, god, sMes, sOrgEd, txtArt.Text.Trim(), podr, txtImePlan.Text.Trim(), ssu, Pri)
    End Sub

    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Protected Overrides Function DefMeniLevo() As String()

        ' Returns the same left-menu entries for every variant.
        Return New String() {"a-kartart", "a-tekzal", "a-pregl_finrazl", "a-upr_kart", "a-anal_finrazl", _
      "h-F8p", "h-F11", "h-F12"}
    End Function

#End Region

End Class
