''' <summary>
''' Exports three data sets for one date range into semicolon-separated text files with fixed names
''' in a chosen folder, and offers a preview report for the same dates. Eksportiraj runs three
''' stored procedures in turn on one reused SqlCommand and passes each first result table to
''' DataSetToTxt. The invoice procedure also receives document codes read from the SifriDokZaEksport
''' setting. Each step has its own Try, so one failed export does not stop the next, and TekstPoraki
''' collects one success or failure line per file.
''' </summary>
Public Class ObrExpLjMlekLorreto
    Inherits WTrgP.ObrOpst

#Region "Declarations"
    Private GreskaProv As New ErrorProvider
    Private lblDatumOd, lblDatumDo As New Label
    Private txtDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private dirBrowser As New OpenFileDialog
    Private lblPateka As New Label
    Private WithEvents txtPatekaExport As New OpstTextBox
    Private WithEvents cmdBrowFile As New System.Windows.Forms.Button
    Private PatekaZaFajlovi As String
    Private grpBox As New GroupBox
    Private WithEvents cmdPregled As New System.Windows.Forms.Button
    ''' <summary>
    ''' Output file names, joined to the chosen folder; an existing file with the same name is
    ''' replaced.
    ''' </summary>
    Dim bImeFajlKomint As String = "STATS_KUP5040.TXT"
    Dim bImeFajlArtikl As String = "STATS_MAT5040.TXT"
    Dim bImeFajlFakturi As String = "STATS_FAKT5040.TXT"
    Dim bSifriDokZaEksport As String = TekParam.ZemiStr("SifriDokZaEksport").Trim
#End Region 'Declarations

#Region "Base"
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        ImaDodOpc = False
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-rasknkasa", 380, fontTekNum, 9, 880)

        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NadoluTekMe(0.01)

        NovGroup(grpBox)
        DodPole("m-datod", 8, lblDatumOd, txtDatumOd)
        DodPole("m-datdo", 8, lblDatumDo, txtDatumDo)
        NadoluTekMe(0.1)
        DodPole("izbor-folder", 22, lblPateka, txtPatekaExport)
        lblPateka.AutoSize = True
        PatekaZaFajlovi = "C:\Lorreto\"
        txtPatekaExport.Font = New Font(fontTekNum, 9)
        txtPatekaExport.Text = PatekaZaFajlovi
        With txtPatekaExport
            .Location = New Point(.Location.X - 100, .Location.Y)
            .Height = .Height + 15
        End With
        DodPoleDesnoBezLbl(3, cmdBrowFile, lblPateka, 30)
        With cmdBrowFile
            .Text = "..."
            .BackColor = Color.LightGray
            .TabStop = False
        End With
        ZavrsiGroup(400)
        NovBezGroup()
        DodButtonMe("cmd-preg", 10, cmdPregled)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtDatumOd
        ' The start date defaults to six days before today, so a range ending today covers seven
        ' days.
        txtDatumOd.Value = Today.AddDays(-6)
        ' Places the preview button 50 pixels below the bottom of the path box, after layout has
        ' sized that box.
        cmdPregled.Top = txtPatekaExport.Top + txtPatekaExport.Height + 50
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 460
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtDatumOd
    End Sub

    Protected Overrides Sub IzvrsiObrabotka()
        Eksportiraj()
    End Sub
#End Region 'Base

#Region "Prebaruvanje"
    Private Sub Eksportiraj()
        Dim da As New SqlClient.SqlDataAdapter
        Dim Cmd As New SqlClient.SqlCommand
        Dim ds As New DataSet
        Dim sPoraka As String
        Dim sPateka As String

        sPateka = txtPatekaExport.Text

        ' Lets the form repaint before and between the blocking database calls, so each status
        ' line shows as soon as its file is done.
        Application.DoEvents()
        TekstPoraki.Text = ""

        ' An empty path stops the export before any procedure runs and puts the default folder
        ' back in the box.
        If sPateka = "" Then
            TekstPoraki.Text = "MORA DA VNESETE PATEKA ZA EKSPORTOT!!!"
            txtPatekaExport.Text = "C:\Lorreto\"
            Exit Sub
        End If
        If Not sPateka.EndsWith("\") Then
            sPateka &= "\"
        End If

        With Cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
        End With
        Try
            With Cmd
                .CommandText = "sp_PodigniKomintenti_LorreRen"
                ' Clear is needed because the same SqlCommand serves all three procedures; without
                ' it, the previous step's parameters would stay attached.
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", txtDatumOd.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", txtDatumDo.Value))
            End With
            da.SelectCommand = Cmd
            da.Fill(ds)
            ' Tables(0) is the procedure's first result set. If the procedure returns none, this
            ' throws and the Catch reports a failure. The first status line replaces the text, and
            ' later lines are appended on new lines.
            If DataSetToTxt(ds.Tables(0), sPateka & bImeFajlKomint) Then
                TekstPoraki.Text = "Uspe{no eksportirani podatoci za komintenti"
            Else
                TekstPoraki.Text = "Neuspe{no eksportirani podatoci za komintenti"
            End If
        Catch
            TekstPoraki.Text = "Neuspe{no eksportirani podatoci za komintenti"
        End Try

        Application.DoEvents()

        Try
            ' A fresh DataSet keeps Tables(0) to this procedure's rows; filling the old one would
            ' merge them into the previous table.
            ds = New DataSet
            With Cmd
                .CommandText = "sp_PodigniArtikli_LorreRen"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", txtDatumOd.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", txtDatumDo.Value))
            End With
            da.SelectCommand = Cmd
            da.Fill(ds)
            If DataSetToTxt(ds.Tables(0), sPateka & bImeFajlArtikl) Then
                TekstPoraki.Text += vbNewLine & "Uspe{no eksportirani podatoci za artikli"
            Else
                TekstPoraki.Text += vbNewLine & "Neuspe{no eksportirani podatoci za artikli"
            End If
        Catch
            TekstPoraki.Text += vbNewLine & "Neuspe{no eksportirani podatoci za artikli"
        End Try

        Application.DoEvents()

        Try
            ds = New DataSet
            With Cmd
                .CommandText = "sp_PodigniFakturi_LorreRen"
                .Parameters.Clear()
                ' Only the invoice procedure takes the document-code filter in addition to the
                ' dates.
                .Parameters.Add(New SqlClient.SqlParameter("@TipDok", bSifriDokZaEksport))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", txtDatumOd.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", txtDatumDo.Value))
            End With
            da.SelectCommand = Cmd
            da.Fill(ds)
            If DataSetToTxt(ds.Tables(0), sPateka & bImeFajlFakturi) Then
                TekstPoraki.Text += vbNewLine & "Uspe{no eksportirani podatoci za fakturi"
            Else
                TekstPoraki.Text += vbNewLine & "Neuspe{no eksportirani podatoci za fakturi"
            End If
        Catch
            TekstPoraki.Text += vbNewLine & "Neuspe{no eksportirani podatoci za fakturi"
        End Try
        Application.DoEvents()
    End Sub

    Private Sub cmdPregled_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPregled.Click
        ' Opens the preview for the dates on screen; the folder path plays no part.
        IzvMater.PreglProdazbaLorreto("G", txtDatumOd.Value, txtDatumDo.Value)
    End Sub
    ''' <summary>
    ''' Works like the other folder picker: it keeps the text before the last backslash of the
    ''' chosen name and appends one, so D:\Izvoz\default becomes D:\Izvoz\.
    ''' </summary>
    Private Sub cmdBrowFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBrowFile.Click
        With dirBrowser
            .RestoreDirectory = True
            .InitialDirectory = txtPatekaExport.Text
            .FileName = "default"
            .Filter = "folders|*.folder"
            .CheckFileExists = False
            .CheckPathExists = False
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                txtPatekaExport.Text = .FileName.Remove(.FileName.LastIndexOf("\"), .FileName.Length - .FileName.LastIndexOf("\"))
                txtPatekaExport.Text += "\"
            End If
        End With
    End Sub
#End Region 'Prebaruvanje

#Region "Privatni Funkcii"
    ''' <summary>
    ''' Writes one line per row, each value trimmed and followed by a semicolon. A row ("A ", 5)
    ''' becomes "A;5;", because Red.Trim removes only whitespace. DBNull values become empty fields.
    ''' Any existing file at sPateka is deleted first.
    ''' </summary>
    Private Function DataSetToTxt(ByVal dsZaTxt As DataTable, ByVal sPateka As String) As Boolean
        If System.IO.File.Exists(sPateka) Then
            System.IO.File.Delete(sPateka)
        End If
        Dim objTW As System.IO.TextWriter = System.IO.File.CreateText(sPateka)
        Try
            Dim DRow As DataRow
            For Each DRow In dsZaTxt.Rows
                Dim Red As String = ""
                For Each obj As Object In DRow.ItemArray
                    Red &= obj.ToString.Trim & ";"
                Next
                objTW.WriteLine(Red.Trim)
            Next
            ' Returns False only if flushing or closing fails. An exception while writing rows
            ' passes through the Finally to the caller's Catch.
            Try
                objTW.Flush()
                objTW.Close()
            Catch ex As System.Exception

                Return False
            End Try
        Finally
            ' Dispose runs on every path, including after a successful Close, where it has no
            ' further effect.
            objTW.Dispose()
        End Try

        Return True
    End Function
#End Region 'Privatni Funkcii

#Region "Laboratoriski Izveduvanja"
#End Region 'Laboratoriski Izveduvanja

#Region "Properties"
#End Region 'Properties
End Class
