' A form that collects one modem flag, defaulting to "N", and runs a batch file with it.
' NacrtajEkran first obtains the folder from PrevzOdPsion.OdrediPsionPath, then lays out a single
' field. IzvrsiObrabotka passes the field's text to OdDosSraboti, which builds and runs the
' command line. Focus then moves to the close button.
Imports System.Data.SqlClient

Public Class ObrOd1Psion
    Inherits WTrgP.ObrOpst

    Private PsionPath As String

    Private cmdVoDB As New SqlClient.SqlCommand
    Private iGreska As Integer
    Private iSifOE As Integer = 1

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Protected Overrides Function ImeObrabotka() As String
        Return "PREVZEMAWE NA PODATOCI OD PSION"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()

        ' PsionPath is used as-is in front of the batch name when the command line is built.
        PrevzOdPsion.OdrediPsionPath(PsionPath)

        GreskaProv.ContainerControl = Me

        ' Call OpstiPodatociForma.
        OpstiPodatociForma("meni-konPsion", 380, TekProm.fontTekNum, 9, 880)

        ' Call SetirajParamForma.
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovBezGroup()
        NadoluTekMe(0.6)
        DodPoleMe("p-modem", 2, lblModem, txtModem)
        ZavrsiNovBezGroup()

        ' Podesuvawe na vrednost po pat
        txtModem.Text = "N"

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        ' The Boolean result is ignored.
        OdDosSraboti(txtModem.Text)
        ' Fokusirawe na kop~eto kraj.
        Me.ActiveControl = cmdKraj

    End Sub

    Private Function OdDosSraboti(ByVal Modem As String) As Boolean
        ' The folder is joined directly to the name, so it needs a trailing separator: "C:\P\"
        ' with "N" gives "C:\P\wpsi_pra.bat N".
        Dim command As String = PsionPath & "wpsi_pra.bat " & Modem
        ' Waits for the batch to end before focus moves to cmdKraj.
        Shell(command, AppWinStyle.MaximizedFocus, True)
        Return True
    End Function

End Class
