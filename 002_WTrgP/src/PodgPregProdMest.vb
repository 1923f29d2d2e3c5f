' Builds the parameter form for three related reports and runs the one selected by KojRep. Mode
' "K" lays out site, customer, object, date and movement-type filters and calls
' IzvFin.AnalProdMest. Mode "P" lays out site, region, status and grouping filters plus label
' printing, and calls IzvMatic.PregProdMesta. Any other value shows only a document number and
' calls IzvFin.PecDokProdMest. NacrtajEkran creates the controls, DrugoLoad styles them and sets
' defaults, and IzvrsiPrikaz turns their states into the code letters each call takes. All of
' these read sKojRep, so KojRep has to be set before the screen is drawn; if it is left empty the
' form takes the document-number path.
Imports Crystal = CrystalDecisions.CrystalReports.Engine
Public Class PodgPregProdMest

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()


        'Add any initialization after the InitializeComponent() call
    End Sub

    Private bBeseKom As String

    ''' <summary>
    ''' Read from TekParam once, when the instance is created. Only the value "D" makes
    ''' DodajPanelGrKupArt add btnGrKup to the right panel.
    ''' </summary>
    Private PrikGrKup As String = TekParam.ZemiStr("PrikgrKup").Trim
    ''' <summary>
    ''' Filled only when wPopUpKomint returns data. It stays Nothing until then and is passed
    ''' unchanged to PregProdMesta.
    ''' </summary>
    Private GrKupObj As String

    ''' <summary>
    ''' Mode letter ("K", "P" or anything else) that drives layout, focus, the internal name and
    ''' which report runs. It is set only through the KojRep property.
    ''' </summary>
    Private sKojRep As String

    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = ""
    End Function

    Protected Overrides Function ImeInterno() As String
        ' Joins the user name, the mode letter and a fixed suffix, so each user and mode gets its
        ' own value; for example, mode "P" yields ImeNaUserot & "PPregProdMest".
        ImeInterno = modPrv.ImeNaUserot & sKojRep & "PregProdMest"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'Prva kolona
        NovContainer(pnlLev)
        NovBezGroup()
        ' "K" and "P" share the site, place type and customer fields; the remaining fields in this
        ' column differ by mode, and any other mode gets only the document number.
        If sKojRep = "K" Or sKojRep = "P" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-prodmst"), 6, lblSifMst, txtSifMest, lblImeMst, 15)
            DodPoleMe(AltIm.NajdiOpcImeMaska("m-imetipprodm"), 18, lblSif_TipProdM, lstSif_TipProdM)
            DodPoleOpisMe("meni-komint", 6, lblKom, txtKom, lblImeKom, 15)
            If sKojRep = "K" Then
                DodPoleMe("m-obj", 18, lblSifra_Obj, lstObj)
                NadoluTekMe(0.5)
                DodPoleMe("m-datdok", 8, lblOd, txtOd)
                DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
                DodPoleMe("prazen", 10, lblch, chSite)
                DodPoleOpisMe("p-serviser", 6, lblServ, txtServ, lblImeServ, 15)
                DodPoleMe("prazen", 15, lblPrikBarKod, chPrikBarKod)
            Else
                DodPoleOpisMe("m-region", 6, lblServ, txtReg, lblImeReg, 15)
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-grad"), 4, lblGrad, txtGrad, lblImeGrad, 10)
                DodPoleOpisMe("m-dobavuvac", 6, lblPosr, txtPosr, lblImePosr, 15)
            End If
        Else
            DodPoleMe("m-brdok", 4, lblBrDok, txtBrDok)
        End If
        ZavrsiNovBezGroup()
        ' The movement-type checkboxes created here are what IzvrsiPrikaz later turns into the
        ' VidPos code list.
        If sKojRep = "K" Then
            'prikaz na vid na dvizenje
            NovGroupCheckBox(grboxOpt, pnlLev, "prazen")
            DodPoleCheckBox("p-vlez", chVlez)
            DodPoleCheckBox("p-izlez", chIzlez)
            DodPoleCheckBox("p-servis", chServis)
            DodPoleCheckBox("p-kontrola", chKontrola)
            DodPoleCheckBox("p-nabavki", chNabavka)
            DodPoleCheckBox("p-otpis", chOtpis)
            DodPoleCheckBox("p-sporni", chSporni)
            DodPoleCheckBox("p-razres", chRazres)
            DodPoleCheckBox("p-drugo", chDrugo)
            ZavrsiGroupCheckBox(190)
        ElseIf sKojRep = "P" Then
            'Prikaz sopstven lager,upotrebliv freziran materijal,komercijala+frizerski salon+upotrebliv freziran materijal
            NovGroupRadio(grboxKoiFriz, pnlLev, "prazen")
            DodPoleRadio("p-samolager", optLager)
            DodPoleRadio("p-voupotr", optUpotr)
            DodPoleRadio(AltIm.NajdiOpcImeMaska("kaj-komerc"), optKajKomerc)
            DodPoleRadio("site", optSite)
            ' Preselects the last option so that PoKoj keeps its default "S" unless the user picks
            ' a narrower state.
            optSite.Checked = True
            ZavrsiGroupCheckBox(190)
            'prikaz na akt/otpisani
            NovGroupRadio(grboxAktOtpis, pnlLev, "p-prik")
            DodPoleRadio("cmd-preg", optPregl)
            DodPoleRadio("p-pop_lista", optPopLista)
            DodPoleCheckBox("p-aktivni", chAktivni)
            DodPoleCheckBox("p-otpis", chOtpisani)
            DodPoleCheckBox("m-adresa", chPrikAdr)
            ZavrsiGroupRadio(190)
            'prikaz sporen/redovno mesto
            NovGroupCheckBox(grboxSporniNesporni, pnlLev, "p-prik")
            DodPoleCheckBox("p-sporni", chSporniMst)
            DodPoleCheckBox("p-redovni", chNesporni)
            ZavrsiGroupCheckBox(190)
            'Grupa za izbor na podredeno
            NovGroupRadio(grboxPodr, pnlLev, "p-podr")
            DodPoleRadio("p-prodmst", optPoSifra)
            DodPoleRadio("p-ime_kom", optPoImeKom)
            DodPoleRadio("m-region", optPoReg)
            DodPoleRadio("p-grp_pokomint", optGrpPoKomint)
            ' Ordering by site keeps mRegion at its default "S" in IzvrsiPrikaz.
            optPoSifra.Checked = True
            ZavrsiGroupCheckBox(190)
        End If

        'Druga kolona
        NovContainer(pnlDesen)
        'za pecatenje na etiketa
        If sKojRep = "P" Then
            NovGroupCheckBox(grboxEtik, pnlDesen, "p-pec_etik")
            DodPoleCheckBox("p-podg", chEtik)
            DodPole("p-sprem_etik", 10, lblOpisEtikBroj, lblEtikBroj)
            DodButton("p-pecati", 10, cmdEtikPecati)
            DodButton("cmd-brisi", 10, cmdEtikBrisi)
            cmdEtikBrisi.TabStop = False
            NadoluTekMe(0.5)
            ZavrsiGroupCheckBox(290)
            'za pecatenje na etiketa
            NovBezGroup()
            DodPoleMe("p-lmarg", 6, lblLMarg, txtLMarg)
            DodPoleMe("p-br_lab", 6, lblBrEtik, txtBrEtik)
            NadoluTekMe(2)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("komerc-zadolz-skr"), 6, lblPatnikZal, txtPatZal, lblImePatZal, 10)
            NadoluTekMe(1)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
            DodPoleOpisMe("p-friz-od", 6, lblSifMstOd, txtSifMestOd, lblImeMstOd, 15)
            DodPoleOpisMe("p-friz-do", 6, lblSifMstDo, txtSifMestDo, lblImeMstDo, 15)
            'Prvo rac komerc
            DodPoleMe("prazen", 20, lblKomKomerc, chKomKomerc)
            DodPoleMe("prazen", 20, lblPatOdDok, chPatOdDok)
            ZavrsiNovBezGroup()
        ElseIf sKojRep = "K" Then
            NovBezGroup()
            DodPoleOpisMe("p-friz-od", 6, lblSifMstOd, txtSifMestOd, lblImeMstOd, 15)
            DodPoleOpisMe("p-friz-do", 6, lblSifMstDo, txtSifMestDo, lblImeMstDo, 15)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat, 10)
            DodPoleMe("prazen", 20, lblPatOdDok, chPatOdDok)
            ZavrsiNovBezGroup()
        End If
        DefContainer()
    End Sub


    Protected Overrides Sub DrugoLoad()
        ' KojRep returns sKojRep, so both sides of this test read the same field. Modes "K" and
        ' "P" start on the site field and style the label buttons; other modes start on the
        ' document number.
        If KojRep = "K" Or sKojRep = "P" Then
            Me.ActiveControl = txtSifMest
            'setiranje na kopceto pecati etikieta sliciceta
            With Me.cmdEtikPecati
                .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
                .FlatStyle = System.Windows.Forms.FlatStyle.Popup
                ' Image.FromFile throws if the icon is not in the program folder, which would stop
                ' the rest of this load step.
                .Image = System.Drawing.Image.FromFile(modPrv.PatekaExe & "print.ico")
                .Height = 40 : .Width = 80 : .ImageAlign = System.Drawing.ContentAlignment.BottomRight : .TextAlign = System.Drawing.ContentAlignment.BottomLeft
            End With
            'setiranje na kopceto brise etiketa sliciceta
            With Me.cmdEtikBrisi
                .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
                .FlatStyle = System.Windows.Forms.FlatStyle.Popup
                .Image = System.Drawing.Image.FromFile(modPrv.PatekaExe & "Rec1.ico")
                ' Places the delete button on the same row as the print button, 10 pixels to its
                ' right, using the size just given to the print button.
                .Height = 40 : .Width = 80 : .ImageAlign = System.Drawing.ContentAlignment.BottomRight : .TextAlign = System.Drawing.ContentAlignment.BottomLeft : .Top = cmdEtikPecati.Top : .Left = cmdEtikPecati.Left + cmdEtikPecati.Width + 10
            End With
            ' Defaults for label printing: zero left margin and one copy per label, passed as text
            ' to PecEtik.
            txtLMarg.Text = "0"
            txtBrEtik.Text = "1"
        Else
            Me.ActiveControl = txtBrDok
        End If
        chSite.Text = resTek.GetStrRob("p-check")
        txtOd.Value = PrvDatumGod(Now)
        lstObj.Height = 370
        lstObj.Visible = True
        'Sredi Izgled
        grboxKoiFriz.Top = grboxKoiFriz.Top - 10

        ' Shortens the group caption to its first seven characters behind a leading space.
        grboxAktOtpis.Text = " " & Mid(grboxAktOtpis.Text, 1, 7)
        grboxAktOtpis.Top = grboxAktOtpis.Top - 15

        ' Moves the disputed/regular group onto the same row as the active/written-off group, 10
        ' pixels to its right.
        grboxSporniNesporni.Top = grboxAktOtpis.Top
        grboxSporniNesporni.Left = grboxAktOtpis.Left + grboxAktOtpis.Width + 10

        chAktivni.Checked = True
        chPrikAdr.Checked = True

        chPrikAdr.Text = resTek.GetStrRob("p-prik_adr")
        chPrikBarKod.Text = resTek.GetStrRob("p-prik_barkod")

        If KojRep = "K" Then
            grboxOpt.Top = grboxOpt.Top - 10
        ElseIf KojRep = "P" Then
            chNesporni.Checked = True
        End If
        If sKojRep = "P" Then
            ' DodajPanelGrKupArt may size and place btnGrKup, but the text and size set just below
            ' override that size, so the button always ends up 110 by 40.
            DodajPanelGrKupArt()
            'Setiranje na btnGrKup
            btnGrKup.Text = resTek.GetStrRob("p-gr_Diviz")
            btnGrKup.Height = 40
            btnGrKup.Width = 110
        End If

        chKomKomerc.Text = resTek.GetStrRob("p-komkomerc")
        chPatOdDok.Text = resTek.GetStrRob("m-patnik_od_dok")
        'staveno e zatoa so objekt!!!
        IminjataPostavi()

        ' Puts the grouping options beside grpKadePrikazi, on its row and 10 pixels to its right.
        grboxPodr.Top = grpKadePrikazi.Top
        grboxPodr.Left = grpKadePrikazi.Left + grpKadePrikazi.Width + 10

        'Defoltno se prikazuva Prikaz na preglednica
        optPregl.Checked = True
    End Sub

    Private Sub IminjataPostavi()
        ' Gives each filter control a short fixed Name made of a one-letter type prefix ("t", "c",
        ' "o") and the rest of its field name.
        Me.txtSifMest.Name = "tSifMest"
        Me.txtKom.Name = "tKom"
        Me.txtServ.Name = "tServ"
        Me.txtReg.Name = "tReg"
        Me.txtGrad.Name = "tGrad"
        Me.txtPosr.Name = "tPosr"
        Me.txtBrDok.Name = "tBrDok"

        Me.chVlez.Name = "cVlez"
        Me.chIzlez.Name = "cIzlez"
        Me.chServis.Name = "cServis"
        Me.chKontrola.Name = "cKontrola"
        Me.chNabavka.Name = "cNabavka"
        Me.chOtpis.Name = "cOtpis"
        Me.chSporni.Name = "cSporni"
        Me.chRazres.Name = "cRazres"
        Me.chDrugo.Name = "cDrugo"

        Me.optLager.Name = "oLager"
        Me.optUpotr.Name = "oUpotr"
        Me.optKajKomerc.Name = "oKajKomerc"
        Me.optSite.Name = "oSite"
        Me.optPregl.Name = "oPregl"
        Me.optPopLista.Name = "oPopLista"

        Me.chAktivni.Name = "cAktivni"
        Me.chOtpisani.Name = "cOtpisani"
        Me.chPrikAdr.Name = "cPrikAdr"

        Me.chSporniMst.Name = "cSporniMst"
        Me.chNesporni.Name = "cNesporni"

        Me.optPoSifra.Name = "oPoSifra"
        Me.optPoImeKom.Name = "oPoimekom"
        Me.optPoReg.Name = "oPoReg"
        Me.optGrpPoKomint.Name = "oGrpPokomint"

        Me.txtTipKup.Name = "tTipKup"
        Me.txtPod2.Name = "tPod2"
        Me.txtPat.Name = "tPat"
        Me.chKomKomerc.Name = "cKomKomerc"
        Me.chPrikBarKod.Name = "cPrikBarKod"
        Me.chPatOdDok.Name = "cPatOdDok"
        Me.txtPatZal.Name = "tPatZal"
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Asks ZgolemenaVisina for the form height with a factor of 2.7.
        TocnaVisina = ZgolemenaVisina(2.7)
    End Function


    Protected Overrides Sub NaknPoPotv()
        ' Returns focus to the first input for the mode, using the same rule as DrugoLoad.
        If KojRep = "K" Or sKojRep = "P" Then
            Me.ActiveControl = txtSifMest
        Else
            Me.ActiveControl = txtBrDok
        End If
    End Sub

    Private Sub DodajPanelGrKupArt()
        ' The button is added and placed only when the parameter equals "D". It is positioned
        ' below chKomKomerc and left-aligned with txtPat, and the 130 by 90 size replaces the 35
        ' by 20 set just before.
        If PrikGrKup = "D" Then
            pnlDesen.Controls.Add(btnGrKup)
            btnGrKup.Size = New System.Drawing.Size(35, 20)
            btnGrKup.Location = New System.Drawing.Point(4, 5)
            With btnGrKup
                .Size = New System.Drawing.Size(130, 90)
                .Location = New System.Drawing.Point(txtPat.Left, chKomKomerc.Top + chKomKomerc.Height + 5)
                .BackColor = System.Drawing.Color.FromArgb(CType(214, Byte), CType(214, Byte), CType(231, Byte))
            End With
        End If
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Const bWin As Boolean = True
        Dim TrgProd As String
        Dim TrgNab As String
        Dim Datum1 As String
        Dim Datum2 As String
        Dim VidPos As String

        Dim Obj As String
        Dim PoKoj As String
        Dim sTipKup As String
        Dim mRegion As String
        Dim pocem As DaNe
        Dim pat As DaNe
        Dim matbr As DaNe
        Dim komerckomerc As DaNe
        Dim patododok As DaNe

        ' Every code starts empty or at its default ("S" for PoKoj and mRegion, pat = Da, the
        ' other flags Ne), so unchecked options leave the report unfiltered.
        Datum1 = "" : Datum2 = ""
        VidPos = "" : TrgProd = "" : TrgNab = ""
        PoKoj = "S" : mRegion = "S"
        matbr = DaNe.Ne : pat = DaNe.Da : sTipKup = ""
        komerckomerc = DaNe.Ne : patododok = DaNe.Ne

        'trka 1
        If chAktivni.Checked = bWin Then
            TrgProd = "A"
        End If
        If chOtpisani.Checked = bWin Then
            TrgProd = "N"
        End If
        If chAktivni.Checked = bWin And chOtpisani.Checked = bWin Then
            TrgProd = ""
        End If

        ' The popup list sends pat = Ne; preview, the default, keeps Da.
        If optPopLista.Checked = bWin Then
            pat = DaNe.Ne
        End If

        'trka 2
        If chSporniMst.Checked = bWin Then
            TrgNab = "D"
        End If
        If chNesporni.Checked = bWin Then
            TrgNab = "N"
        End If
        If chSporniMst.Checked = bWin And chNesporni.Checked = bWin Then
            TrgNab = ""
        End If

        'Prikaz na Komercijala i frizerski salon
        If chKomKomerc.Checked = bWin Then
            komerckomerc = DaNe.Da
        End If

        'Prikaz na patnikot
        'patnikot odnosno zaduzeniot na racunot po pavaka logika dolzi ne od najnizok nivo
        'ne od mestoto tuku od dokumentot od ke se kreira
        If chPatOdDok.Checked = bWin Then
            patododok = DaNe.Da
        End If

        'Prikaz na adresa
        If chPrikAdr.Checked = bWin Then
            matbr = DaNe.Da
        End If

        'Vo zavisnost od oddelenieto se dolzi ne od mestoto po:Region,gr I Posrednik
        'default region
        If optPoImeKom.Checked = bWin Then
            mRegion = "K"
        ElseIf optPoReg.Checked = bWin Then
            mRegion = "R"
        ElseIf optGrpPoKomint.Checked = bWin Then
            mRegion = "G"
        End If

        'Vo zavisnost od na set koja komerciska sostojba
        If optLager.Checked = bWin Then
            PoKoj = "L"
        ElseIf optUpotr.Checked = bWin Then
            PoKoj = "U"
        ElseIf optKajKomerc.Checked = bWin Then
            PoKoj = "K"
        End If

        'Tip na mestoto
        Dim Tipmest As String
        ' Tipmest is assigned only when a type is selected; otherwise the variable is passed
        ' without a value.
        If lstSif_TipProdM.SelektiranaSifra <> "" Then
            Tipmest = lstSif_TipProdM.SelektiranaSifra.Trim
        End If

        'Ovde go pusta prvat mesto a potoa da go zema ne samo za klasa tuku i za deklaraciite
        If txtTipKup.Text <> "" Then
            ' Wraps the text in single quotes and doubles any quote inside, so O'K becomes 'O''K'.
            ' An empty box leaves sTipKup as "".
            sTipKup = "'" & txtTipKup.Text.Replace("'", "''") & "'"
        End If


        If sKojRep = "K" Then
            pocem = DaNe.Ne
            'obj
            Obj = ""
            ' A selection of "0" is treated the same as no selection, so Obj is sent as "".
            If (lstObj.SelektiranaSifra <> "") AndAlso (lstObj.SelektiranaSifra <> "0") Then
                Obj = lstObj.SelektiranaSifra
            End If
            'Datumi
            If chSite.Checked = False Then
                Datum1 = Convert.ToString(txtOd.Value)
                Datum2 = Convert.ToString(txtDo.Value)
            End If
            'Vidovi na dvizenja
            If chVlez.Checked = bWin Then
                VidPos = "'V',"
            End If
            If chIzlez.Checked = bWin Then
                VidPos = VidPos & "'I',"
            End If
            If chServis.Checked = bWin Then
                VidPos = VidPos & "'S',"
            End If
            If chKontrola.Checked = bWin Then
                VidPos = VidPos & "'K',"
            End If
            If chDrugo.Checked = bWin Then
                VidPos = VidPos & "'D',"
            End If
            If chOtpis.Checked = bWin Then
                VidPos = VidPos & "'O',"
            End If
            If chNabavka.Checked = bWin Then
                VidPos = VidPos & "'N',"
            End If
            If chSporni.Checked = bWin Then
                VidPos = VidPos & "'P',"
            End If
            If chRazres.Checked = bWin Then
                VidPos = VidPos & "'E',"
            End If

            ' Removes the trailing comma, so "'V','S'," becomes "'V','S'". If nothing is checked
            ' VidPos stays "".
            If Len(VidPos) > 0 Then VidPos = Mid(VidPos, 1, Len(VidPos) - 1)

            'PrikBarKod
            If chPrikBarKod.Checked = bWin Then
                pocem = DaNe.Da
            End If

            IzvFin.AnalProdMest(KadeIzv, txtSifMest.Text, txtKom.Text, Obj, Datum1, Datum2, VidPos, txtServ.Text, Tipmest, txtPat.Text, pocem, patododok)
        ElseIf sKojRep = "P" Then
            Dim broj As Integer

            ' broj starts at 0. Its value after the call is shown as the label count, but only
            ' when label preparation is checked.
            IzvMatic.PregProdMesta(KadeIzv, txtSifMest.Text, txtKom.Text, TrgProd, PoKoj, txtReg.Text, mRegion, chEtik.Checked, broj, matbr, txtPosr.Text, txtGrad.Text, TrgNab, pat, Tipmest, sTipKup, txtPod2.Text, GrKupObj, txtPat.Text, komerckomerc, patododok, txtPatZal.Text, txtSifMestOd.Text.Trim(), txtSifMestDo.Text.Trim())
            If chEtik.Checked = True Then lblEtikBroj.Text = broj.ToString()
        Else
            ' Any mode other than "K" or "P" prints the document whose number was typed in.
            IzvFin.PecDokProdMest(KadeIzv, txtBrDok.Text)
        End If
    End Sub


    Private Sub txtKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKom.Validated
        Dim sTek As String

        sTek = txtKom.Text.Trim

        ' bBeseKom holds the last customer the object list was loaded for, so the list is rebuilt
        ' only when the code changes. Clearing the code empties the list and resets bBeseKom.
        If bBeseKom <> sTek Then
            lstObj.BrisiCelaLista()
            bBeseKom = ""
            If sTek <> "" Then
                txtKom.Text = sTek
                UnvKomObj.KomObjZemi(sTek, lstObj)
                bBeseKom = txtKom.Text.Trim
            End If
        End If
        ' Any customer code forces the "all" state and hides the own-stock option, so PoKoj cannot
        ' be "L" while a customer is set.
        If txtKom.Text <> "" Then
            optSite.Checked = True
            optLager.Visible = False
        Else
            optLager.Visible = True
        End If

    End Sub

    Private Sub cmdEtikBrisi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEtikBrisi.Click
        ' The counter is reset only when SrvEtikProd reports that the delete succeeded.
        If SrvEtikProd.BrisiProdMesta = True Then
            lblEtikBroj.Text = "0"
        End If

    End Sub

    Private Sub cmdEtikPecati_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEtikPecati.Click
        Dim dt As DataTable
        Dim PecEtik As PecEtik

        dt = SrvEtikProd.DajProdMesta()
        ' With no prepared data a message is shown and PecEtik is not created.
        If dt Is Nothing Then
            Msg.Por("NemaPodatoci")
            Exit Sub
        End If

        ' The instance is not kept afterwards. Margin and label count are passed as the raw text
        ' of their boxes, with no check.
        PecEtik = New PecEtik(Me, dt, "4", txtLMarg.Text, txtBrEtik.Text)
    End Sub

    Private Sub chEtik_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chEtik.CheckedChanged
        ' Checking label preparation shows the current count from SrvEtikProd and forces the
        ' preview option. Selecting the popup list in turn unchecks this box, so the two cannot
        ' both be active.
        If chEtik.Checked = True Then
            lblEtikBroj.Text = SrvEtikProd.KolkuProdMesta().ToString()
            optPregl.Checked = True
        End If
    End Sub

    Private Sub optPopLista_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPopLista.CheckedChanged
        If optPopLista.Checked = True Then
            chEtik.Checked = False
        End If
    End Sub


    Private Sub btnGrKup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrKup.Click
        wPopUpKomint.Aktiviraj()
    End Sub

    Private Sub wPopUpKomint_VratiPodatoci(ByVal Grkup As String) Handles wPopUpKomint.VratiPodatoci
        ' Takes the value from the popup's GrKup property rather than from the event argument. It
        ' is kept for the next run of IzvrsiPrikaz in mode "P".
        GrKupObj = wPopUpKomint.GrKup
    End Sub

    Private Sub chKomKomerc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chKomKomerc.CheckedChanged
        ' This handler and the next make chKomKomerc and chPatOdDok mutually exclusive; checking
        ' one clears the other, and clearing either changes nothing.
        If chKomKomerc.Checked = True Then
            chPatOdDok.Checked = False
        End If
    End Sub

    Private Sub chPatOdDok_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPatOdDok.CheckedChanged
        If chPatOdDok.Checked = True Then
            chKomKomerc.Checked = False
        End If
    End Sub

    Property KojRep() As String
        Get
            KojRep = sKojRep
        End Get
        Set(ByVal KojRep1 As String)
            sKojRep = KojRep1
        End Set
    End Property

    Protected Overrides Function DefMeniLevo() As String()
        ' Ten menu keys, indices 0 to 9; the first entry is empty.
        Dim sMeni(9) As String
        sMeni(0) = "" : sMeni(1) = "a-tipprodmesto" : sMeni(2) = "a-prodmest" : sMeni(3) = "a-vnes_prodmest" : sMeni(4) = "a-kart_prodmest"
        sMeni(5) = "a-pecdok_prodmest" : sMeni(6) = "a-preg_prodmest"
        sMeni(7) = "h-F8p" : sMeni(8) = "h-F11"
        sMeni(9) = "h-F12"
        Return sMeni
    End Function
End Class
