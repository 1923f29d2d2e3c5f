''' <summary>
''' Writes a text file line by line through one stream and writer pair kept in the fields. PocniFile
''' opens the file, creating the folder and replacing any existing file. ZapisiRedica appends lines,
''' and GotovoFile flushes and closes. One instance therefore writes one file at a time, and
''' ZapisiRedica throws a null reference if PocniFile has not succeeded first. Helper methods join
''' paths with backslashes, create folder levels and delete a folder tree; they report errors in a
''' message box and return False instead of throwing.
''' </summary>
Public Class DatExportTXTSW
    Dim bStream As System.IO.Stream
    Dim bFP As System.IO.StreamWriter

    ''' <summary>
    ''' The folder is joined to the name with no separator, so wFolder must end in a backslash; e.g.
    ''' "C:\Out\" and "rep" give "C:\Out\rep.txt". FileMode.Create empties an existing file of that
    ''' name.
    ''' </summary>
    Public Function PocniFile(ByVal wFolder As String, ByVal wImeFile As String) As Boolean
        Try
            ObezbediFolder_1(wFolder)
            bStream = System.IO.File.Open(wFolder & wImeFile & ".txt", IO.FileMode.Create, IO.FileAccess.Write)
            bFP = New System.IO.StreamWriter(bStream)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function
    Public Function PocniFile(ByVal wFolder As String, ByVal wImeFile As String, ByVal Ext As String) As Boolean
        Try
            Dim vxEnc As System.Text.Encoding = System.Text.Encoding.GetEncoding(1251)
            ObezbediFolder_1(wFolder)
            bStream = System.IO.File.Open(wFolder & wImeFile & "." & Ext, IO.FileMode.Create, IO.FileAccess.Write)
            ' Encoding.UTF8 writes a byte-order mark at the start of the file, which the
            ' single-argument writer in the other overload does not.
            bFP = New System.IO.StreamWriter(bStream, System.Text.Encoding.UTF8)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function
    Public Sub GotovoFile()
        Try
            ' Flush the writer's buffer before closing the underlying stream, or buffered text is
            ' lost. Errors are shown only while a file is open, so this is harmless when no file is open.
            bFP.Flush()
            bStream.Close()
        Catch ex As Exception
            If bStream IsNot Nothing AndAlso bStream.CanWrite Then
                MsgBox(ex.Message)
                Try
                    bStream.Close()
                Catch
                End Try
            End If
        End Try
    End Sub
    Public Function ZapisiRedica(ByVal wRedica As String) As Boolean
        Dim vxLen As Integer
        Dim I As Integer
        Dim vxStrnata As String
        vxLen = wRedica.Length
        vxStrnata = ""
        ' Each character is written on its own, then CR and LF end the line; e.g. "ab" produces a,
        ' b, CR, LF, and an empty string produces only the line ending.
        For I = 0 To vxLen - 1
            bFP.Write(Convert.ToChar(wRedica.Substring(I, 1)))
        Next
        bFP.Write(ChrW(13))
        bFP.Write(ChrW(10))
        Return True
    End Function
    ''' <summary>
    ''' Joins the four parts with backslashes and adds no extension; e.g. "D:\Exp", "A", "B", "f"
    ''' gives "D:\Exp\A\B\f".
    ''' </summary>
    Public Function DajIme(ByVal wImeFolder As String, ByVal wImePodFolder As String, ByVal wImePodPodFolder As String, ByVal wImeFile As String) As String
        Return wImeFolder & "\" & wImePodFolder & "\" & wImePodPodFolder & "\" & wImeFile
    End Function
    Private Function ObezbediFolderi(ByVal wImeFolder As String, ByVal wImePodFolder As String, ByVal wImePodPodFolder As String) As Boolean
        Dim vxFolder As String
        vxFolder = wImeFolder
        ' Levels are created parent first, and the first failure stops the chain with False.
        If ObezbediFolder_1(vxFolder) = False Then Return False
        vxFolder = vxFolder & "\" & wImePodFolder
        If ObezbediFolder_1(vxFolder) = False Then Return False
        vxFolder = vxFolder & "\" & wImePodPodFolder
        If ObezbediFolder_1(vxFolder) = False Then Return False
        Return True
    End Function
    Private Function ObezbediFolder_1(ByVal wFolder As String) As Boolean
        If System.IO.Directory.Exists(wFolder) = False Then
            Try
                System.IO.Directory.CreateDirectory(wFolder)
            Catch ex As Exception
                MsgBox(ex.Message)
                Return False
            End Try
        End If
        Return True
    End Function
    Public Function IzbrisiFolder(ByVal wImeFolder As String, ByVal wImePodFolder As String) As Boolean
        Dim vxFolder As String
        vxFolder = wImeFolder & "\" & wImePodFolder
        vxFolder = vxFolder.Trim
        ' A trimmed path of four characters or fewer is never deleted; e.g. "C:" and "" give
        ' "C:\", length 3, so the result is False. A folder that does not exist counts as success.
        If vxFolder.Length <= 4 Then Return False
        If System.IO.Directory.Exists(vxFolder) Then
            Try
                System.IO.Directory.Delete(vxFolder, True)
            Catch ex As Exception
                MsgBox(ex.Message)
                Return False
            End Try
            Return True
        End If
        Return True
    End Function
End Class
