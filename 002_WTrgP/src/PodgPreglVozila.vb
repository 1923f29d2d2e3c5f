Imports System.Drawing.Printing
Imports System.Drawing.Printing.PrinterSettings

Public Class PodgPreglVozila
    Inherits PodgOpst

    Dim GreskaProv As New System.Windows.Forms.ErrorProvider

    Public Sub New( _
ByVal AktMoznost As String)

        MyBase.New("", AktMoznost, True)

        lblDatDo = New System.Windows.Forms.Label
        lblZapSo = New System.Windows.Forms.Label
        txtDatDo = New WTrgP.DatumTextBox
        txtZapSO = New WTrgP.StrTextBox(20, "", True, Nothing)
        lblDatOd = New System.Windows.Forms.Label
        txtDatOd = New WTrgP.DatumTextBox
        lblSifra_Art_Od = New System.Windows.Forms.Label
        lblIme_Art_Od = New System.Windows.Forms.Label
        ' Both article boxes look up the KatArt list, and their Text values go unchanged to the
        ' report as the from and to article codes.
        txtSifra_Art_Od = _
        New TugaSifra("KatArt", 6, lblIme_Art_Od, Nothing)
        lblSifra_Art_Do = New System.Windows.Forms.Label
        lblIme_Art_Do = New System.Windows.Forms.Label
        txtSifra_Art_Do = New TugaSifra("KatArt", 6, _
lblIme_Art_Do, Nothing)
        lblDrugo1 = New System.Windows.Forms.Label
        lblIme_1 = New System.Windows.Forms.Label
        ' The six classification combos share one setup and differ only in list name; IzvrsiPrikaz
        ' reads their trimmed SelektiranaSifra rather than their text, so a padded code is sent
        ' without trailing spaces.
        txtDrugo1 = New OpstTugaComboBox("Drugo1", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
        lblDrugo2 = New System.Windows.Forms.Label
        lblIme_2 = New System.Windows.Forms.Label
        txtDrugo2 = New OpstTugaComboBox("Drugo2", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
        lblDrugo3 = New System.Windows.Forms.Label
        lblIme_3 = New System.Windows.Forms.Label
        txtDrugo3 = New OpstTugaComboBox("Drugo3", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
        lblDrugo4 = New System.Windows.Forms.Label
        lblIme_4 = New System.Windows.Forms.Label
        txtDrugo4 = New OpstTugaComboBox("Drugo4", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
        lblSifra_drg = New System.Windows.Forms.Label
        lblIme_drg = New System.Windows.Forms.Label
        txtSifra_drg = New OpstTugaComboBox("DrgPodel", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
        lblSifra_Drg1 = New System.Windows.Forms.Label
        lblIme_drg1 = New System.Windows.Forms.Label
        txtSifra_Drg1 = New OpstTugaComboBox("DrgPodel1", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
        lblSifra_Kup = New System.Windows.Forms.Label
        lblImeKup = New System.Windows.Forms.Label
        txtSifra_Kup = New WTrgP.TugaSifra("Komint", 6, lblImeKup, Nothing)
        lblSifra_podg = New System.Windows.Forms.Label
        lblImePodg = New System.Windows.Forms.Label
        txtSifra_Podg = New WTrgP.OpstTugaComboBox("Podgrupi", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
        lblSifra_gr = New System.Windows.Forms.Label
        lblImeGr = New System.Windows.Forms.Label
        txtSifra_Gr = New WTrgP.OpstTugaComboBox("Grupi", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
        lblGodProiz = New System.Windows.Forms.Label
        lblModGod = New System.Windows.Forms.Label
        lblBrSasija = New System.Windows.Forms.Label
        lblBrMotor = New System.Windows.Forms.Label
        ' The two year boxes are built with size 4 and the chassis and motor boxes with size 30;
        ' all four are passed as typed, without trimming.
        txtGodProiz = New WTrgP.StrTextBox(4, "", True, Nothing)
        txtModGod = New WTrgP.StrTextBox(4, "", True, Nothing)
        txtBrSasija = New WTrgP.StrTextBox(30, "", True, Nothing)
        txtBrMotor = New WTrgP.StrTextBox(30, "", True, Nothing)
        'kraj na inic. kontroli

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


    Protected Overloads Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function

    Protected Overloads Overrides Function ImeInterno() As String

        ' The internal name joins ImeNaUserot with a fixed suffix, so it changes with that value.
        Return ImeNaUserot & "PreglRes"

    End Function


    Protected Overloads Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)


        NovContainer(pnlLev)
        NovBezGroup()


        '-------------vo lev----------------------

        NadoluTekMe(1)

        DodPoleOpisMe("p-art_od", 6, lblSifra_Art_Od, txtSifra_Art_Od, lblIme_Art_Od, 10)

        DodPoleOpisMe("p-art_do", 6, lblSifra_Art_Do, txtSifra_Art_Do, lblIme_Art_Do, 10)

        NadoluTekMe(1)
        DodPoleMe("p-dat_vnes", 8, lblDatOd, txtDatOd)
        ' Puts the end date beside the start date on the same row; unlike DodPoleMe, this call
        ' takes no caption key.
        DodPoleMeDesnoTxt(1, 8, lblDatDo, txtDatDo)

        NadoluTekMe(1)
        DodPoleMe("m-zapso", 8, lblZapSo, txtZapSO)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)

        '------------------vo des-------------------------
        NovBezGroup()
        ' The right panel starts only 0.3 rows down, against a full row on the left.
        NadoluTekMe(0.3)

        DodPoleOpisMe("m-drg1", 15, lblDrugo1, txtDrugo1, lblIme_1, 10)
        DodPoleOpisMe("m-drg2", 15, lblDrugo2, txtDrugo2, lblIme_2, 10)
        DodPoleOpisMe("m-drg3", 15, lblDrugo3, txtDrugo3, lblIme_3, 10)
        DodPoleOpisMe("m-drg4", 15, lblDrugo4, txtDrugo4, lblIme_4, 10)

        DodPoleOpisMe("m-drg", 15, lblSifra_drg, txtSifra_drg, lblIme_drg, 10)
        DodPoleOpisMe("m-drgz", 15, lblSifra_Drg1, txtSifra_Drg1, lblIme_drg1, 10)


        DodPoleOpisMe("p-proizv", 6, lblSifra_Kup, txtSifra_Kup, lblImeKup, 10)
        DodPoleOpisMe("Podgrupa", 13, lblSifra_podg, txtSifra_Podg, lblImePodg, 10)
        DodPoleOpisMe("Grupa", 16, lblSifra_gr, txtSifra_Gr, lblImeGr, 10)

        NadoluTekMe(1)

        DodPoleMe("m-godproiz", 8, lblGodProiz, txtGodProiz)
        DodPoleMe("m-godmodel", 8, lblModGod, txtModGod)
        DodPoleMe("m-brsasia", 8, lblBrSasija, txtBrSasija)
        DodPoleMe("m-brmotor", 8, lblBrMotor, txtBrMotor)


        ZavrsiNovBezGroup()
        DefContainer()

    End Sub

    Protected Overloads Overrides Sub DrugoLoad()
        ActiveControl = txtSifra_Art_Od
        ' The start date defaults to three years before today (for example, day X of year N
        ' becomes day X of year N-3), and the screen output option is preselected.
        txtDatOd.Value = System.DateTime.Today().AddYears(-3)
        btnEkran.Checked = True

    End Sub
    Private Sub IminjataPostavi()


    End Sub

    Protected Overloads Overrides Function TocnaVisina() As Integer
        ' Height comes from ZgolemenaVisina with a factor of 2.9 rather than from a fixed pixel
        ' value.
        Return ZgolemenaVisina(2.9F)
    End Function

    Protected Overloads Overrides Sub NaknPoPotv()

        ' After a confirmed run, focus returns to the first article code so a new range can be
        ' typed straight away.
        ActiveControl = txtSifra_Art_Od

    End Sub

    Protected Overloads Overrides Sub IzvrsiPrikaz()
        ' The end date is moved one day forward before it is sent, so an end of the 10th goes as
        ' the 11th at midnight and times within the end day lie below the value passed; the start
        ' date goes as box text, while this bound goes through Date.ToString.
        Dim Dat As Date = txtDatDo.Value.AddDays(1)
        ' Argument order must match PreglVozila: the two dates, the article range, the six
        ' classification codes, producer, subgroup, group, then the five free-text fields.
        IzvMater.PreglVozila(KadeIzv, txtDatOd.Text, Dat.ToString, txtSifra_Art_Od.Text, txtSifra_Art_Do.Text, txtDrugo1.SelektiranaSifra.Trim, txtDrugo2.SelektiranaSifra.Trim, txtDrugo3.SelektiranaSifra.Trim, txtDrugo4.SelektiranaSifra.Trim, txtSifra_drg.SelektiranaSifra.Trim, txtSifra_Drg1.SelektiranaSifra.Trim, txtSifra_Kup.Text, txtSifra_Podg.SelektiranaSifra.Trim, txtSifra_Gr.SelektiranaSifra.Trim, txtZapSO.Text, txtGodProiz.Text, txtModGod.Text, txtBrSasija.Text, txtBrMotor.Text)
    End Sub

End Class
