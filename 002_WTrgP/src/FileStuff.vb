' Provides small file helpers plus a DataGrid editor for one XML file held in the module-level
' DataSet oDS. PodigniXML loads the file into oDS and binds it to the grid, DodKolDSet adds a
' column to its first table and rebinds, and PromeniXML writes it back. DodKolDSet does nothing
' until a load has set oDS. The text helpers differ in error handling: GetFileContents and
' SetFileContents let exceptions reach the caller, while ProcitajTxtFile and ZapisiTxtFile show a
' message box instead.
Imports System.IO
Imports System.Data

Module FileStuff

    Private oDS As DataSet

    Function GetFileContents(ByVal file_name As String) As String
        Dim sr As New StreamReader(file_name)
        Dim file_contents As String
        file_contents = sr.ReadToEnd
        sr.Close()

        Return file_contents
    End Function
    Sub SetFileContents(ByVal file_name As String, _
    ByVal file_contents As String)
        Dim sw As New StreamWriter(file_name)
        sw.Write(file_contents)
        sw.Close()
    End Sub

    ''' <summary>
    ''' Tries Data under the startup folder, then Data in its parent folder, and otherwise returns
    ''' the startup folder itself. For C:\App\bin that is C:\App\bin\Data, then C:\App\Data, then
    ''' C:\App\bin.
    ''' </summary>
    Function DataSubdirectory() As String
        Dim app_path As String = Application.StartupPath
        If app_path.EndsWith("\") Then
            app_path = app_path.Remove(app_path.Length - 1, 1)
        End If

        Dim path As String = app_path & "\Data"
        If Directory.Exists(path) Then
            Return path
        Else
            Dim pos As Integer = app_path.LastIndexOf("\")
            If pos <= 0 Then
                Return app_path
            Else

                path = app_path.Substring(0, pos) & "\Data"
                If Directory.Exists(path) Then
                    Return path
                Else
                    Return app_path
                End If
            End If
        End If
    End Function

    Function XmlDocToString(ByVal xml_doc As System.Xml.XmlDocument) _
 As String
        Dim string_writer As New StringWriter
        Dim xml_text_writer As New Xml.XmlTextWriter(string_writer)
        xml_text_writer.Formatting = Xml.Formatting.Indented

        xml_doc.WriteTo(xml_text_writer)
        ' Flush pushes buffered output into the StringWriter before its text is read.
        xml_text_writer.Flush()

        Return string_writer.ToString

    End Function

    Public Function FileTitle(ByVal file_name As String) As String
        ' InStrRev is 1-based and Substring is 0-based, so Substring(pos) starts just after the
        ' separator: "C:\x\a.txt" gives pos 5 and returns "a.txt".
        Dim pos As Integer = InStrRev(file_name, "\")
        If pos = 0 Then pos = InStrRev(file_name, ":")
        If pos = 0 Then
            Return file_name
        Else
            Return file_name.Substring(pos)
        End If
    End Function


    Public Sub PodigniXML(ByVal KojXML As String, ByVal grd As System.Windows.Forms.DataGrid)
        Dim dsH As DataSet


        ' Each load disposes the previous DataSet and starts a new one, so unsaved edits from the
        ' earlier load are dropped.
        If IsNothing(oDS) Then
            oDS = New DataSet
        Else
            oDS.Dispose()
            oDS = Nothing
            oDS = New DataSet
        End If

        dsH = oDS

        ' A read error is shown, and the grid is bound to an empty DataSet that is never saved.
        Try
            dsH.ReadXml(KojXML)

        Catch ex As Exception
            MsgBox(ex.Message)
            oDS = Nothing
        End Try


        If IsNothing(grd.DataSource) Then
            grd.DataSource = dsH
        Else
            grd.DataSource = Nothing

            grd.DataSource = dsH

        End If

        ' Expand(-1) expands every row so the loaded tables show at once.
        grd.Expand(-1)

    End Sub

    ''' <summary>
    ''' Nothing is written until PodigniXML has loaded a file. Write errors are passed on to the caller.
    ''' </summary>
    Public Sub PromeniXML(ByVal KojXML As String)
        If oDS Is Nothing Then Return
        oDS.AcceptChanges()
        Try
            oDS.WriteXml(KojXML)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    Public Sub DodKolDSet(ByVal ImeKolona As String, ByVal grd As System.Windows.Forms.DataGrid)

        If oDS Is Nothing Then Return
        oDS.Tables(0).Columns.Add(ImeKolona, GetType(String))

        ' Rebinding after Columns.Add refreshes the grid so the new string column appears.
        If IsNothing(grd.DataSource) Then
            grd.DataSource = oDS
        Else
            grd.DataSource = Nothing

            grd.DataSource = oDS

        End If

        grd.Expand(-1)

    End Sub

    Public Function ProcitajTxtFile(ByVal file_name As String) As String
        Dim fil As StreamReader
        ' On a failed open or read, the message is shown and the empty string is returned.
        Dim wTxt As String = ""
        Try
            fil = File.OpenText(file_name)
            wTxt = fil.ReadToEnd

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If Not (fil Is Nothing) Then fil.Close()
        End Try

        Return wTxt

    End Function

    Public Sub ZapisiTxtFile(ByVal file_name As String, ByVal txt As String)

        Dim fil As StreamWriter

        Try

            ' CreateText replaces any existing file, and a failure is reported in a message box
            ' rather than raised.
            fil = File.CreateText(file_name)
            fil.Write(txt)
            fil.Flush()
        Catch ex As Exception
            MsgBox("Ne moze da se zapisi!" & ex.Message & ex.Source & ex.GetBaseException.ToString)

        Finally
            If Not (fil Is Nothing) Then fil.Close()

        End Try


    End Sub


End Module
