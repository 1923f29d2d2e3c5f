' Exports date-ranged data as XML files into a folder the user picks on a parameter form built on
' ObrOpst. The constructor loads the list of export names once, so the list stays fixed while the
' form is open. IzvrsiObrabotka calls Eksportiraj, which checks the folder and then runs one
' stored procedure per name with the two dates. Each result table goes to NapraviXML, which
' replaces any existing file of that name with a document holding one ROW element per row and one
' child element per column. When one name fails, a message box reports it and the loop goes on
' with the next name.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Data.SqlClient
Imports System.Xml

''' <summary>
''' Writes one XML file per name from sp_DajExpIminjaPellaria. Each name selects the procedure
''' sp_&lt;name&gt;_Pellaria and is used as both the file name and the root element.
''' </summary>
Public Class ObrExportPellaria
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    Private lblDatumOd, lblDatumDo As New Label
    Private txtDatumOd, txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private dirBrowser As New OpenFileDialog
    Private lblPateka As New Label
    Private WithEvents txtPatekaExport As New OpstTextBox
    Private WithEvents cmdBrowFile As New System.Windows.Forms.Button
    Private PatekaZaFajlovi As String
    Private grpBox As New System.Windows.Forms.GroupBox
    Private bSifDobZennovo As String = TekParam.ZemiStr("SifDobZennovo").Trim
    Private bKojaFirmaZennovo As String = TekParam.ZemiStr("KojaFirmaZennovo").Trim
    ''' <summary>
    ''' Stays Nothing when sp_DajExpIminjaPellaria returns no rows; Eksportiraj then writes no files.
    ''' </summary>
    Private ExpIminja() As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
        ' This runs inside the constructor, before the form is shown, so cn must already be open
        ' for ExecuteReader; a query failure here throws out of New.
        PopolniExpIminja(ExpIminja)
    End Sub

    Protected Overloads Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Grows the array by one slot per row with ReDim Preserve, so three rows give indices 0 to 2.
    ''' With no rows the array is never allocated and stays Nothing. Only the first column of each
    ''' row is read. Because the parameter is ByRef, the field passed in receives the new array.
    ''' </summary>
    Private Sub PopolniExpIminja(ByRef ExpIminja() As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim myReader As SqlClient.SqlDataReader
        Dim i As Int32 = 0

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_DajExpIminjaPellaria"
        End With

        myReader = cmd.ExecuteReader()

        While myReader.Read()
            ReDim Preserve ExpIminja(i)
            ExpIminja(i) = myReader.Item(0).ToString
            i += 1
        End While
        ' The reader has to be closed before cn runs another command, because a SqlConnection
        ' without multiple active result sets allows only one open reader at a time.
        myReader.Close()
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 380, fontTekNum, 9, 960)
        SetirajParamForma(TipoviMaski.Sredna)
        NovContainer(pnlLev)
        NadoluTekMe(0.01)

        NovGroup(grpBox)

        DodPole("m-datod", 8, lblDatumOd, txtDatumOd)
        DodPole("m-datdo", 8, lblDatumDo, txtDatumDo)
        NadoluTekMe(0.1)
        DodPole("izbor-folder", 22, lblPateka, txtPatekaExport)

        lblPateka.AutoSize = True

        ' This default folder is also the value Eksportiraj puts back when the path box is left
        ' empty.
        PatekaZaFajlovi = "C:\Pellaria\"
        ' zapis od poleto za prikaz na patekata
        txtPatekaExport.Font = New Font(fontTekNum, 9)
        txtPatekaExport.Text = PatekaZaFajlovi
        With txtPatekaExport
            ' After DodPole has placed the path box, it is moved 100 pixels left and made 15
            ' pixels taller.
            .Location = New Point(.Location.X - 100, .Location.Y)
            .Height += 15
        End With

        DodPoleDesnoBezLbl(3, cmdBrowFile, lblPateka, 30)

        With cmdBrowFile
            .Text = "..."
            .BackColor = Color.LightGray
            .TabStop = False
        End With

        ZavrsiGroup(400)
        NovContainer(pnlDesen)
        DefContainer()
    End Sub ' nacrtaj ekran

    Protected Overrides Sub DrugoLoad()
        ' Focus goes to the start date on load, and NaknPoPotv moves it there again after each
        ' confirm.
        Me.ActiveControl = txtDatumOd
        txtDatumOd.Value = DatVre.PrvDatumGod(Today)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtDatumOd
    End Sub

    Protected Overrides Sub IzvrsiObrabotka()
        Eksportiraj()
    End Sub

    Private Sub Eksportiraj()
        ' An empty path stops the export before any query runs or any file is written. The default
        ' is put back so the next run has a folder.
        If txtPatekaExport.Text = "" Then
            TekstPoraki.Text = "MORA DA VNESETE PATEKA ZA EKSPORTOT!!!"
            txtPatekaExport.Text = "C:\Pellaria\"
            Return
        End If
        ' CreateDirectory also creates any missing parent folders, so a nested path works on the
        ' first run.
        If Not Directory.Exists(txtPatekaExport.Text) Then
            Directory.CreateDirectory(txtPatekaExport.Text)
        End If

        ' When no export names were loaded, nothing is written and no message is shown.
        If Not ExpIminja Is Nothing Then
            For Each s As String In ExpIminja
                NapraviExport(s)
            Next

            NapraviXML(New DataTable, "LEGACY_CHECK")
        End If
    End Sub

    Private Sub NapraviExport(ByVal ExpIme As String)
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataTable

        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_" & ExpIme & "_Pellaria"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", txtDatumOd.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", txtDatumDo.Value))
            End With

            da.SelectCommand = cmd
            da.Fill(ds)

            Try
                NapraviXML(ds, ExpIme)
            Catch e As Exception
                MessageBox.Show("GRESKA PRI EKSPORT NA " & ExpIme & ": " & e.Message)
            End Try
        Catch e As Exception
            MessageBox.Show("GRESKA PRI EKSPORT NA " & ExpIme & ": " & e.Message)
        End Try
    End Sub

    Private Sub NapraviXML(ByVal tabela As DataTable, ByVal ExpIme As String)
        ' The file name is combined with the path box text, with or without a trailing "\".
        Dim pateka As String = Path.Combine(txtPatekaExport.Text, ExpIme + ".xml")
        Dim red As DataRow, kol As DataColumn
        Dim doc As New XmlDocument

        ' brisi ja prethodnata verzija
        If File.Exists(pateka) Then
            File.Delete(pateka)
        End If

        Dim xmlDeclaration As XmlDeclaration = doc.CreateXmlDeclaration("1.0", "utf-8", "")
        doc.InsertBefore(xmlDeclaration, doc.DocumentElement)

        ' ExpIme becomes the root element name, so it must be a valid XML name. CreateElement
        ' throws otherwise, and NapraviExport's inner catch reports the error.
        Dim elemKorenski As XmlElement = doc.CreateElement(ExpIme)
        ' The date uses yyyy-MM-dd. The time uses a 24-hour HH:mm:ss clock, so a run at quarter
        ' past two in the afternoon gives 14:15:00.
        elemKorenski.SetAttribute("DateGenerated", Today.ToString("yyyy-MM-dd"))
        elemKorenski.SetAttribute("TimeGenerated", Now.ToString("HH:mm:ss"))
        doc.InsertAfter(elemKorenski, xmlDeclaration)

        Dim elem As XmlElement
        Dim elemRow As XmlElement
        Dim vrednost As String

        With tabela
            For Each red In .Rows
                elemRow = doc.CreateElement("ROW")
                elemKorenski.AppendChild(elemRow)

                For Each kol In tabela.Columns
                    ' Column names from the stored procedure become element names as they are, so
                    ' they must also be valid XML names.
                    elem = doc.CreateElement(kol.ColumnName)
                    vrednost = Konv.ObjVoStr(red(kol.ColumnName))

                    ' When the text is empty, the element gets no content and is saved as a
                    ' self-closing element, but it is still appended, so every ROW has one child
                    ' per column.
                    If (vrednost <> "") Then
                        elem.InnerText = vrednost
                    End If

                    elemRow.AppendChild(elem)
                Next
            Next
        End With

        ' Save writes the file in the utf-8 encoding named in the declaration.
        doc.Save(pateka)
    End Sub

    Private Sub cmdBrowFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowFile.Click
        With dirBrowser
            .RestoreDirectory = True
            .InitialDirectory = txtPatekaExport.Text
            .FileName = "default"
            .Filter = "folders|*.folder"
            .CheckFileExists = False
            .CheckPathExists = False

            If .ShowDialog() = DialogResult.OK Then
                ' The dialog is used to pick a folder. The dummy name "default" and the disabled
                ' existence checks let the user accept without choosing a real file. Everything
                ' from the last backslash onward is cut off and a backslash is added, so
                ' D:\Izvoz\default becomes D:\Izvoz\.
                txtPatekaExport.Text = .FileName.Remove(.FileName.LastIndexOf("\"), .FileName.Length - .FileName.LastIndexOf("\"))
                txtPatekaExport.Text &= "\"
            End If
        End With
    End Sub

End Class
