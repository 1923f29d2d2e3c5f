' Provides an editing form over a BazaKartKor object: a main tab of personal, address and card
' fields, and two NasLstEd grid tabs whose rows are stored as detail records of type "DECA" and
' "MILENICI". Checked items of a contact list are stored as "KONTAKT" details.
' MojJalvarexKartKor_DodeliOdObj copies the object into the controls, filling defaults for a new
' record, and DodeliDetaliStavki rebuilds both grids and the checks from KartKorDetaliSite. The
' Validated handlers write single fields back to the object. DrugoProveriAkc checks the card type
' and the required codes, then rebuilds KartKorDetaliSite through the three Smesti methods, which
' share one running index. The bGridAktiven flags record whether focus is in a grid editor, and
' while either is set MozePreviewNavig refuses navigation.
Imports WTrgP.modPrv


Public Class MaskKartKorJalvarex
    Inherits MaskKartKor

    Private lblPrvoImeKor As New Label
    Private lblDatumRag As New Label
    Private lblPol As New Label
    Private lblProfesija As New Label
    Private lblEmail As New Label
    Private lblBrStat As New Label
    Private lblZabelKart As New Label
    ''' <summary>
    ''' One error provider shared by every StrTextBox on the form; NacrtajEkran points its
    ''' ContainerControl at the form.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private WithEvents txtPrvoImeKor As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtSrednoIme As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtPrezime As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtDatumRag As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtEmail As New OpstTextBox
    Private WithEvents lstPol As New OpstSifComboBox(False, OpstSifrovnik.KakovSifrovnikString.SamoIme)
    Private WithEvents txtProfesija As New OpstTextBox
    Private WithEvents txtZabelKart As New OpstTextBox
    Private lblGlavaTel2 As New Label
    Private lblGlavaTelMobil As New Label
    Private WithEvents txtGlavaTel2 As New OpstTextBox
    Private WithEvents txtGlavaTelMobil As New OpstTextBox
    Private WithEvents lstBrStatus As New OpstSifComboBox(False, OpstSifrovnik.KakovSifrovnikString.SamoIme)
    ''' <summary>
    ''' Pole_Enter, Pole_Enter1 and Pole_Enter2 set these flags so that at most one is True at a
    ''' time; MozePreviewNavig returns False while either is True.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private bGridAktiven2 As Boolean = False
    Private WithEvents lstDetaliMilenici As NasLstEd
    Private WithEvents lstDetaliDeca As NasLstEd
    Private txtImeDete As New OpstTextBox
    Private RegBrDete As New OpstTextBox
    Private txtPolDete As New StrTextBox(1, "ZM", True, GreskaProv)
    Private WithEvents txtDatumRagDete As New OpstTextDatum(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private txtTelMobil As New OpstTextBox
    Private txtZabelDete As New OpstTextBox
    Private txtRegBrDete As New OpstTextBox

    Private txtImeMilenice As New OpstTextBox
    Private txtVidMilenice As New OpstTextBox
    Private txtZabelMilenice As New OpstTextBox
    Private grboxOsn As New GroupBox
    Private grboxDrPod As New GroupBox
    Private grboxKraj As New GroupBox
    Private WithEvents MojTabOsnPod As New OpstEdenTabPage("")
    Private WithEvents MojTabDetaliDeca As New OpstEdenTabPage("")
    Private WithEvents MojTabDetaliMilenici As New OpstEdenTabPage("")
    Private WithEvents lstNacin_Kontakt As New OpstChkListBox
    Private lblNacinKon As New Label

    ''' <summary>
    ''' These parameters are read once, when the form is constructed. The customer and card type
    ''' codes become the defaults for a new record in MojJalvarexKartKor_DodeliOdObj.
    ''' </summary>
    Private bSifraKupZaJalvarex As String = TekParam.ZemiStr("Sifra_KupZaJalvarex")
    Private bTipKartKorJalvarex As String = TekParam.ZemiStr("TipKartKor_Jalvarex")
    ''' <summary>
    ''' Trimmed so that the comparison with "D" in NacrtajEkran ignores surrounding spaces; only "D"
    ''' adds chkVIP to the layout.
    ''' </summary>
    Private bPodTipKart_Dali As String = TekParam.ZemiStr("PodTipKart_Dali").Trim
    Private WithEvents chkVIP As New OpstCheckBox

    ''' <summary>
    ''' The base constructor runs first, then InitializeComponent. After that, txtSifKor is replaced
    ''' by a Kluc bound to MojKartKor and to the four navigation buttons.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaKartKor, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()
        MojKartKor = LokObj
        txtSifKor = New Kluc("KartKor", 8, MojKartKor, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
        Me.PodTipMaska = "C"
    End Sub

#Region " Nasocuvanje i inicijalizacija "

    ''' <summary>
    ''' Each DodPole call places a label and control in the current group, below the previous field,
    ''' and ZavrsiGroup closes the group at width 624. The grids are built only after
    ''' DodajHandleriGlavni has hooked the main-tab fields.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()


        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-obj", 550, TekProm.fontTekNum, 9)

        '.Подготовка на главна форма / форма карактеристики
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovTabCelAnchorGore(MojTabCel, 515)

        NovTabEden("p-osn_pod", MojTabOsnPod, MojTabCel)
        NovContainer(MojTabOsnPod)
        KonfPrvGoreY = 5

        NovGroup(grboxOsn)

        'Eden Group vo moj Container Panel
        DodPole("p-korisnik", 8, lblSifKor, txtSifKor)

        ZavrsiGroup(624) 'shirina na grupa

        'posebni kontroli za Kartica korisnik Jalvarex
        NovGroup(grboxDrPod)

        DodPole("m-imeSredPrez", 10, lblPrvoImeKor, txtPrvoImeKor)
        DodPoleDesnoBezLbl(27, txtPrezime, lblPrvoImeKor, 25)
        NadoluTek(0.2)
        DodPole("m-datrag", 10, lblDatumRag, txtDatumRag)
        DodPole("m-adresa", 38, lblAdresa, txtAdresa)
        DodPole("m-posta", 5, lblPosta, txtPosta)
        DodPoleDesno("m-mesto", 13, lblMesto, txtMesto)

        NadoluTek(0.3)
        DodPole("m-mail", 20, lblEmail, txtEmail)

        DodPole("m-pol", 12, lblPol, lstPol)
        DodPoleDesno("m-bracstat", 13, lblBrStat, lstBrStatus)

        DodPole("m-prof", 20, lblProfesija, txtProfesija)

        DodPole("m-tel", 12, lblTel, txtTel)

        DodPole("m-mobil", 12, lblGlavaTelMobil, txtGlavaTelMobil)
        DodPole("m-tel2", 12, lblGlavaTel2, txtGlavaTel2)

        DodPoleDesno("m-nac_kon", 13, lblNacinKon, lstNacin_Kontakt)

        ' Moves the label so it lines up with the phone row. The list itself starts at the
        ' Profesija row, and its height is set to 110 in DrugoLoad, so it stands beside the rows
        ' that follow.
        lblNacinKon.Top = lblTel.Top

        lstNacin_Kontakt.Top = txtProfesija.Top

        DodPole("p-zabel", 38, lblZabelKart, txtZabelKart)

        ZavrsiGroup(624)

        NovGroup(grboxKraj)

        DodPoleOpis("m-kupuvac", 6, lblSifKup, txtSifKup, lblImeKup, 30)
        DodPoleOpis("m-tipkor", 4, lblSifra_TipKartKor, txtSifra_TipKartKor, lblIme_TipKartKor, 20)

        'и ако треба Checkbox
        If bPodTipKart_Dali = "D" Then

            DodPoleDesnoTxt(1, 5, lblSifra_TipKartKor, chkVIP)

            ' Overrides the left position set by DodPoleDesnoTxt so the checkbox sits in the same
            ' column as the contact list.
            chkVIP.Left = lstNacin_Kontakt.Left
            chkVIP.Text = "VIP"
            chkVIP.Font = New System.Drawing.Font(TekProm.fontTekNum, 10)


        End If

        DodPole("m-pocpopust", 4, lblPoc_Popust, txtPoc_Popust)

        DodPoleDesno("m-aktiven", 2, lblAktiven, txtAktiven, lblDodAktiven, "m-dod-dane")

        ' Narrowing and moving right by the same amount keeps the right edge fixed. For example,
        ' Left 100 and Width 150 give a right edge at 250; afterwards Left is 140, Width is 110,
        ' and the right edge is still 250.
        lblAktiven.Width -= 40
        lblAktiven.Left += 40
        DodPoleOpis("m-podgvo", 3, lblSifra_Oe_Podigni, txtSifra_oe_Podigni, lblImeOePodigni, 10)


        ZavrsiGroup(624)

        DodajHandleriGlavni()


        NovTabEden("detali_podkor", MojTabDetaliDeca, MojTabCel)
        NovContainer(MojTabDetaliDeca)
        NovBezGroup()

        Dim HelFnt11Num As New Font(TekProm.fontTekNum, 11)
        Dim HelFnt11 As New Font(TekProm.fontTek, 11)

        txtImeDete.Font = HelFnt11
        txtPolDete.Font = HelFnt11

        txtDatumRagDete.Font = HelFnt11Num
        txtDatumRagDete.DatumBox.Font = HelFnt11Num
        txtRegBrDete.Font = HelFnt11Num
        txtTelMobil.Font = HelFnt11Num
        txtZabelDete.Font = HelFnt11


        'Lista Detali Deca

        lstDetaliDeca = New NasLstEd(
                        "lpop", 12, 20, 590, 300, Nothing, True, HelFnt11Num, HelFnt11)


        With lstDetaliDeca

            .PocniCrtanje()
            .SpecFontKoloni = True
            ' The column keys "ImeDete", "Pol", "DatumRag", "RegBr", "TelMobil" and "ZabelDete"
            ' are the names SmestiDetaliDeca reads through Pole. The column order must match the
            ' acVr order in DodeliDetaliStavki.
            .DodajKolona("ImeDete", resTek.GetStrRob("m-ime_dete"), txtImeDete, 120, False, Nothing)
            .DodajKolona("Pol", resTek.GetStrRob("m-pol"), txtPolDete, 50, False, Nothing)
            .DodajKolona("DatumRag", resTek.GetStrRob("m-datrag"), txtDatumRagDete, 105, False, Nothing)
            .DodajKolona("RegBr", resTek.GetStrRob("p-regbr"), txtRegBrDete, 125, False, Nothing)
            .DodajKolona("TelMobil", resTek.GetStrRob("m-tel"), txtTelMobil, 120, False, Nothing)
            .DodajKolona("ZabelDete", resTek.GetStrRob("p-zabel"), txtZabelDete, 100, False, Nothing)

            .DodajRedica()

            .ZavrsiCrtanje()
            ' OdiVoNovRed returns True for every row.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Hooks the editors so that focus in this grid sets bGridAktiven, which blocks
            ' navigation preview.
            DodajHandleri1()
            .Pocni()

        End With

        lstDetaliDeca.MozeBrisenjeRed = True
        With MojTabDetaliDeca.Controls
            ' The editors and the date control's DatumBox are added to the same tab as the grid
            ' they edit.
            .AddRange(New Control() {lstDetaliDeca, txtImeDete, txtPolDete, txtDatumRagDete, _
                                     txtDatumRagDete.DatumBox, txtRegBrDete, txtTelMobil, txtZabelDete})
        End With


        ZavrsiNovBezGroup()


        NovTabEden("m-detali_milen", MojTabDetaliMilenici, MojTabCel)
        NovContainer(MojTabDetaliMilenici)
        NovBezGroup()

        'detali milenici
        txtImeMilenice.Font = HelFnt11
        txtVidMilenice.Font = HelFnt11
        txtZabelMilenice.Font = HelFnt11

        'lista detali milenici
        lstDetaliMilenici = New NasLstEd(
                        "lpop1", 12, 20, 560, 300, Nothing, True, HelFnt11Num, HelFnt11)

        With lstDetaliMilenici

            .PocniCrtanje()
            .SpecFontKoloni = True
            ' VidMilenice comes first here. It is also the column that decides whether a row is
            ' saved in SmestiDetaliMilenici.
            .DodajKolona("VidMilenice", resTek.GetStrRob("m-vid"), txtVidMilenice, 170, False, Nothing)
            .DodajKolona("ImeMilenice", resTek.GetStrRob("m-ime_milenice"), txtImeMilenice, 170, False, Nothing)
            .DodajKolona("ZabelMilenice", resTek.GetStrRob("p-zabel"), txtZabelMilenice, 170, False, Nothing)

            .DodajRedica()

            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri2()

            .Pocni()
        End With

        ZavrsiNovBezGroup()

        lstDetaliMilenici.MozeBrisenjeRed = True

        With MojTabDetaliMilenici.Controls
            .AddRange(New Control() {lstDetaliMilenici, txtVidMilenice, txtImeMilenice, txtZabelMilenice})
        End With

    End Sub

    ''' <summary>
    ''' The contact list is filled here, and its items must exist before DodeliDetaliStavki can
    ''' check them through CekirajOdLista. The Pol and marital status lists are filled last, so
    ''' OdberiZapisTocnaSifra has codes to select from.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifKor

        txtSifOe.Text = FiksnaOE
        ' Widens the form by 40 beyond the width the layout set.
        Me.Width += 40

        Dim HelFnt9Num As New Font(TekProm.fontTekNum, TekProm.fontGol)

        txtEmail.Font = HelFnt9Num

        txtLK.Font = HelFnt9Num 'se pobaruva da stoi isto kako za email
        Dim HelFnt11 As New Font(TekProm.fontTek, 11)

        txtPosta.Font = HelFnt9Num
        txtTel.Font = HelFnt9Num
        txtGlavaTelMobil.Font = HelFnt9Num
        txtGlavaTel2.Font = HelFnt9Num

        txtPrvoImeKor.Font = HelFnt11
        txtPrezime.Font = HelFnt11

        ' The tall list spans several field rows beside it; see the Top alignment in NacrtajEkran.
        lstNacin_Kontakt.Height = 110
        lstNacin_Kontakt.PopolniListaBezId("NacKonKart")

        lstBrStatus.Font = HelFnt9Num
        lstPol.Font = HelFnt9Num

        NapolniPol()
        NapolniBracniStatusi()

    End Sub


    Private Sub NapolniPol()
        Dim hndMoj As New hndPol("S")

        hndMoj.NapolniLista(lstPol)

    End Sub

    Private Sub NapolniBracniStatusi()
        Dim hndMoj As New hndBracenStatus("S")

        hndMoj.NapolniLista(lstBrStatus)

    End Sub



    ''' <summary>
    ''' Fixed form height of 620.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    ''' <summary>
    ''' Entering any main-tab field clears both grid flags, which lets navigation preview run again.
    ''' </summary>
    Private Sub DodajHandleriGlavni()
        'Levo-osn
        AddHandler txtSifKor.Enter, AddressOf Pole_Enter
        AddHandler txtPrvoImeKor.Enter, AddressOf Pole_Enter

        AddHandler txtPrezime.Enter, AddressOf Pole_Enter
        AddHandler txtDatumRag.Enter, AddressOf Pole_Enter
        AddHandler txtAdresa.Enter, AddressOf Pole_Enter
        AddHandler txtPosta.Enter, AddressOf Pole_Enter
        AddHandler txtMesto.Enter, AddressOf Pole_Enter

        AddHandler txtEmail.Enter, AddressOf Pole_Enter
        AddHandler txtLK.Enter, AddressOf Pole_Enter
        AddHandler lstPol.Enter, AddressOf Pole_Enter
        AddHandler lstBrStatus.Enter, AddressOf Pole_Enter
        AddHandler txtProfesija.Enter, AddressOf Pole_Enter
        AddHandler txtTel.Enter, AddressOf Pole_Enter
        AddHandler txtGlavaTelMobil.Enter, AddressOf Pole_Enter
        AddHandler txtGlavaTel2.Enter, AddressOf Pole_Enter

        AddHandler lstNacin_Kontakt.Enter, AddressOf Pole_Enter
        AddHandler txtZabelKart.Enter, AddressOf Pole_Enter

        AddHandler txtSifKup.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_TipKartKor.Enter, AddressOf Pole_Enter
        AddHandler txtPoc_Popust.Enter, AddressOf Pole_Enter
        AddHandler txtAktiven.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_oe_Podigni.Enter, AddressOf Pole_Enter
        AddHandler chkVIP.Enter, AddressOf Pole_Enter
    End Sub

    Private Sub DodajHandleri1()
        'Detali Deca
        AddHandler txtImeDete.Enter, AddressOf Pole_Enter1
        AddHandler txtPolDete.Enter, AddressOf Pole_Enter1
        AddHandler txtDatumRagDete.Enter, AddressOf Pole_Enter1
        AddHandler txtRegBrDete.Enter, AddressOf Pole_Enter1
        AddHandler txtTelMobil.Enter, AddressOf Pole_Enter1
        AddHandler txtZabelDete.Enter, AddressOf Pole_Enter1
        AddHandler txtImeDete.KeyDown, AddressOf Pole_KeyDown1
        AddHandler txtPolDete.KeyDown, AddressOf Pole_KeyDown1
        AddHandler txtDatumRagDete.KeyDown, AddressOf Pole_KeyDown1
        AddHandler txtRegBrDete.KeyDown, AddressOf Pole_KeyDown1
        AddHandler txtTelMobil.KeyDown, AddressOf Pole_KeyDown1
        AddHandler txtZabelDete.KeyDown, AddressOf Pole_KeyDown1
    End Sub

    Private Sub DodajHandleri2()
        'Detali Milenici
        AddHandler txtImeMilenice.Enter, AddressOf Pole_Enter2
        AddHandler txtVidMilenice.Enter, AddressOf Pole_Enter2
        AddHandler txtZabelMilenice.Enter, AddressOf Pole_Enter2
        AddHandler txtImeMilenice.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtVidMilenice.KeyDown, AddressOf Pole_KeyDown2
        AddHandler txtZabelMilenice.KeyDown, AddressOf Pole_KeyDown2
    End Sub

    ''' <summary>
    ''' Never blocks moving to a new row; OdRed is ignored.
    ''' </summary>
    Private Function OdiVoNovRed( _
                            ByVal OdRed As Integer _
                                ) As Boolean

        Return True
    End Function

    ''' <summary>
    ''' Resets the object, redisplays it, and returns focus to the key field when that field is
    ''' editable. The final Decekiraj clears every contact check that DodeliDetaliStavki may have
    ''' set.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojKartKor.Odnovo()
        MojJalvarexKartKor_DodeliOdObj()

        If txtSifKor.Enabled Then
            MojTabCel.SelectedTab = MojTabOsnPod

            Me.ActiveControl = txtSifKor

        End If

        lstNacin_Kontakt.Decekiraj()
    End Sub
#End Region

#Region " Event handleri "

    ''' <summary>
    ''' Runs when MojKartKor raises DodeliOdObj, and is also called directly from OdPocetok.
    ''' </summary>
    Protected Sub MojJalvarexKartKor_DodeliOdObj() Handles MojKartKor.DodeliOdObj


        With Me.MojKartKor
            txtSifKor.Text = .Sifra_Kor
            txtAdresa.Text = .Adresa
            txtPosta.Text = .Posta
            txtMesto.Text = .SMesto
            txtTel.Text = .Telefon
            txtGlavaTelMobil.Text = .TelMobil
            txtGlavaTel2.Text = .Tel2
            txtLK.Text = .LK
            txtAktiven.Text = .Aktiven

            ' Only "V" checks the box; chkVIP_Validated writes back either "V" or an empty string.
            If .PodTipKart = "V" Then
                chkVIP.Checked = True

            Else
                chkVIP.Checked = False


            End If

            txtSifKup.Text = .Sifra_Kup
            lblImeKup.Text = .ImeKup
            txtSifra_TipKartKor.Text = .Sifra_TipKartKor
            lblIme_TipKartKor.Text = .ImeKartKor
            txtPoc_Popust.Text = .Poc_Popust.ToString
            txtSifra_oe_Podigni.Text = .Sifra_Oe_POdigni
            txtPrvoImeKor.Text = .Ime
            txtSrednoIme.Text = .SrednoIme
            txtPrezime.Text = .Prezime

            txtDatumRag.Value = .Datum_Rag

            txtEmail.Text = .Email

            txtProfesija.Text = .Profesija

            lstPol.OdberiZapisTocnaSifra(.Pol)
            Me.lstBrStatus.OdberiZapisTocnaSifra(.BracenStatus)

            txtZabelKart.Text = .ZabelKart


            ' For a new record, each default is written both to the control and to MojKartKor.
            ' This matters because the Validated handlers only run for controls the user leaves.
            If .SostObj = SostDataObj.DefiniranNov Then
                txtSifKup.Text = bSifraKupZaJalvarex
                MojKartKor.Sifra_Kup = bSifraKupZaJalvarex
                lblImeKup.Text = UnvKomObj.KomDajIme(bSifraKupZaJalvarex)

                txtSifra_TipKartKor.Text = bTipKartKorJalvarex
                MojKartKor.Sifra_TipKartKor = bTipKartKorJalvarex
                lblIme_TipKartKor.Text = BazaTipKartKor.ImeDaj(bTipKartKorJalvarex)

                txtMesto.Text = TekParam.MestoPret
                .SMesto = txtMesto.Text
                txtPosta.Text = "1000"
                .Posta = txtPosta.Text
                txtDatumRag.Value = DatVre.PrvDatumGod("01/01/1900")
                .Datum_Rag = txtDatumRag.Value

            End If

            ' Rebuilds the grids only after the scalar fields have been displayed.
            DodeliDetaliStavki()


        End With

    End Sub

    ''' <summary>
    ''' Mirrors the Smesti methods. DECA fills the columns from ImeDetal, Pol, Datum_Rag, ImeDetal2,
    ''' TelMobil and Tel2. MILENICI puts ImeDetal2 first, then ImeDetal and Tel2. For KONTAKT, only
    ''' ImeDetal2 is collected for the check list, and any other Tip_Detal is skipped.
    ''' </summary>
    Private Sub DodeliDetaliStavki()

        Dim bBrKontakt As Integer
        Dim iB As Integer

        Dim bBrKorDet As Integer

        ' With no details, the upper bound of -1 makes the loop run zero times.
        If MojKartKor.KartKorDetaliSite Is Nothing Then
            bBrKorDet = -1
        Else
            bBrKorDet = UBound(MojKartKor.KartKorDetaliSite)
        End If
        bBrKontakt = -1

        ' Both grids are cleared and filled inside a PocniCrtanje/ZavrsiCrtanjeBezFokus bracket.
        ' The BezFokus calls finish them without taking focus from the main tab.
        lstDetaliDeca.PocniCrtanje()
        lstDetaliDeca.BrisiLista()

        lstDetaliMilenici.PocniCrtanje()
        lstDetaliMilenici.BrisiLista()

        Dim acKontakti() As String
        With MojKartKor
            For iB = 0 To bBrKorDet
                With .KartKorDetaliSite(iB)


                Select Case .Tip_Detal

                    Case "DECA"
                        Dim acVr(5) As String
                        acVr(0) = .ImeDetal
                        acVr(1) = .Pol
                        acVr(2) = Konv.ObjVoStr(.Datum_Rag)
                        acVr(3) = .ImeDetal2
                        acVr(4) = .TelMobil
                        acVr(5) = .Tel2

                        lstDetaliDeca.DodajRedica(acVr)

                    Case "MILENICI"
                        Dim acVr(2) As String
                        acVr(0) = .ImeDetal2
                        acVr(1) = .ImeDetal
                        acVr(2) = .Tel2

                        lstDetaliMilenici.DodajRedica(acVr)
                    Case "KONTAKT"
                        bBrKontakt += 1

                        ' The array grows one slot per KONTAKT detail. It stays Nothing when there
                        ' are none, and the check at the end of the method relies on that.
                        ReDim Preserve acKontakti(bBrKontakt)
                        acKontakti(bBrKontakt) = .ImeDetal2

                End Select
                End With
            Next
        End With

        ' A call without values ends each grid after the loaded rows, the same call used when the
        ' grid is first built.
        lstDetaliDeca.DodajRedica()
        lstDetaliDeca.ZavrsiCrtanjeBezFokus()
        lstDetaliDeca.PocniBezFokus()
        lstDetaliMilenici.DodajRedica()
        lstDetaliMilenici.ZavrsiCrtanjeBezFokus()
        lstDetaliMilenici.PocniBezFokus()
        Me.lstNacin_Kontakt.Decekiraj()
        If acKontakti Is Nothing Then
        Else
            Me.lstNacin_Kontakt.CekirajOdLista(acKontakti)
        End If

    End Sub

    ''' <summary>
    ''' Runs its checks in order: the type must exist, the type must allow personal details, the
    ''' prefix must match, and Pol and BracenStatus must be set. Each failure shows a message, moves
    ''' focus where possible and returns False before any detail is rebuilt.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean

        Dim DaliPrekin As Boolean = True

        DrugoProveriAkc = True

        Dim MojTipKartKor As New BazaTipKartKor
        Dim Greski As Greski

        ' An empty type code or a failed Podigni both lead to the "nepostoi-tipkor" message.
        If MojKartKor.Sifra_TipKartKor <> "" _
        AndAlso MojTipKartKor.Podigni(MojKartKor.Sifra_TipKartKor, PodigniOpcii.Postoecki, Greski) Then
        Else
            Msg.Kazi("nepostoi-tipkor")
            If txtSifra_TipKartKor.Enabled Then
                MojTabCel.SelectedTab = MojTabOsnPod
                Me.ActiveControl = txtSifra_TipKartKor
            End If
            Return False
        End If
        If MojTipKartKor.DaliPersDetali <> "D" Then
            Msg.Kazi("nesoodv-tipkor")
            If txtSifra_TipKartKor.Enabled Then
                MojTabCel.SelectedTab = MojTabOsnPod
                Me.ActiveControl = txtSifra_TipKartKor
            End If

            Return False
        End If

        ' With PrefixKod "AB", a Sifra_Kor of "AB0001" passes and "CD0001" fails. An empty
        ' PrefixKod skips the check.
        If MojTipKartKor.PrefixKod <> "" AndAlso Not MojKartKor.Sifra_Kor.StartsWith(MojTipKartKor.PrefixKod) Then
            Msg.Kazi("zaed_prefix")
            ' DaliPrekin is always True, so this tests only whether the type field is enabled.
            If txtSifra_TipKartKor.Enabled = DaliPrekin Then
                MojTabCel.SelectedTab = MojTabOsnPod
                Me.ActiveControl = txtSifra_TipKartKor
            End If
            Return False
        End If


        With MojKartKor
            Dim strPoraka As String
            strPoraka = resTek.GetStrRob("nevneseno")

            ' Tested on the object rather than the combo boxes, so the values come from the
            ' Validated handlers or from the loaded record.
            If .Pol.Trim = "" Then
                MsgBox(strPoraka & " " & resTek.GetStrRob("m-pol"))
                Return False
            End If

            If .BracenStatus.Trim = "" Then
                MsgBox(strPoraka & " " + resTek.GetStrRob("m-bracstat"))
                Return False
            End If

        End With

        ' One running index, starting at -1, is passed by reference through all three Smesti calls
        ' so each appends after the previous one. The children's method must run first because it
        ' resets the array.
        Dim bBr As Integer
        bBr = -1

        Dim acStavki() As BazaKartKor.KorDetaliStr

        SmestiDetaliDeca(acStavki, bBr)
        SmestiDetaliMilenici(acStavki, bBr)
        SmestiDetaliKontakti(acStavki, bBr)
        ' When no row or check qualifies, acStavki is the zero-length array from ReDim (-1), so
        ' KartKorDetaliSite becomes empty rather than Nothing.
        If acStavki.Length >= 0 Then
            MojKartKor.KartKorDetaliSite = acStavki
        End If

        Return DrugoProveriAkc

    End Function

    ''' <summary>
    ''' Pole addresses rows from 1, hence the i + 1. Rows with a blank ImeDete are skipped, and
    ''' Rbr_Detal counts from 1 within this type only. For example, rows "X", "", "Y" with jW at -1
    ''' give acStavki(0) with Rbr_Detal 1 and acStavki(1) with Rbr_Detal 2, leaving jW at 1.
    ''' </summary>
    Private Sub SmestiDetaliDeca(ByRef acStavki() As BazaKartKor.KorDetaliStr, ByRef jW As Integer)

        Dim iMax As Integer = lstDetaliDeca.BrojNaRedici - 1
        Dim i As Integer
        Dim j As Integer = -1

        ' Resets the shared array even when the grid is empty, so nothing from an earlier call
        ' survives.
        ReDim acStavki(-1)

        If iMax < 0 Then Exit Sub

        'Кор Детали
        For i = 0 To iMax
            If lstDetaliDeca.Pole("ImeDete", i + 1).Trim <> "" Then
                'Да се смести во БД
                jW = jW + 1
                j = j + 1
                ReDim Preserve acStavki(jW)
                With acStavki(jW)
                    .Rbr_Detal = j + 1
                    .Sifra_Kor = txtSifKor.Text
                    .Tip_Detal = "DECA"
                    .ImeDetal = lstDetaliDeca.Pole("ImeDete", i + 1).Trim
                    .Pol = lstDetaliDeca.Pole("Pol", i + 1).Trim

                    .Datum_Rag = Konv.ObjVoDate(lstDetaliDeca.Pole("DatumRag", i + 1))

                    ' RegBr is stored in ImeDetal2 and ZabelDete in Tel2, which is the mapping
                    ' DodeliDetaliStavki reads back.
                    .ImeDetal2 = lstDetaliDeca.Pole("RegBr", i + 1).Trim
                    .TelMobil = lstDetaliDeca.Pole("TelMobil", i + 1).Trim
                    .Tel2 = lstDetaliDeca.Pole("ZabelDete", i + 1).Trim
                End With
            End If
        Next

    End Sub

    ''' <summary>
    ''' Appends to the array left by SmestiDetaliDeca without resetting it. Only rows with a
    ''' non-blank VidMilenice are stored, each with Datum_Rag set to Konv.DefDatum and its own
    ''' Rbr_Detal sequence starting at 1.
    ''' </summary>
    Private Sub SmestiDetaliMilenici(ByRef acStavki() As BazaKartKor.KorDetaliStr, ByRef jW As Integer)

        Dim iMax As Integer = lstDetaliMilenici.BrojNaRedici - 1
        Dim i As Integer
        Dim j As Integer = -1

        If iMax < 0 Then Exit Sub

        'Кор Детали
        For i = 0 To iMax
            If lstDetaliMilenici.Pole("VidMilenice", i + 1).Trim <> "" Then
                'Оваа се смести во БД
                jW = jW + 1
                j = j + 1
                ReDim Preserve acStavki(jW)
                With acStavki(jW)
                    .Rbr_Detal = j + 1
                    .Sifra_Kor = txtSifKor.Text
                    .Tip_Detal = "MILENICI"
                    .ImeDetal = lstDetaliMilenici.Pole("ImeMilenice", i + 1).Trim
                    .ImeDetal2 = lstDetaliMilenici.Pole("VidMilenice", i + 1).Trim
                    .Datum_Rag = Konv.DefDatum
                    .Tel2 = lstDetaliMilenici.Pole("ZabelMilenice", i + 1).Trim
                End With
            End If
        Next
    End Sub

    ''' <summary>
    ''' One KONTAKT detail is added per checked item, numbered from 1. ImeDetal2 holds the item's
    ''' value, which DodeliDetaliStavki passes to CekirajOdLista to restore the check.
    ''' </summary>
    Private Sub SmestiDetaliKontakti(ByRef acStavki() As BazaKartKor.KorDetaliStr, ByRef jW As Integer)
        Dim iB As Integer

        Dim j As Integer = -1
        Dim bDaSelektiral As Boolean = True

        For iB = 0 To lstNacin_Kontakt.Items.Count - 1
            If lstNacin_Kontakt.GetItemChecked(iB) = bDaSelektiral Then

                ' The item is selected because the lines below read SelectedItem and SelectedValue
                ' instead of indexing item iB.
                Me.lstNacin_Kontakt.SetSelected(iB, True)

                jW += 1

                j = j + 1
                ReDim Preserve acStavki(jW)
                With acStavki(jW)
                    .Rbr_Detal = j + 1
                    .Sifra_Kor = txtSifKor.Text
                    .Tip_Detal = "KONTAKT"

                    .ImeDetal = Konv.ObjVoStr(Me.lstNacin_Kontakt.GetItemText(Me.lstNacin_Kontakt.SelectedItem))
                    .ImeDetal2 = Konv.ObjVoStr(Me.lstNacin_Kontakt.SelectedValue)
                    .Datum_Rag = Konv.ObjVoDate(DBNull.Value)
                End With
            End If

        Next

    End Sub

    ''' <summary>
    ''' Any tab change clears both grid flags through Pole_Enter, so switching away from a grid tab
    ''' re-enables navigation preview.
    ''' </summary>
    Private Sub MojTabCel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MojTabCel.SelectedIndexChanged

        If MojTabCel.SelectedTab Is MojTabOsnPod Then
            ' The key field gets focus only while it can still be edited. Mono raises this event
            ' already when NacrtajEkran adds the first tab, before the field is on the form.
            If txtSifKor.Enabled = True AndAlso txtSifKor.ReadOnly = False AndAlso Me.Contains(txtSifKor) Then Me.ActiveControl = txtSifKor
        End If

        Pole_Enter(Nothing, Nothing)
    End Sub

#End Region

#Region " Metodi "

    ''' <summary>
    ''' Joins the first name and surname with one space; the middle name is not included. For
    ''' example, "X" and "Y" give "X Y".
    ''' </summary>
    Private Sub ZalepiZaImeKor()
        MojKartKor.ImeKor = txtPrvoImeKor.Text & " " & txtPrezime.Text
    End Sub

#End Region

#Region " Bind akcii "

    ''' <summary>
    ''' Each Validated handler copies one control into MojKartKor once focus leaves it, and this is
    ''' how edits in these fields reach the object.
    ''' </summary>
    Private Sub txtGlavaTel2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGlavaTel2.Validated
        MojKartKor.Tel2 = txtGlavaTel2.Text
    End Sub


    Private Sub txtGlavaTelMobil_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGlavaTelMobil.Validated
        MojKartKor.TelMobil = txtGlavaTelMobil.Text
    End Sub

    Private Sub txtPrvoImeKor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrvoImeKor.Validated
        MojKartKor.Ime = txtPrvoImeKor.Text
        ZalepiZaImeKor()

    End Sub

    Private Sub txtSrednoIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSrednoIme.Validated
        MojKartKor.SrednoIme = txtSrednoIme.Text

        ZalepiZaImeKor()
    End Sub

    Private Sub txtPrezime_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrezime.Validated
        MojKartKor.Prezime = txtPrezime.Text
        ZalepiZaImeKor()
    End Sub

    Private Sub txtDatumRag_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumRag.Validated
        MojKartKor.Datum_Rag = txtDatumRag.Value
    End Sub

    Private Sub txtEmail_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmail.Validated
        MojKartKor.Email = txtEmail.Text
    End Sub

    ''' <summary>
    ''' Stores the selected code, not the displayed text, and that is the form OdberiZapisTocnaSifra
    ''' expects when the record is shown again.
    ''' </summary>
    Private Sub lstPol_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPol.Validated
        MojKartKor.Pol = lstPol.SelektiranaSifra()
    End Sub

    Private Sub txtProfesija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProfesija.Validated
        MojKartKor.Profesija = txtProfesija.Text
    End Sub

    Private Sub txtZabelKart_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZabelKart.Validated
        MojKartKor.ZabelKart = txtZabelKart.Text
    End Sub

    Private Sub lstBrStatus_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstBrStatus.Validated
        MojKartKor.BracenStatus = lstBrStatus.SelektiranaSifra()
    End Sub

    Private Sub txtSifra_Oe_podigni_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_oe_Podigni.Validated
        MojKartKor.Sifra_Oe_POdigni = txtSifra_oe_Podigni.Text
    End Sub

    ''' <summary>
    ''' Navigation preview is refused while focus is in either grid editor.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven OrElse bGridAktiven2 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Clears both flags. It is also called with Nothing arguments from the tab-change handler.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridAktiven2 = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
        bGridAktiven2 = False
    End Sub

    Private Sub Pole_Enter2(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven2 = True
        bGridAktiven = False
    End Sub


    ''' <summary>
    ''' The checked state maps to PodTipKart "V", and the unchecked state to an empty string.
    ''' </summary>
    Private Sub chkVIP_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkVIP.Validated

        If chkVIP.Checked = True Then
            MojKartKor.PodTipKart = "V"
        Else : MojKartKor.PodTipKart = ""
        End If


    End Sub

    Private Sub Pole_KeyDown1(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    End Sub

    Private Sub Pole_KeyDown2(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    End Sub


#End Region


End Class
