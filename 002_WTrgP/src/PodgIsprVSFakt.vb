''' <summary>
''' Gathers the filters for a control report and passes them to IzvMater.KontrIsprVSFakt.
''' NacrtajEkran places the group field above the org unit field, and DrugoLoad puts the initial
''' focus on that group field. After a confirm, NaknPoPotv moves focus to the org unit. DrugoLoad
''' also sets the year-start date and the checkbox texts, and renames controls through
''' IminjataPostavi as its last step. IzvrsiPrikaz turns the two checkboxes into a DaNe flag and
''' optional dates. Editing either date unticks the all-dates box.
''' </summary>
Public Class PodgIsprVSFakt
    Inherits WTrgP.PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'VO DESIGNER
        InitializeComponent()

        'VO KONSTRUKTOR

    End Sub

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "IsprVSFakt"
    End Function

    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox
    Private WithEvents txtDo As New DatumTextBox
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblSamoRazl As New Label
    Private WithEvents chSamoRazl As New OpstCheckBox
    ''' <summary>
    ''' A fixed title string, while ImeInterno builds its key from ImeNaUserot.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        Return "KONTROLEN IZVE[TAJ - ISPRATNICI/FAKTURI"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        'vo osnovna klasa
        OpstiPodatociForma("meni-anal_mat_dok", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        ' chSite gets no handler of its own. It changes only through user clicks or through the
        ' date handler below.
        DodPoleMe("prazen", 12, lblch, chSite)
        DodPoleMe("prazen", 12, lblSamoRazl, chSamoRazl)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtGOrgEd
        chSite.Text = resTek.GetStrRob("p-check")
        txtOd.Value = PrvDatumGod(Now())
        chSamoRazl.Text = resTek.GetStrRob("p-samo_razl")
        ' Called after the texts and defaults are set, so the new names are in place once loading
        ' finishes.
        IminjataPostavi()
    End Sub


    Private Sub IminjataPostavi()
        '****************************************************************************************************************************************************
        'Ova e napraveno za da moze da se napravi usteda na memorija pa da se setira ImeNaKontrola dokolku ima vekje napraveno neshto so soodvetniot name
        'Na toj nacin se koristi snimeno setiranje od prethodnata promena, a dokolku ne e napravena takva promena vo postoecki izvestaj pa se setira,
        'Vo slucaj tocno da do promenata na imeto nema da ima soodvetno snimeno setiranje
        '****************************************************************************************************************************************************
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        chSamoRazl.Name = "cSamoRazl"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim D1, D2 As String
        Dim PomSamoR As DaNe = DaNe.Da

        ' Like the tax flag on the delivery form, this defaults to Da and flips to Ne only when
        ' unticked.
        If chSamoRazl.Checked = False Then
            PomSamoR = DaNe.Ne
        End If

        ' If ticked, D1 and D2 stay Nothing.
        If chSite.Checked = False Then
            D1 = Convert.ToString(txtOd.Value)
            D2 = Convert.ToString(txtDo.Value)
        End If


        ' The argument order here puts the dates before the org fields, unlike PreglIsporSoPren.
        IzvMater.KontrIsprVSFakt(KadeIzv, D1, D2, txtOrgEd.Text, txtGOrgEd.Text, PomSamoR)
    End Sub

    ''' <summary>
    ''' One handler for both date pickers. It clears the all-dates box so edited dates take effect.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' An upper bound of 3 gives four slots. Slot 0 is left empty, and the other three hold the
        ' key codes.
        Dim PomStr(3) As String
        PomStr(0) = ""
        PomStr(1) = "h-F8p"
        PomStr(2) = "h-F11"
        PomStr(3) = "h-F12"
        Return PomStr
    End Function

End Class
