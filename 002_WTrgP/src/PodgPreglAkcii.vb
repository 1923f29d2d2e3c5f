' A report-parameter form that collects a package code and a promotion name and passes them to
' IzvMater.PregAkciiPromo when the report is run. NacrtajEkran lays out both fields in the left
' panel. DrugoLoad and NaknPoPotv both return focus to the package field. DefMeniLevo supplies the
' menu keys for the side menu.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports Microsoft.VisualBasic


Imports WTrgCom
Partial Public Class PodgPreglAkcii

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'okolu windows-ot
        InitializeComponent()
        'end okolu windows

    End Sub
    Private GreskaProv As New ErrorProvider
    Private lblImeAkc As New Label
    Private WithEvents txtImeAkc As New OpstTextBox
    Private lblPak As New Label
    Private lblImePak As New Label
    ''' <summary>
    ''' Package code lookup against "KatArt", six characters wide, which writes the resolved name
    ''' into lblImePak.
    ''' </summary>
    Private WithEvents txtPaket As New TugaSifra("KatArt", 6, lblImePak, Nothing)
    ''' <summary>
    ''' Returning True lets the base form allow interruption at any time.
    ''' </summary>
    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("p-pr_dev_kalk", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01F)
        DodPoleOpisMe("p-paket", 8, lblPak, txtPaket, lblImePak, 10)

        DodPoleMe("p-akcija", 10, lblImeAkc, txtImeAkc)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtPaket
    End Sub
    Protected Overrides Sub NaknPoPotv()
        ' Focus goes back to the package field after confirmation, matching the starting focus set
        ' in DrugoLoad.
        Me.ActiveControl = txtPaket

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' The promotion name is trimmed but the package code is passed as typed.
        IzvMater.PregAkciiPromo(KadeIzv, txtImeAkc.Text.Trim, txtPaket.Text)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Nineteen slots, indexes 0 to 18, all filled in order; entries holding a single space sit
        ' between the groups of "a-" keys, and the "h-" keys come last.
        Dim Pom(18) As String
        Pom(0) = ""
        Pom(1) = " "
        Pom(2) = "a-komercusltip"
        Pom(3) = "a-komercuslkup"
        Pom(4) = " "
        Pom(5) = "a-opst_usl_kom"
        Pom(6) = "a-preg_kol_rab"
        Pom(7) = " "
        Pom(8) = "a-katasortlista"
        Pom(9) = " "
        Pom(10) = "a-vnes_akciipromo"
        Pom(11) = "a-pregl_akcii"
        Pom(12) = "a-zbpoart_akcii"
        Pom(13) = "a-preglprod_akcii"
        Pom(14) = "a-detpregl_akcii"
        Pom(15) = "a-kontr_akcii"
        Pom(16) = "h-F8p"
        Pom(17) = "h-F11"
        Pom(18) = "h-F12"

        Return Pom
    End Function

End Class
