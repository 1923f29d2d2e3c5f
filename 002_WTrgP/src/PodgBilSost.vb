''' <summary>
''' Date-range form on PodgOpst that runs one of two financial reports, picked by KojIzv: "BU"
''' selects one, and any other value selects the other. NacrtajEkran builds two date fields and the
''' small/medium subject radio pair, and adds the account field txtKtoPenz only for "BU". DrugoLoad
''' sets the start date and selects optSredniS. IzvrsiPrikaz requires both dates to fall in the same
''' year, per UnvFunkcii.DaliIstaGodina. It then calls an IzvFin routine chosen by the report kind,
''' TekParam.Drzava and the checked radio button.
''' </summary>
Public Class PodgBilSost
    Inherits PodgOpst
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblDatumOd As New System.Windows.Forms.Label
    Private lblDatumDo As New System.Windows.Forms.Label
    Private WithEvents lblktoPenz As New System.Windows.Forms.Label
    Private WithEvents lblImektoPenz As New System.Windows.Forms.Label
    Private WithEvents txtDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtKtoPenz As New TugaSifra("Anal", 10, lblImektoPenz, GreskaProv)
    Private WithEvents optMaliS As New OpstRadioButton
    Private WithEvents optSredniS As New OpstRadioButton
    ''' <summary>
    ''' Read by ImeIzvestaj, NacrtajEkran and IzvrsiPrikaz, so KojIzv must be set to "BU" before the
    ''' screen is drawn for txtKtoPenz to be created.
    ''' </summary>
    Private sKojIzv As String = ""
    Private grboxsredenmal As New System.Windows.Forms.GroupBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub
    Protected Overrides Function ImeIzvestaj() As String
        If sKojIzv = "BU" Then Return "BILANS NA USPEH"
        Return "BILANS NA SOSTOJBA"
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-bilansuspeh", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.1)
        NadoluTekMe(2)

        DodPoleMe("m-datnal", 8, lblDatumOd, txtDatumOd)
        DodPoleMeDesnoTxt(1, 8, lblDatumOd, txtDatumDo)
        If sKojIzv = "BU" Then
            DodPoleOpisMe("m-ktopenz", 5, lblktoPenz, txtKtoPenz, lblImektoPenz, 30)
        End If

        ZavrsiNovBezGroup()

        NovGroupRadio(grboxsredenmal, pnlLev, "prazen")

        DodPoleRadio("p-malsubjekt", optMaliS)
        DodPoleRadio("p-sredsubjekt", optSredniS)

        ZavrsiGroupRadio(190)

    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtDatumDo
        ' Only the start date gets a value here, from DatVre.PrvDatumGod for the current moment;
        ' the end date keeps whatever its control starts with.
        txtDatumOd.Value = DatVre.PrvDatumGod(Now)
        optSredniS.Checked = True
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtDatumDo
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        ' A range that crosses into another year shows IstaGodina and stops before any report
        ' routine runs.
        If UnvFunkcii.DaliIstaGodina(txtDatumOd.Value, txtDatumDo.Value) = False Then
            Msg.Por("IstaGodina")
            Exit Sub
        End If
        Dim sDatumOd As String
        Dim sDatumDo As String


        sDatumOd = Konv.ObjVoStr(txtDatumOd.Value)
        sDatumDo = Konv.ObjVoStr(txtDatumDo.Value)
        Dim sAnalSif As String
        ' sAnalSif is read only for "BU" and stays unassigned otherwise; the branches that do not
        ' take it never read it.
        If sKojIzv = "BU" Then
            sAnalSif = Konv.ObjVoStr(txtKtoPenz.Text)
        End If
        Dim SpecS As SrvTxt.SpecStaviVoTxt = Nothing
        If sKojIzv = "BU" Then
            ' For Drzava "SR", neither the radio choice nor the account code is used; otherwise
            ' optMaliS selects BilansUspehMal and optSredniS selects BilansUspehSreden, and if
            ' neither is checked no report runs.
            If TekParam.Drzava = "SR" Then
                IzvFin.BilansUspehSR(KadeIzv, sDatumOd, sDatumDo)
            Else
                If optMaliS.Checked Then
                    IzvFin.BilansUspehMal(KadeIzv, sDatumOd, sDatumDo, sAnalSif)
                ElseIf optSredniS.Checked Then
                    IzvFin.BilansUspehSreden(KadeIzv, sDatumOd, sDatumDo, sAnalSif)
                End If
            End If
        Else
            If TekParam.Drzava = "SR" Then
                IzvFin.BilSostSR(KadeIzv, sDatumOd, sDatumDo)
            Else
                ' The non-"BU" report receives only the target and the two dates, so the radio
                ' pair has no effect on it.
                IzvFin.BilSost(KadeIzv, sDatumOd, sDatumDo)
            End If
        End If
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
        Return (New String() {"a-gknal", "", "a-preglnalog", "a-kartanal", "a-kartsint", "a-pregl_nalozi", "a-brutobilans", "", "a-pregtipnal", "a-ktoan", "h-F8p", "h-F12"})
    End Function
End Class
