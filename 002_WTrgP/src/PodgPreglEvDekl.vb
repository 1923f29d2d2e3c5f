Imports System.Windows.Forms

''' <summary>
''' Parameter screen that prints the declarations report for a date range.
''' </summary>
Public Class PodgPreglEvDekl
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private GreskaProv As New ErrorProvider

    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function

    Protected Overrides Function ImeInterno() As String
        ' Concatenating with an empty string turns Nothing into an empty string.
        Return (ImeNaUserot & "")
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        '=======Opsti podatoci========
        OpstiPodatociForma("", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(1)
        ' dole se DodPole; koristime kontrola i/ili label; ovde samo kontrola npr. tekst boxovi i sl. 
        ' KAKO: DodPole(<Caption za resource>, <nova visina posle dodadenoto pole>, <objekt od klasata label>, <objekt od klasata kontrolata>) 
        DodPoleMe("m-datumod", 8, lblDatumOD, txtDatumOd)
        DodPoleMe("m-datdo", 8, lblDatumDO, txtDatumDO)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtDatumOd
        IminjataPostavi()

    End Sub

    Private Sub IminjataPostavi()

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtDatumOd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        ' CDate reads the box text using the current culture. It raises an exception instead of
        ' printing if the text is not a valid date.
        IzvMater.PreglEvDekl(KadeIzv, CDate(txtDatumOd.Text), CDate(txtDatumDO.Text))

    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-vlizl", "a-prisutnost", "a-popravivlizl", "a-rabkalendar",
                             "a-pregvlzil", "a-rekapsati", "a-edenkod", "h-F8p", "h-F11", "h-F12"}
    End Function

End Class
