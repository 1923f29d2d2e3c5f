' Backs up the current database to disk in one of two ways, picked by TekParam.BackupPoNovo: a
' parameterized BACKUP DATABASE command, or the stored procedure sp_BackUpDataBase. DrugoLoad
' works out the folder (Pateka) and file name (ImeFile) and shows them in lblFilePath. Only the
' older command uses Pateka and ImeFile. The procedure reads the config key again itself and
' passes only a folder. Both ways report the outcome in TekstPoraki and show any exception text in
' a message box.
Imports System.Data.SqlClient
Public Class ObrBackupBaza
    Inherits ObrOpst

#Region "Polinja i promenlivi"

    ''' <summary>
    ''' Folder set in DrugoLoad from the PatekaBackup config key, or the default. It is joined to
    ''' ImeFile with no separator between them.
    ''' </summary>
    Private Pateka As String
    Private ImeFile As String

    Public bBaza As String

#End Region

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "SNIMAWE NA BAZATA"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-azurdok", TocnaVisina(), fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)
        DodPoleMe("m-ime_baza", 20, lblBaza, TxtBaza)
        DodPoleMe("prazen", 30, lblFilePath, lblFilePath)
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Dim dt As Date
        With TekstPoraki
            .Top = .Top + 40
            .Font = New Font(fontTekNum, 10)
        End With
        lblFilePath.Font = New Font(fontTekNum, 10, FontStyle.Bold)
        TxtBaza.Font = New Font(fontTekLat, 10)
        TxtBaza.Text = modPrv.ImeNaBazata
        TxtBaza.Enabled = False

        Try
            ' Any exception from reading the config or creating the folder is caught and ignored,
            ' so the form still opens.
            Pateka = Zemi.ZemiKonfig("PatekaBackup")
            If Pateka = "" Then
                Pateka = "C:\BckP\"
            Else
                TekstPoraki.Text = "Konfig.XML - <PatekaBackup>" & Pateka & "</PatekaBackup>"
            End If
            If Not System.IO.Directory.Exists(Pateka) Then
                System.IO.Directory.CreateDirectory(Pateka)
            End If
        Catch excep As Exception
        End Try

        ' With "D", the name carries today's date as formatted by Date.ToString in the current
        ' culture. Otherwise it is the fixed name "pbck" plus the database name, e.g.
        ' "pbckTrg.bak" for a database Trg, so every run writes to the same file.
        If TekParam.BackupPoNovo = "D" Then
            dt = Today()
            ImeFile = modPrv.ImeNaBazata & "_FULL_" & dt.ToString & ".bak"
        Else
            ImeFile = "pbck" & modPrv.ImeNaBazata & ".bak"
        End If
        lblFilePath.Text = Pateka & ImeFile
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        ' Only "D" selects the stored procedure; any other value, including an empty one, runs the
        ' plain BACKUP command.
        If TekParam.BackupPoNovo = "D" Then
            NapraviBackUpPoNovo()
        Else
            NapraviBackUpPoStaro()
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when ExecuteNonQuery finishes without an exception. On failure the message
    ''' line turns red.
    ''' </summary>
    Private Function NapraviBackUpPoStaro() As Boolean
        Dim Cmd As SqlCommand
        Dim vbIma As Boolean = False
        Try
            Cmd = New SqlCommand
            With Cmd
                .Connection = cn
                .CommandType = CommandType.Text
                ' The same long CommandTimeout as the new way.
                .CommandTimeout = TekOpc.TimeOutGolem()
                ' STATS = 10 has the server report progress every ten percent.
                .CommandText = "BACKUP DATABASE @ImeBaza TO  DISK = @PatekaFile WITH  INIT, NOUNLOAD, Name = @ImeBackup, NOSKIP, STATS = 10, NOFORMAT"
                ' BACKUP DATABASE accepts variables for the database name and disk path, so none
                ' of the values are pasted into the SQL text. INIT overwrites the backup sets
                ' already in that file.
                .Parameters.Add(New SqlParameter("@ImeBaza", modPrv.ImeNaBazata))
                .Parameters.Add(New SqlParameter("@PatekaFile", Pateka & ImeFile))
                .Parameters.Add(New SqlParameter("@ImeBackup", modPrv.ImeNaBazata & " backup"))
                .ExecuteNonQuery()
            End With
            vbIma = True
            TekstPoraki.Text = resTek.GetStrRob("uspesno")
        Catch ex As Exception
            TekstPoraki.Text = resTek.GetStrRob("neuspesno")
            TekstPoraki.BackColor = System.Drawing.Color.Red
            TekstPoraki.ForeColor = Color.Black
            MessageBox.Show(ex.Message)
        End Try
        Return vbIma
    End Function

    Private Function NapraviBackUpPoNovo() As Boolean
        Dim Cmd As SqlCommand
        Dim PatekaNovo As String
        Dim vbIma As Boolean = False

        ' Reads the config key directly instead of using Pateka, so the C:\BckP\ default is not
        ' applied here. When the key is blank, no @BackupFolder parameter is sent.
        PatekaNovo = Zemi.ZemiKonfig("PatekaBackup")
        Try
            Cmd = New SqlCommand
            With Cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_BackUpDataBase"
                .CommandTimeout = TekOpc.TimeOutGolem()

                .Parameters.Add(New SqlParameter("@databaseName", modPrv.ImeNaBazata))
                .Parameters.Add(New SqlParameter("@backupType", "F"))

                If PatekaNovo.Trim <> "" Then
                    ' Adds the trailing backslash that the folder parameter is given here.
                    ' Example: "D:\Bck" becomes "D:\Bck\".
                    If Not PatekaNovo.EndsWith("\") Then PatekaNovo &= "\"
                    .Parameters.Add(New SqlParameter("@BackupFolder", PatekaNovo))
                End If

                .ExecuteNonQuery()
            End With
            vbIma = True
            TekstPoraki.Text = "Novo - " & resTek.GetStrRob("uspesno")
        Catch ex As Exception
            TekstPoraki.Text = "Novo - " & resTek.GetStrRob("neuspesno")
            TekstPoraki.BackColor = System.Drawing.Color.Red
            TekstPoraki.ForeColor = Color.Black
            MessageBox.Show(ex.Message)
        End Try
        Return vbIma
    End Function

End Class
