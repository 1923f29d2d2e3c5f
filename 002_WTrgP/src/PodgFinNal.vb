''' <summary>
''' Parameter form for the report produced by IzvNal.NalogFin. NacrtajEkran lays out the document
''' type, number, date, org unit, a tax checkbox, an ordering radio group and a customer/supplier
''' checkbox group, and DrugoLoad sets their starting state. IzvrsiPrikaz checks the entries, turns
''' the controls into arguments and passes them with KadeIzv. DefMeniLevo supplies the keys for the
''' left menu.
''' </summary>
Public Class PodgFinNal
    Inherits WTrgP.PodgOpst

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "PregFinNal"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-Nal", 550, TekProm.FontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'CrtanjeForma
        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
        ZavrsiNovBezGroup()

        NovGroup(grboxNalog, pnlLev, "p-nalog")
        DodPole("m-brnal", 6, lblBrNal, txtBrNal)
        DodPole("p-datnal_opc", 8, lblDatNal, txtDatNal)
        ZavrsiGroup(390)

        NovBezGroup()
        DodPoleOpisMe("meni-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("prazen", 15, lblSoDDV, chSoDDV)
        ZavrsiNovBezGroup()

        NovGroupRadio(grboxPodr, pnlLev, "p-podr")
            DodPoleRadio("p-po_dat", optPoDatum)
            DodPoleRadio("m-brdok", optPoDatNal)
            DodPoleRadio("p-po_komint", optPoKomint)
            DodPoleRadio("p-po_iznos", optPoIznos)
        ' This is the starting choice; if no option were checked, IzvrsiPrikaz would fall back to
        ' PoDatum.
        optPoKomint.Checked = True
        ZavrsiGroupRadio(190)


        NovGroupCheckBox(grboxKupDob, pnlLev, "p-stavki")
        DodPoleCheckBox("m-kupuvac", chKup)
        DodPoleCheckBox("p-komint_dob", chDob)
        ZavrsiGroupCheckBox(190)

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function

    Protected Overrides Sub DrugoLoad()


        Me.ActiveControl = txtTipNal
        chSoDDV.Text = resTek.GetStrRob("p-prik_danok")
        chKup.Checked = True
        chDob.Checked = True
        ' The 140 shift is applied on top of where NacrtajEkran placed both groups, so layout
        ' changes there move them too.
        grboxPodr.Top -= 140
        grboxKupDob.Top -= 140
        ' The start date is derived from 01.01.2000, which IzvrsiPrikaz treats as "no date
        ' entered".
        txtDatNal.Value = DatVre.PrvDatumGod(ObjVoDate("01.01.2000 00:00:00"))

        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtBrNal.Name = "tBrNal"
        txtTipNal.Name = "tTipNal"
        optPoKomint.Name = "oPoKomint"
        optPoDatum.Name = "oPoDatum"
        optPoDatNal.Name = "oPoDatNal"
        chSoDDV.Name = "cSoDDV"
        optPoIznos.Name = "oPoIznos"
        chKup.Name = "cKup"
        chDob.Name = "cDob"

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtTipNal
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' Tocno is just True, so each "= Tocno" test is the plain checked state, and PoDatum
        ' covers optPoDatum.
        Dim Tocno As Boolean = True, khdob As String, msSoDDV As DaNe, Poredenje As Podreduvanje = Podreduvanje.PoDatum

        msSoDDV = DaNe.Ne
        khdob = ""

        With Me
            If .txtTipNal.Text.Trim = "" Then
                Msg.Por("VnSifNal")
                Exit Sub
            End If

            'provera dali sme vnele br. na naloga ili vnel datum
            If .txtBrNal.Text = "" AndAlso ObjVoStr(.txtDatNal.Value) = "01.01.2000 00:00:00" Then
                Msg.Por("VnBrNalDatum")
                Exit Sub
            End If

            'proverka za kupuvac/dobavuvac
            If .chKup.Checked = Tocno AndAlso Not .chDob.Checked Then khdob = "1"
            If Not .chKup.Checked AndAlso .chDob.Checked = Tocno Then khdob = "2"

            If .chSoDDV.Checked = Tocno Then
                msSoDDV = DaNe.Da
            End If

            If .optPoDatNal.Checked = Tocno Then
                Poredenje = Podreduvanje.PoDatNal
            ElseIf .optPoKomint.Checked = Tocno Then
                Poredenje = Podreduvanje.PoKomintent
            ElseIf .optPoIznos.Checked = Tocno Then
                Poredenje = Podreduvanje.PoKasa
            End If
            ' The date is sent as the raw ToString value, not in the ObjVoStr form checked above.
            Call IzvNal.NalogFin(KadeIzv, .txtTipNal.Text, .txtBrNal.Text, .txtOrgEd.Text, Poredenje, msSoDDV, .txtDatNal.Value.ToString, khdob)
        End With
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim sMeni(8) As String

        sMeni(0) = ""
        sMeni(1) = "a-ispfakt"
        sMeni(2) = "a-kalk"
        sMeni(3) = "a-pregtipnal"
        sMeni(4) = "a-pregkomint"
        sMeni(5) = "a-pregart"
        sMeni(6) = "a-pregtipdok"
        sMeni(7) = "h-F8p"
        sMeni(8) = "h-F12"

        Return sMeni
    End Function

End Class
