''' <summary>
''' A report parameter form built on PodgOpst that lays out date, document, code and
''' organisational-unit fields, then passes their values to IzvMater.PreglPDDGIOZT when the display
''' is run. NacrtajEkran builds the layout, DrugoLoad fills the list and sets defaults, and
''' IzvrsiPrikaz gathers the entries and starts the report.
''' </summary>
Public Class PodgPDDGIOZP
    Inherits PodgOpst


    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


#Region "Override"

    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function

    Protected Overrides Function ImeInterno() As String
        ' The internal name is ImeNaUserot followed by a fixed suffix, so it changes with the
        ' value of ImeNaUserot.
        Return ImeNaUserot & "PodgPDDGIOZT"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()

        ' Fields appear in the order of these calls, inside the group opened by NovBezGroup on
        ' pnlLev.
        NadoluTekMe(1)
        DodPoleMe("m-datumod", 8, lblDatumOd, txtDatumOd)
        DodPoleMe("m-datdo", 8, lblDatumDo, txtDatumDo)


        DodPoleOpisMe("m-SifDok", 3, lblDok, txtDok, lblImeDok, 30)


        DodPoleMe("m-sifra", 5, lblSifra, txtSifra)


        NadoluTekMe(0.5)
        DodPoleMe("m-sifoe", 5, lblSifra_Oe, lstSifra_Oe)


        ZavrsiNovBezGroup()
        ' pnlDesen becomes the container only after the left group is closed.
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtDatumOd
        lstSifra_Oe.Width = 210
        lstSifra_Oe.Height = 80
        ' The list is filled from "OrgEd", and its checked entries are read in IzvrsiPrikaz.
        lstSifra_Oe.PopolniLista("OrgEd")

        btnEkran.Checked = True
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub NaknPoPotv()
        ' Focus goes back to the start date after each confirmation.
        ActiveControl = txtDatumOd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()


        Dim pom As String = ""


        pom = lstSifra_Oe.DajCekiraniPoNovo()

        ' The text boxes are passed exactly as entered, and this method does no checking of them.
        IzvMater.PreglPDDGIOZT(KadeIzv, txtDatumOd.Text, txtDatumDo.Text, txtDok.Text, pom, txtSifra.Text)

        ExportirajGIPOED()
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim ListaDefMeni() As String = {"", _
                                        "a-vlizl", "a-prisutnost", "a-popravivlizl", _
                                        "a-rabkalendar", "a-pregvlzil", "a-rekapsati", _
                                        "a-edenkod", _
                                        "h-F8p", "h-F11", "h-F12"}

        Return ListaDefMeni

    End Function
#End Region

    Private Sub ExportirajGIPOED()

    End Sub


End Class
