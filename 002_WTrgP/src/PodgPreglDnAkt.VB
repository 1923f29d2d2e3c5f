Public Class PodgPreglDnAkt

    Private BaziParal() As String
    Private FirmiParal() As String
    Private Prazno() As String

    'Prikaz na site izbrani bazi zaedno kako ima nivo kupci
    Private KoiPrik As String = ""

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "PREGLED NA DNEVNIK NA AKTIVNOSTI"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-brutobilans", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(Me.pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01)

        DodPoleMe("broj", 6, lblBrDok, txtBrDokOd)
        DodPoleMeDesnoTxt(1, 6, lblBrDok, txtBrDokDo)
        DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat, 10)


        ZavrsiNovBezGroup()
        NovGroup(grboxAkt, "p-tek_akt")

        DodPole("datum", 8, lblDatAkt, txtDatAkt)
        DodPoleDesnoTxt(1, 8, lblDatAkt, txtDatAktDo)
        DodPole("prazen", 10, lblch, chSite)
        If TekParam.TipDnevSifra = "S" Then
            DodPoleOpis("m-tip", 5, lblTipAkt, txtSifTipAkt, lblImeAkt, 10)
        Else
            DodPole("m-tip", 4, lblTipAkt, txtTipAkt)
        End If

        ZavrsiGroup(400)

        NovGroup(grboxSAkt, "p-sled_akt")
        DodPole("datum", 8, lblDatSAkt, txtDatSAkt)
        DodPoleDesnoTxt(1, 8, lblDatSAkt, txtDatSAktDo)
        DodPole("prazen", 10, lblch1, chSite1)

        If TekParam.TipDnevSifra = "S" Then
            DodPoleOpis("m-tip", 5, lblTipSAkt, txtSifTipSAkt, lblSImeAkt, 10)
        Else
            DodPole("m-tip", 4, lblTipSAkt, txtTipSAkt)
        End If

        ZavrsiGroup(400)

        NovBezGroup()

        DodPoleMe("prazen", 10, lblPrikOpis, chPrikOpis)

        ZavrsiNovBezGroup()

        NovContainer(Me.pnlDesen)
        NovTabCelAnchorGore(MojTabCel, 570)     'Gore ne vrakjaj gi koristenite vrendosti
        NovTabEden("p-par_baza", MojTabParalBaza, MojTabCel)
        NovContainer(MojTabParalBaza)
        NovGroup(grboxBaza2, MojTabParalBaza, "p-par_baza")
        DodPole("", 10, lblPom, chSelektSite)
        DodPole("p-par_baza", 15, lblFirParal, lstFirParal)
        NadoluTek(1.6)

        ZavrsiGroup(390)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtBrDokOd
        txtDatAkt.Value = DatVre.PrvDatumGod(Now)
        txtDatSAkt.Value = DatVre.PrvDatumGod(Now)

        chSite1.Text = resTek.GetStrRob("p-check")
        chSite.Text = resTek.GetStrRob("p-check")

        chSite1.Checked = True
        chPrikOpis.Checked = True
        chPrikOpis.Text = resTek.GetStrRob("p-prik_opis")
        chPrikZaedno2Bazi.Name = "cPrikZaedno2Bazi"
        chSelektSite.Text = resTek.GetStrRob("m-site_bazi")

        MojTabParalBaza.Visible = False

        UnvFunkcii.DajFirParal(BaziParal, FirmiParal, Prazno, Prazno)

        If Not BaziParal Is Nothing Then
            MojTabParalBaza.Visible = True
            lstFirParal.Height = 80
            Dim ListaFir As New ArrayList

            lstFirParal.Font = New Font(TekProm.fontTekNum, 9)
            Dim Pom As Integer
            For Pom = 0 To UBound(BaziParal)
                With ListaFir
                    .Add(New ArrListBox(FirmiParal(Pom), BaziParal(Pom)))
                End With
            Next
            With lstFirParal
                .DataSource = ListaFir
                .DisplayMember = "getIme"
                .ValueMember = "getKod"
            End With
        End If
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtBrDokOd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim PrikVoIzv As Boolean = True
        Dim Dat1 As String = ""
        Dim Dat2 As String = ""
        Dim Sdat1 As String = ""
        Dim Sdat2 As String = ""
        Dim KoiBaziVoKomb As String
        Dim StaIspagjanje As DaNe
        Dim SamoOtvo As DaNe
        StaIspagjanje = DaNe.Da

        SamoOtvo = DaNe.Ne

        Dim Tip As String = ""
        Dim STip As String = ""

        KoiBaziVoKomb = Konv.ObjVoStr(Replace(lstFirParal.DajCekiraniSoNavodnici, "'", ""))
        If KoiBaziVoKomb.Trim <> "" Then
            KoiBaziVoKomb = KoiBaziVoKomb & ","
            KoiBaziVoKomb = KoiBaziVoKomb.Replace(" ", "")
        End If

        If chSite1.Checked = False Then
            Sdat1 = System.Convert.ToString(txtDatSAkt.Value)
            Sdat2 = System.Convert.ToString(txtDatSAktDo.Value)
        End If
        If Not chSite.Checked Then
            Dat1 = System.Convert.ToString(txtDatAkt.Value)
            Dat2 = System.Convert.ToString(txtDatAktDo.Value)
        End If

        If chPrikZaedno2Bazi.Checked = PrikVoIzv Then
            SamoOtvo = DaNe.Da
        End If
        If Not chPrikOpis.Checked Then
            StaIspagjanje = DaNe.Ne
        End If

        If TekParam.TipDnevSifra = "S" Then
            Tip = txtSifTipAkt.Text.Trim
            STip = txtSifTipSAkt.Text.Trim
        Else
            Tip = txtTipAkt.Text.Trim
            STip = txtTipSAkt.Text.Trim
        End If

        IzvMatic.PregDnevnik(KadeIzv, Dat1, Dat2, Sdat1, Sdat2, txtKomint.Text, Tip, _
                 STip, StaIspagjanje, txtBrDokOd.Text, txtBrDokDo.Text, txtPat.Text, KoiBaziVoKomb, SamoOtvo)
        KoiBaziVoKomb = ""
    End Sub

    Private Sub txtDatSAkt_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatSAkt.ValueChanged, txtDatSAktDo.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub
    Private Sub txtDatAkt_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatAkt.ValueChanged, txtDatAktDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub
    Private Sub MojTabParalBaza_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabParalBaza.Leave
        Dim CekFir110 As Integer

        CekFir110 = lstFirParal.KolkuImaCekirani
        KoiPrik = ""
        If CekFir110 > 0 Then
            KoiPrik = Konv.ObjVoStr(DajCekirani2Bazi(lstFirParal))
        End If

    End Sub

    Private Shared Function DajCekirani2Bazi(ByVal lst As OpstChkListBox) As String
        Dim Pom As Integer
        Dim PomKonkat As String = ""
        For Pom = 0 To lst.Items.Count - 1
            If lst.GetItemChecked(Pom) = True Then
                lst.SetSelected(Pom, True)
                PomKonkat = PomKonkat & lst.SelectedIndex & ","
            End If
        Next
        Return Mid(PomKonkat, 1, Len(PomKonkat) - 1)

    End Function


    Private Sub MojTabParalBaza_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MojTabParalBaza.Paint
        If KoiPrik.Trim <> "" Then
            Dim Pom1 As Integer
            Dim Pom2 As Integer
            Dim KoiPrik2() As String

            KoiPrik2 = Split(KoiPrik, ",")
            Pom2 = UBound(KoiPrik2)

            For Pom1 = 0 To Pom2
                lstFirParal.SetItemChecked(Konv.ObjVoInt(KoiPrik2(Pom1)), True)
            Next
        End If
    End Sub

    Private Sub chSelektSite_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSelektSite.CheckedChanged

        Dim I As Integer
        Dim BrojBa As Integer
        BrojBa = lstFirParal.Items.Count

        If chSelektSite.Checked = True Then

            For I = 0 To BrojBa - 1
                lstFirParal.SetItemChecked(I, True)
            Next
            lstFirParal.Enabled = False
        Else
            'Dodadeno zosto ne vrakjava za sekoj slucaj 
            'definitivno odkaceni site bazi od listata

            For I = 0 To BrojBa - 1
                lstFirParal.SetItemChecked(I, False)
            Next
            lstFirParal.Enabled = True
        End If

    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Dim Pom(2) As String
        Pom(0) = ""
        Pom(1) = "a-vnes_dnev"
        Pom(2) = "a-kartkup"
        Return Pom
    End Function

End Class
