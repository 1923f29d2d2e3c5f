''' <summary>
''' Collects filter parameters on a two-panel form and hands them to IzvEdnost.SpecifKredit.
''' NacrtajEkran lays out the left panel (two code fields with description labels and a date range)
''' and the right panel (a text field and three check lists). DrugoLoad then sets default dates,
''' sizes and fills the lists and preselects screen output. IzvrsiPrikaz reads every field and
''' passes the values on with KadeIzv.
''' </summary>
Public Class PodgSpecifKredit
    Inherits WTrgP.PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(1)

        DodPoleOpisMe("p-OE", 3, lblSifOE, txtSifOE, lblImeOE, 30)
        DodPoleOpisMe("m-sifkor", 8, lblSifra_kor, txtSifra_Kor, lblImeKor, 20)
        DodPoleMe("m-dat-otv", 8, lblDatum_Kredit_od, txtDatumOd)
        DodPoleMe("do", 8, lblDatum_Kredit_Do, txtDatumDo)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(1)
        DodPoleMe("m-nacpresm", 5, lblNacin_Presm, txtNacin_presm)
        DodPoleMe("status", 10, lblLstStatus, lstStatus)
        ' These downward steps only space the lists in the layout; the lists' actual heights and
        ' widths are set later in DrugoLoad.
        NadoluTekMe(7)
        DodPoleMe("p-zatv", 10, lblLstStatusZatv, lstStatusZatv)
        NadoluTekMe(5)
        DodPoleMe("m-tipopomena", 10, lblTipOpom, lstTipOpom)
        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifOE
        ' The default window runs from ten years before today to ten years after it.
        txtDatumOd.Value = DateTime.Today.AddYears(-10)
        txtDatumDo.Value = DateTime.Today.AddYears(10)
        lstStatus.Height = 200
        lstStatus.Width = 200
        lstStatusZatv.Height = 150
        lstStatusZatv.Width = 200
        ' Both status lists come from the same KreditStatus source and differ only in the second
        ' argument.
        lstStatus.PopolniLista("KreditStatus", "1")
        lstStatusZatv.PopolniLista("KreditStatus", "2")
        lstTipOpom.Height = 100
        lstTipOpom.Width = 200
        lstTipOpom.PopolniLista("KreditTipOpomena")

        btnEkran.Checked = True
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 625
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifOE
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim TipOpom As String
        Dim StatusVal As String
        Dim StatusZatv As String


        ' Each check list yields its checked entries as one string.
        TipOpom = lstTipOpom.DajCekiraniPoNovo
        StatusVal = lstStatus.DajCekiraniPoNovo
        StatusZatv = lstStatusZatv.DajCekiraniPoNovo
        IzvEdnost.SpecifKredit(KadeIzv, txtSifOE.Text, txtSifra_Kor.Text, txtDatumOd.Value, txtDatumDo.Value, StatusVal, StatusZatv, txtNacin_presm.Text, TipOpom)
    End Sub


End Class
