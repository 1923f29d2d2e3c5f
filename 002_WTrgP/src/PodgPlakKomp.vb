''' <summary>
''' Collects the parameters for one of two reports and starts it, choosing layout, list source and
''' report call from sKojIzv, which the KojIzv property sets. When sKojIzv is "KONF", NacrtajEkran
''' lays out a date, an account list, a customer code range and a day count, DrugoLoad fills the
''' accounts from a stored procedure, and IzvrsiPrikaz calls IzvMater.BarKonf. Otherwise the form
''' shows a date, the code range, a checkbox, a group code and the account list, and IzvrsiPrikaz
''' calls IzvFin.IzvPlakKomp with a price kind taken from the radio pair. NacrtajEkran, DrugoLoad
''' and DefMeniLevo all read sKojIzv, so the value in place when they run decides what the user
''' sees.
''' </summary>
Public Class PodgPlakKomp
    Inherits PodgOpst

#Region "Пол,глобални- општи промелниви"

    ' Основни контроли од кои зависи работата на формата
    Private GreskaProv As New System.Windows.Forms.ErrorProvider()
    Private lblGOrgEd As New System.Windows.Forms.Label()
    Private lblGImeOrgEd As New System.Windows.Forms.Label()
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)


    'priv-datum
    Private lblDatum As New System.Windows.Forms.Label()
    Private WithEvents txtDatum As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private lblPod1 As New System.Windows.Forms.Label()
    Private lblImePod1 As New System.Windows.Forms.Label()
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)

    Private lblKto As New System.Windows.Forms.Label()
    Private WithEvents lstKto As New WTrgP.OpstChkListBox

    '07.2.2008-Препиши ги кодовите од 03 за овие изв.
    Private lblSifra As New System.Windows.Forms.Label()
    Private lblImeSifra As New System.Windows.Forms.Label()
    Private lblImeSifraOd As New System.Windows.Forms.Label()
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)

    Private lblDena As New System.Windows.Forms.Label()
    Private WithEvents txtBrDena As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

    Private lblDobOdKatart As New System.Windows.Forms.Label()
    Private WithEvents chDobOdKatart As New OpstCheckBox()
    Private WithEvents optPoslNab As New WTrgP.OpstRadioButton
    Private WithEvents optProsNab As New WTrgP.OpstRadioButton
    Private grboxOpt As New System.Windows.Forms.GroupBox()

    ''' <summary>
    ''' Has no initializer, so it starts as Nothing; VB string comparison treats Nothing as equal to
    ''' "", so the tests against "" below also hold for an unset value.
    ''' </summary>
    Private sKojIzv As String 'Се чита и се топи

#End Region

#Region "Пол,глобални-форма"

    'Податоци за формата

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost, True)
        ' Add any initialization after the InitializeComponent() call
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String

        Return ""
    End Function

    Protected Overrides Function ImeInterno() As String

        ' The name joins the user name, the variant and a fixed suffix, so each user and variant
        ' gets its own name; for example, user "ANA" with "KONF" gives "ANAKONFPodgPlakKomp".
        Return modPrv.ImeNaUserot & sKojIzv & "PodgPlakKomp"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-zal_po_oe", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovContainer(pnlLev)
        ' Only the unset or empty variant gets the price radio group; for any other value the two
        ' radio buttons stay off screen, but IzvrsiPrikaz still reads optProsNab, which DrugoLoad
        ' checks.
        If sKojIzv = "" Then 'Само за изв.Е коишто не се конфиг
            NovGroupRadio(grboxOpt, pnlLev, "p-prik_cena")
            DodPoleRadio("p-pros_nab", optProsNab)
            DodPoleRadio("p-posl_nab", optPoslNab)
            ZavrsiGroupRadio(190)
        End If
        NovBezGroup()

        ' "KONF" asks for the day count and no group code or checkbox; every other value,
        ' including an unknown one, gets the second layout.
        If sKojIzv = "KONF" Then
            NadoluTekMe(0.01)
            DodPoleMe("dat-za-saldo", 8, lblDatum, txtDatum)
            DodPoleMe("m-kto", 18, lblKto, lstKto)
            NadoluTekMe(4)
            DodPoleMe("meni-komint", 6, lblSifra, txtSifraOd)
            DodPoleMeDesnoTxt(1, 6, lblSifra, txtSifraDo)
            DodPoleMe("prazen", 30, lblImeSifraOd, lblImeSifraOd)
            DodPoleMe("brden-vratido", 5, lblDena, txtBrDena)
        Else

            DodPoleMe("datum", 8, lblDatum, txtDatum)
            DodPoleMe("meni-komint", 6, lblSifra, txtSifraOd)
            DodPoleMeDesnoTxt(1, 6, lblSifra, txtSifraDo)
            DodPoleMe("prazen", 30, lblImeSifraOd, lblImeSifraOd)
            DodPoleMe("prazen", 15, lblDobOdKatart, chDobOdKatart)
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
            DodPoleMe("m-kto", 18, lblKto, lstKto)
            NadoluTekMe(2)
        End If
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)


        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtDatum

        If sKojIzv = "KONF" Then
            ' The account list source follows the same variant test as the layout, so the list
            ' matches the report that IzvrsiPrikaz will call.
            lstKto.PopOdProcedura("sp_Daj_DenKonta_AnFinDok", "", "")
        Else
            lstKto.PopolniLista("Anal")
        End If

        ' The height is raised after the list is filled, and the new height stays on the control
        ' placed in NacrtajEkran.
        With lstKto
            .Height += 150
        End With

        ' Default of 10 days; IzvrsiPrikaz reads this field only in the "KONF" branch, through
        ' Konv.ObjVoInt.
        txtBrDena.Text = "10"
        chDobOdKatart.Text = resTek.GetStrRob("p-dob_od_katart")
        With chDobOdKatart
            .Top = .Top - 5
        End With
        ' The average purchase price is the default, and IzvrsiPrikaz maps it to KojaCena.NabCena.
        optProsNab.Checked = True

        ' Names are set last, once every control exists and has been placed.
        IminjataPostavi()

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtDatum
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function

    Private Sub IminjataPostavi()
        'Sekoja napravena kontrola na formana mora da ima razl. ime !!  default е door numer
        txtGOrgEd.Name = "tGOrgEd"
        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"
        txtPod1.Name = "tPod1"

        lstKto.Name = "chkKto"
        txtBrDena.Name = "tBrDena"

        chDobOdKatart.Name = "cDobOdKatart"

        optProsNab.Name = "oProsNab"
        optPoslNab.Name = "oPoslNab"


    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        Dim Tocno As Boolean = True

        Dim sKto As String
        Dim KakvaCena As KojaCena

        sKto = lstKto.DajCekiraniPoNovo()
        ' Starts from NNabCena and switches only when optProsNab is checked; for example, picking
        ' optPoslNab leaves NNabCena.
        KakvaCena = KojaCena.NNabCena
        If optProsNab.Checked = Tocno Then
            KakvaCena = KojaCena.NabCena
        End If

        If sKojIzv = "KONF" Then
            ' The date is passed as text from txtDatum.Value, and the day count is converted to an
            ' integer.
            IzvMater.BarKonf(KadeIzv, txtDatum.Value.ToString(), txtSifraOd.Text, txtSifraDo.Text, sKto, _
            1, Konv.ObjVoInt(txtBrDena.Text))
        Else
            IzvFin.IzvPlakKomp(KadeIzv, txtDatum.Value.ToString, txtSifraOd.Text, txtSifraDo.Text, txtPod1.Text, sKto, txtGOrgEd.Text, chDobOdKatart.Checked, KakvaCena)
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Re-checks the remembered accounts on every repaint, before the base class paints.
        lstKto.CekirajPoZapameteno()
        MyBase.OnPaint(e)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' For any value other than empty or unset, no Return runs, so the function gives Nothing,
        ' the VB default for an array.
        If sKojIzv = "" Then

            Return New String() {"", "a-komp_sost", "a-komp_pec", "a-komp_anal", "a-izvplakkons", _
          "h-F8p", "h-F11", "h-F12"}
        End If
    End Function

    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
#End Region

End Class
