''' <summary>
''' A form that runs the external program FTPVerWtrg.exe and waits for it to finish. NacrtajEkran
''' builds the layout through the base class helpers, using the fixed height from TocnaVisina.
''' DrugoLoad then moves and restyles the message box. IzvrsiObrabotka starts the program, and any
''' exception message is written into that message box. ProveriLozinkaPriGreska checks a prompted
''' code against today's date.
''' </summary>
Public Class ObrNovaVerzija
    Inherits WTrgP.ObrOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        ' Call OpstiPodatociForma.
        OpstiPodatociForma("", TocnaVisina(), TekProm.fontTekNum, 9, 1100)

        ' Call SetirajParamForma.
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Moves the message box 330 pixels down so it sits below the panel built in NacrtajEkran.
        TekstPoraki.Top = TekstPoraki.Top + 330
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 10)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub IzvrsiObrabotka()

        Try
            ' Disposes the process left from an earlier run before a new one is created.
            If ProcessObj IsNot Nothing Then ProcessObj.Dispose()
            ProcessObj = New System.Diagnostics.Process

            ' You have to specify the executable of the program
            ProcessObj.StartInfo.FileName = "FTPVerWtrg.exe"
            ' With shell execute on, the operating system shell resolves the bare file name.
            ProcessObj.StartInfo.UseShellExecute = True

            ProcessObj.Start()

            ' Blocks the form until the started program exits.
            ProcessObj.WaitForExit()

        Catch ex As Exception
            ' Start failures, such as a missing executable, are reported here instead of being
            ' thrown.
            TekstPoraki.AppendText(ex.Message)
        End Try

    End Sub

    Private Function ProveriLozinkaPriGreska() As Boolean
        Dim slozPot As String
        slozPot = InputBox(resTek.GetString("greska_pri_nova_verzija"), "GRESKA!!!", "")
        slozPot = slozPot.Trim

        ' Expected code is the year, then month and day each passed through SrediSifra with width
        ' 2.
        If slozPot = Date.Now.Year.ToString & TekProm.SrediSifra(Date.Now.Month.ToString, 2) & TekProm.SrediSifra(Date.Now.Day.ToString, 2) Then
            Return True
        Else
            ' Asks again after each wrong entry and returns only once the input matches.
            Return ProveriLozinkaPriGreska()
        End If

    End Function

    Protected Overrides Sub NaknPoPotv()
    End Sub

    Private WithEvents ProcessObj As System.Diagnostics.Process

End Class
