''' <summary>
''' Writes text files line by line through a BinaryWriter whose encoding depends on the opener.
''' PocniFile without an extension writes ".txt" in the writer's default UTF-8, PocniFile with an
''' extension uses code page 1251, and PocniFileTX requests UTF-8 explicitly. Each opener first
''' makes sure the folder exists, then stores the stream and writer in the shared fields that
''' ZapisiRedica writes to and GotovoFile flushes and closes. The folder helpers build nested paths
''' and delete subfolders, and they report failures in a message box and return False.
''' </summary>
Public Class DatExportTXT
    Dim bStream    As System.IO.Stream = Nothing
    Dim bFP        As System.IO.BinaryWriter = Nothing

    Public Function PocniFile(ByVal wFolder As String, ByVal wImeFile As String) As Boolean
        Try
            ' The result is ignored, and opening the file is attempted anyway.
            ObezbediFolder(wFolder)
            ' No separator is added, so wFolder must end with "\": for example, "C:\out\" and
            ' "rep" give "C:\out\rep.txt".
            bStream = System.IO.File.Open(wFolder + wImeFile + ".txt", IO.FileMode.Create, IO.FileAccess.Write)
            bFP = New System.IO.BinaryWriter(bStream)
        Catch obj As System.Exception
            MsgBox(obj.Message)
            Return False
        End Try
        Return 1
    End Function
    Public Function PocniFile(ByVal wFolder As String, ByVal wImeFile As String, ByVal Ext As String) As Boolean
        Try
            ' Code page 1251 is the Windows Cyrillic code page, and characters outside it are
            ' replaced by the encoding's fallback.
            Dim fileEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(1251)
            ObezbediFolder(wFolder)
            bStream = System.IO.File.Open(wFolder + wImeFile + "." + Ext, IO.FileMode.Create, IO.FileAccess.Write)
            bFP = New System.IO.BinaryWriter(bStream, fileEncoding)
        Catch obj As System.Exception
            MsgBox(obj.Message)
            Return False
        End Try
        Return 1
    End Function

    ''' <summary>
    ''' Call once after the last line. If no file was opened, nothing is done and nothing is
    ''' reported.
    ''' </summary>
    Public Sub GotovoFile()
        If bFP Is Nothing Then Return
        Try
            bFP.Flush()
            bStream.Close()
        Catch obj As System.Exception
            MsgBox(obj.Message)
            ' If flushing or closing threw, the stream is still disposed, and any error from that
            ' is swallowed.
            Try
                bStream.Dispose()
            Catch
            End Try
        End Try
    End Sub

    Public Function ZapisiRedica(ByVal wRedica As String) As Boolean
        Dim ii As Integer
        Dim xx As Integer
        Dim oldstr As String
        xx = wRedica.Length
        oldstr = ""
        For ii = 0 To xx - 1
            ' BinaryWriter.Write(Char) rejects a lone surrogate, so a high surrogate that has a
            ' following character is written with it as a two-char array, and the loop skips the
            ' second one. Example: a pair at positions 3 and 4 is written together, and the loop
            ' continues at 5.
            If Char.IsHighSurrogate(wRedica, ii) AndAlso ii + 1 < xx Then
                bFP.Write(wRedica.ToCharArray(ii, 2))
                ii += 1
            Else
                ' Converts the one-character substring to a Char, which is encoded with the
                ' writer's encoding.
                bFP.Write(Convert.ToChar(wRedica.Substring(ii, 1)))
            End If
        Next
        ' CR LF ends every line, including empty ones.
        bFP.Write(Convert.ToChar(13))
        bFP.Write(Convert.ToChar(10))
        Return True
    End Function
    Function DajIme(ByVal wImeFolder As String, ByVal wImePodFolder As String, ByVal wImePodPodFolder As String, ByVal wImeFile As String) As String
        DajIme = wImeFolder + "\" + wImePodFolder + "\" + wImePodPodFolder + "\" + wImeFile
    End Function
    Private Function ObezbediFolderi(ByVal wImeFolder As String, ByVal wImePodFolder As String, ByVal wImePodPodFolder As String) As Boolean
        Dim MojFolder As String = wImeFolder
        If (ObezbediFolder(MojFolder) = False) Then Return False
        MojFolder = MojFolder + "\" + wImePodFolder
        If (ObezbediFolder(MojFolder) = False) Then Return False
        MojFolder = MojFolder + "\" + wImePodPodFolder
        If (ObezbediFolder(MojFolder) = False) Then Return False
        Return True
    End Function

    Private Function ObezbediFolder(ByVal wFolder As String) As Boolean
        If (System.IO.Directory.Exists(wFolder) = True) Then Return True
        Try
            System.IO.Directory.CreateDirectory(wFolder)
        Catch obj As System.Exception
            MsgBox(obj.Message)
            Return False
        End Try
        Return True
    End Function

    Public Function IzbrisiFolder(ByVal wImeFolder As String, ByVal wImePodFolder As String) As Boolean
        Dim PodFolder As String
        PodFolder = (wImeFolder + "\" + wImePodFolder).Trim()
        ' Rejects trimmed paths of four characters or fewer: for example, "C:" plus "x" gives
        ' "C:\x", so False is returned.
        If PodFolder.Length <= 4 Then Return False
        If (System.IO.Directory.Exists(PodFolder) = True) Then
            Try
                System.IO.Directory.Delete(PodFolder, True)
            Catch obj As System.Exception
                MsgBox(obj.Message)
                Return False
            End Try
            Return True
        End If
        Return True
    End Function
    Public Function PocniFileTX(ByVal wFolder As String, ByVal wImeFile As String) As Boolean
        Try
            ObezbediFolder(wFolder)
            ' BinaryWriter writes no byte-order mark, whatever preamble the encoding has.
            Dim fileEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding("UTF-8")
            bStream = System.IO.File.Open(wFolder + wImeFile + ".txt", IO.FileMode.Create, IO.FileAccess.Write)
            bFP = New System.IO.BinaryWriter(bStream, fileEncoding)
        Catch obj As System.Exception
            MsgBox(obj.Message)
            Return False
        End Try
        Return 1
    End Function

End Class
