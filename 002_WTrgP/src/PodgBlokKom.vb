' Builds a report criteria form in two panels and sends the entered filters to
' IzvMatic.AnalBlokKom. NacrtajEkran places every control, with a tabbed left panel for dates,
' code range and ordering and a right panel for the remaining filters. DrugoLoad then sets
' defaults and fills the ordering list, and IzvrsiPrikaz reads all controls into one call.
' txtMozeIsporaka is only created inside NacrtajEkran, so that method has to run before
' IzvrsiPrikaz touches it. Editing either date clears chSite so that the typed dates take effect.
Imports WTrgP.OpstiKlas
Imports WTrgP.OpstiGlavniKlasi

Partial Public Class PodgBlokKom
    Inherits PodgOpst

    ''' <summary>
    ''' Passes an empty first argument, the chosen option and True to the base form, then builds the
    ''' designer part.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

#Region "Definiranje Variabli"

    Private GreskaProv As New ErrorProvider
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    ''' <summary>
    ''' Read once, when the form is created. It decides which variant of txtMozeIsporaka
    ''' NacrtajEkran builds.
    ''' </summary>
    Private bAvtBlokKomint As String = TekParam.ZemiStr("avt_blok_komint")

    Private lblOd As New Label
    Private lblDo As New Label
    ''' <summary>
    ''' Start and end dates of the range. Both are ignored while chSite is checked.
    ''' </summary>
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    ''' <summary>
    ''' When checked, IzvrsiPrikaz sends empty start and end strings instead of the dates.
    ''' </summary>
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblTipKup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Private lblSifraTip As New Label
    Private lblImeSifraTip As New Label
    Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)

    Private lblPodr As New Label
    ''' <summary>
    ''' Choice of sort order. The item order set in PopolniListi is matched by index in
    ''' IzvrsiPrikaz.
    ''' </summary>
    Private WithEvents lstPodr As New OpstListBox()

    Private lblPod1 As New Label
    Private lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)

    Private lblPod2 As New Label
    Private lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)

    Private lblPod3 As New Label
    Private lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)

    Private lblPod4 As New Label
    Private lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)

    Private lblPod5 As New Label
    Private lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)

    Private lblPatnik As New Label
    Private lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private lblSifra As New Label
    Private lblImeSifra As New Label
    Private lblImeKomOd As New Label
    ''' <summary>
    ''' The two lookups on "Komint" give the lower and upper ends of the code range, and each fills
    ''' its own name label.
    ''' </summary>
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeKomOd, Nothing)
    Private lblSifraDo As New Label
    Private lblImeSifraDo As New Label
    Private lblImeKomDo As New Label
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeKomDo, Nothing)

    Private lblNivo As New Label
    Private lblImeNivo As New Label
    Private WithEvents txtNivo As New TugaSifra("Nivo", 2, lblImeNivo, True, Nothing)

    Private lblGrad As New Label
    Private lblImeGrad As New Label
    Private WithEvents txtGrad As New TugaSifra("Grad", 4, lblImeGrad, Nothing, True)
    Private lblRegion As New Label
    Private lblImeRegion As New Label
    Private WithEvents txtRegion As New TugaSifra("Gregion", 4, lblImeRegion, Nothing, True)

    Private lblAktiven As New Label
    Private lblDodAktiven As New Label
    Private lblMozeIsporaka As New Label
    Private lblDodMozeIsp As New Label
    ''' <summary>
    ''' Declared without New because its construction depends on bAvtBlokKomint. It stays Nothing
    ''' until NacrtajEkran runs.
    ''' </summary>
    Private WithEvents txtMozeIsporaka As StrTextBox
    Private WithEvents txtAktiven As New StrTextBox(1, "ND ", False, GreskaProv)
    Private grboxPodKom As New GroupBox

#End Region

    Protected Overrides Function ImeIzvestaj() As String
        Return "PREGLED NA BLOKIRAWE NA KOMINTENTI"
    End Function

    ''' <summary>
    ''' Layout runs top to bottom, and each NovContainer, NovGroup or NovBezGroup call opens the
    ''' target that the following DodPole calls fill. Moving a DodPole call outside its Zavrsi pair
    ''' places that field in a different container.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovContainer(pnlLev)
        ' The tab strip holds two tabs. The first holds the dates, the all-dates box, the code
        ' range and the ordering list, and the second holds the five division codes.
        NovTabCelAnchorGore(MojTabCel, 380)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        NovBezGroup()
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleMe("prazen", 9, lblch, chSite)

        DodPoleOpisMe("p-kom_od", 6, lblSifra, txtSifraOd, lblImeKomOd, 15)

        DodPoleOpisMe("p-kom_do", 6, lblSifraDo, txtSifraDo, lblImeKomDo, 15)


        DodPoleMe("p-podr", 12, lblPodr, lstPodr)
        ZavrsiNovBezGroup()

        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovGroup(grboxPodKom, MojTabPodelba, "p-pod_kom")



        ' These captions are resolved through AltIm.NajdiOpcImeMaska, while other fields pass
        ' their caption keys directly.
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)

        ZavrsiGroup(390)
        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
        Dim sTDodMozeIsp As String
        ' When the parameter is "D", the field is built with the string "NDBF " and a different
        ' caption key. Otherwise it gets "ND ", the same string txtAktiven uses.
        If bAvtBlokKomint = "D" Then
            txtMozeIsporaka = New StrTextBox(1, "NDBF ", True, GreskaProv)
            sTDodMozeIsp = "mp-moze-ispor-avt"
        Else
            txtMozeIsporaka = New StrTextBox(1, "ND ", True, GreskaProv)
            sTDodMozeIsp = "mp-moze-ispor"
        End If

        ' The box must already exist here, which is why it is assigned just above.
        DodPoleMe(sTDodMozeIsp, 2, lblMozeIsporaka, txtMozeIsporaka, lblDodMozeIsp, "blok-trajno")
        DodPoleMe("m-aktiven", 2, lblAktiven, txtAktiven, lblDodAktiven, "m-dod-dane")
        DodPoleOpisMe("m-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-grad"), 4, lblGrad, txtGrad, lblImeGrad, 10)
        DodPoleOpisMe("m-region", 4, lblRegion, txtRegion, lblImeRegion, 10)

        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    ''' <summary>
    ''' Sets defaults once the layout exists. Focus goes to the start date, and that date becomes
    ''' PrvDatumGod of the current moment.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOd
        chSite.Text = modPrv.resTek.GetStrRob("p-check")
        txtOd.Value = DatVre.PrvDatumGod(Now)
        lstPodr.Height = lstPodr.Height + 5
        With lblDodMozeIsp
            ' Appends three more comma-separated captions to the "blok-trajno" text given during
            ' layout.
            .Text &= "," & modPrv.resTek.GetStrRob("moze-tek") & "," & modPrv.resTek.GetStrRob("blok-tek") & "," & modPrv.resTek.GetStrRob("moze-trajno")
        End With
        PopolniListi()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Reports the form height through the base helper, using a factor of 2.6.
        Return ZgolemenaVisina(2.6)
    End Function

    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus returns to the start date for the next entry.
        ActiveControl = txtOd
    End Sub

    ''' <summary>
    ''' Fills lstPodr with three captioned items that have empty codes, bound through getIme and
    ''' getKod. Reordering these items changes which sort IzvrsiPrikaz picks.
    ''' </summary>
    Private Sub PopolniListi()
        Dim MyArrList As New ArrayList
        lstPodr.Font = New Font(TekProm.fontTekNum, 9)
        With MyArrList
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("p-azbucen"), ""))
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("datum"), ""))
        End With
        With lstPodr
            .DataSource = MyArrList
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' Collects every filter as text and makes one call to AnalBlokKom. Empty fields are passed on
    ''' unchanged as empty strings.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim Pocetok As String = ""
        Dim kraj As String = ""
        Dim kako As Podreduvanje
        ' Index 0, and also -1 when nothing is selected, keeps PoSifra. Index 1 gives PoIme and
        ' index 2 gives PoDatum. For example, picking the third list item yields PoDatum.
        kako = Podreduvanje.PoSifra
        If lstPodr.SelectedIndex = 1 Then kako = Podreduvanje.PoIme
        If lstPodr.SelectedIndex = 2 Then kako = Podreduvanje.PoDatum
        ' Both bounds stay "" when chSite is checked, so the date range reaches AnalBlokKom only
        ' when the box is clear.
        If Not chSite.Checked Then
            Pocetok = Convert.ToString(txtOd.Value)
            kraj = Convert.ToString(txtDo.Value)
        End If
        ' Arguments are positional and not in screen order. The division codes 1 and 2 come before
        ' txtPat, and 3 to 5 come after txtTipKup, so any change here must match the parameter
        ' order of AnalBlokKom.
        IzvMatic.AnalBlokKom(KadeIzv, txtSifraOd.Text, txtSifraDo.Text, txtPod1.Text, txtPod2.Text, kako, txtPat.Text, txtTipKup.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, txtRegion.Text, txtNivo.Text, txtAktiven.Text, txtMozeIsporaka.Text, txtGrad.Text, Pocetok, kraj)
    End Sub

    ''' <summary>
    ''' Any change to either date unchecks chSite, so a date entered after ticking the box is not
    ''' silently ignored.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.Checked = False
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' Supplies the resource keys for the left menu entries, ending with the F8p and F12 help
    ''' entries.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim MeniStavki() As String
        MeniStavki = New String() {"a-obrspremnar", "a-preglnar", "a-obrotspremnar", "a-obrzatvfri", _
                                   "a-preglfri", "a-obrotvfri", "a-blok-komint", "a-blok-kom-avt", "a-anal_blokkom", _
                                   "a-transnal", "a-pregl_transpnal", "h-F8p", "h-F12"}
        Return MeniStavki
    End Function
End Class
