' Runs a two-step transfer. First, the stock quantity (Vlez minus Izlez) of each LanveNex row is
' copied into a global temporary table and exported with bcp to a text file in PatekaRaskn. Then,
' only if that step set no error, the batch file wpsi_tra.bat in PsionPath is run with the entered
' unit codes. iGreska carries the outcome of the export to IzvrsiObrabotka, and both steps use
' Shell with waiting, so they run strictly one after the other.
Option Strict On
Option Explicit On 

Imports System.Data.SqlClient


Public Class ObrKon1Psion
    Inherits ObrOpst

#Region " Windows Form Designer generated code "

    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Passed to PrevzOdPsion.OdrediPsionPath in NacrtajEkran. The batch file name is appended
    ''' directly to it, so it must end with a path separator.
    ''' </summary>
    Private PsionPath As String

#Region " Deklaracii na materijalni podatoci "

    Private lblOrgEd, lblAltOrgEd As New System.Windows.Forms.Label

    Private lblImeOrgEd, lblImeAltOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New BridanoSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private WithEvents txtAltOrgEd As New BridanoSifra("OrgEd", 6, lblImeAltOrgEd, GreskaProv, True)

#End Region

    ''' <summary>
    ''' One command object serves the create, insert, drop and cleanup statements in turn.
    ''' </summary>
    Private cmdVoDB As New SqlCommand
    ''' <summary>
    ''' 0 after a clean export and 1 after any exception in EdenEksportiraj.
    ''' </summary>
    Dim iGreska As Integer

    Private iSifOE As Integer = 1

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

#End Region

#Region " Preemini "

    Protected Overrides Function ImeObrabotka() As String
        Return "TRANSFER NA PODATOCI KON PSION"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        PrevzOdPsion.OdrediPsionPath(PsionPath)
        'Nacrtaj Ekran
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-konPsion", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovBezGroup()
        NadoluTekMe(0.6F)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-IstiKomSo", 6, lblAltOrgEd, txtAltOrgEd, lblImeAltOrgEd, 10)
        ZavrsiNovBezGroup()

    End Sub


    Protected Overrides Function TocnaVisina() As Int32
        Return 420
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        EdenEksportiraj()
        ' The batch file runs only when the export finished without an exception.
        If iGreska = 0 Then DosEdenSraboti(txtOrgEd.Text, txtAltOrgEd.Text)
        ActiveControl = cmdKraj
    End Sub
#End Region

#Region " Transfer na Podatoci od DOS "
    ''' <summary>
    ''' Kreirana becomes True only after CREATE TABLE succeeds. If CREATE fails because the table
    ''' already exists, the catch block therefore does not drop a table this run did not make.
    ''' </summary>
    Private Sub EdenEksportiraj()
        iGreska = 0
        Dim Kreirana As Boolean = False

        Try
            With cmdVoDB
                'podesuvanja na cmd
                .Connection = cn
                ' 500 seconds, to give the insert over LanveNex room to finish.
                .CommandTimeout = 500
                .CommandType = CommandType.Text
                Dim DOSstr As String
                .CommandText = "CREATE TABLE ##TMPNajnova (Sifra_oe smallint, Sifra_Art char(6), Kolic decimal(12,2))"
                .ExecuteNonQuery()
                Kreirana = True

                ' Each LanveNex row is copied without grouping, with Kolic computed as Vlez minus
                ' Izlez; for example, Vlez 10 and Izlez 3 give 7.
                .CommandText = "INSERT INTO ##TMPNajnova " & _
                             "SELECT Sifra_OE, Sifra_Art, Vlez-Izlez Kolic FROM LanveNex "
                .ExecuteNonQuery()

                'eksportiraj vo notepad
                DOSstr = "bcp ##TMPNajnova out " & PatekaRaskn & _
                    "vleznajn.txt -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & _
                    " -P" & Passwordot
                ' Shell waits for bcp to exit, so the table still exists while bcp reads it, and
                ' the DROP below runs only afterwards. The -c option writes character data, and
                ' -C850 uses code page 850.
                Shell(DOSstr, AppWinStyle.MinimizedNoFocus, True)
                TekstPoraki.Text += "Prefrlena e najnovata zaliha" & ControlChars.CrLf
                ' Lets the form repaint so the progress line shows before the next step.
                Application.DoEvents()



                .CommandText = "DROP TABLE ##TMPNajnova"
                .ExecuteNonQuery()
            End With

        Catch ex As Exception
            ' Any error skips the remaining steps, and IzvrsiObrabotka then does not start the
            ' batch file.
            iGreska = 1
            ' A table this run created is dropped here too, so the next run's CREATE TABLE does
            ' not fail.
            If Kreirana Then
                Try
                    cmdVoDB.CommandText = "DROP TABLE ##TMPNajnova"
                    cmdVoDB.ExecuteNonQuery()
                Catch
                End Try
            End If
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Refuses a blank OrgEd. Every character of both codes must be a letter, digit, space or
    ''' hyphen, because the codes are appended to a command line; for example, "01-A" passes and
    ''' "01&amp;x" is rejected.
    ''' </summary>
    Private Function DosEdenSraboti(ByVal OrgEd As String, _
                         ByVal AltOrgEd As String) As Boolean
        If OrgEd.Trim = "" Then
            MsgBox("Ne e vnesena Org.ed")
            Return False
        End If
        For Each wZnak As Char In OrgEd & AltOrgEd
            If Not (Char.IsLetterOrDigit(wZnak) OrElse wZnak = " "c OrElse wZnak = "-"c) Then
                MsgBox("Nedozvoleni znaci vo Org.ed")
                Return False
            End If
        Next
        Dim DOSstr As String
        DOSstr = PsionPath & "wpsi_tra.bat " & OrgEd & " " & AltOrgEd
        ' Shell waits for the batch file to finish before this method returns True.
        Shell(DOSstr, AppWinStyle.MaximizedFocus, True)
        Return True

    End Function
#End Region

End Class
