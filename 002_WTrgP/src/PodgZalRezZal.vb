' Form that collects filters for a stock report, lays out its fields, and on display hands the
' entered values to IzvMater.ZalSoRezZal. NacrtajEkran builds a left panel (organisational unit,
' order group, an article range with grouping fields, and a sort list) and a right panel with five
' extra article fields. DrugoLoad then sets focus and fills the sort list. IzvrsiPrikaz reads the
' field texts and the sort selection.
Partial Public Class PodgZalRezZal

#Region " Forma "

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "PREGLED NA TEKOVNA I REZERVIRANA ZALIHA"
    End Function

    Protected Overrides Sub NacrtajEkran()

        ' Binds the error provider to this form so field errors are shown on it.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-zal_po_oe", 750, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'Levo Container PnlLeft
        'Prv Container panel
        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-grnar", 4, lblGrNar, txtGrNar, lblImeGrNar, 10)
        ZavrsiNovBezGroup()

        ' Article filters sit in one titled group; ZavrsiGroup closes it before the sort list is
        ' added outside any group.
        NovGroup(grboxSelect, pnlLev, "meni-art")
        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpis("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
        ZavrsiGroup(390)

        NovBezGroup()
        DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        ZavrsiNovBezGroup()

        'Desno Container PnlDesno 

        NovContainer(pnlDesen)
        'Dopolnitelni polinja
        NovGroup(grboxPod, "prazen")
        ' These five labels come from AltIm.NajdiOpcImeMaska rather than fixed resource keys.
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        ZavrsiGroup(390)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd
        ' The sort list is filled on load, so IzvrsiPrikaz can read its selected index.
        PopolniListi()

        'kraj
        lstPodr.Height += 5
    End Sub


    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus goes back to the organisational unit field, the first field.
        Me.ActiveControl = Me.txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Private Sub PopolniListi()

        Dim col As New ArrayList

        lstPodr.Font = New Font(TekProm.fontTekNum, 9)

        With col

            .Add(New ArrListBox(resTek.GetStrRob("meni-art"), "artikli")) 'funkcija VrednostRoba
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))  'funkcija VrednostRoba

        End With ' col

        With lstPodr
            ' Item order fixes the index meaning: 0 is "artikli" and 1 is "ime", which
            ' IzvrsiPrikaz relies on.
            .DataSource = col
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With ' lstPodr

    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        ' Only index 1 selects sorting by name; index 0 or no selection (-1) keeps sorting by
        ' code.
        Dim PodrIzb As Podreduvanje = Podreduvanje.PoSifra
        If lstPodr.SelectedIndex = 1 Then PodrIzb = Podreduvanje.PoIme

        ' Every field's text is passed as entered, empty strings included, in the order
        ' ZalSoRezZal expects.
        IzvMater.ZalSoRezZal(KadeIzv, _
                            txtOrgEd.Text, _
                            txtArtOd.Text, txtArtDo.Text, _
                            txtGr.Text, txtPodg.Text, PodrIzb, _
                            txtBrandOd.Text, txtSifZbiren.Text, txtGrNar.Text, _
                            txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, _
                            txtDrugo5.Text)

    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim arr() As String = {"", "a-pregorg", "a-pregart", "a-kartart", _
                                "a-pregtipdok", "a-analmatdok", "a-ispfakt", "a-kalk", _
                                "h-F8p", "h-F11", "h-F12" _
                                }
        Return arr
    End Function

#End Region

End Class
