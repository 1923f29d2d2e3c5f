' Writes a text file line by line through a BinaryWriter, and builds, creates and deletes nested
' folder paths. PocniFile opens or overwrites the file and stores the stream and writer in the two
' fields. ZapisiRedica appends lines through that writer, and GotovoFile flushes and closes it, so
' the calls must come in that order. Errors from file and folder operations are shown in a message
' box and returned as False rather than thrown.
Imports System.io
Public Class DatExport
    ''' <summary>
    ''' Shared by PocniFile, ZapisiRedica and GotovoFile, and stays Nothing until PocniFile
    ''' succeeds.
    ''' </summary>
    Dim bStream    As IO.Stream = Nothing
    Dim bFP        As IO.BinaryWriter = Nothing

    Public Function PocniFile(ByVal wImeFile As String) As Boolean
        Try
            ' FileMode.Create truncates an existing file with the same name.
            bStream = System.IO.File.Open(wImeFile, IO.FileMode.Create, IO.FileAccess.Write)
            bFP = New BinaryWriter(bStream)
        Catch obj As System.Exception
            MsgBox(obj.Message)
            Return False
        End Try
        Return 1
    End Function

    Public Sub GotovoFile()
        If bFP Is Nothing Then Return
        Try
            bFP.Flush()
        Catch obj As Exception
            MsgBox(obj.Message)
        End Try
        Try
            ' Errors from closing are swallowed silently, unlike errors from flushing.
            bStream.Close()
        Catch obj As Exception
        End Try
    End Sub

    Public Function ZapisiRedica(ByVal wRedica As String) As Boolean
        Dim ii As Integer
        Dim xx As Integer
        Dim oldstr As String
        xx = wRedica.Length
        oldstr = ""
        If xx > 0 Then
            ' Write(Char()) encodes with the writer's default UTF-8 and writes no length prefix; a
            ' Nothing wRedica, or a call before PocniFile, throws instead of returning False.
            bFP.Write(wRedica.ToCharArray())
        End If
        ' Every line, including an empty one, ends with CR LF.
        bFP.Write(Convert.ToChar(13))
        bFP.Write(Convert.ToChar(10))
        Return True
    End Function
    Function DajIme(ByVal wImeFolder As String, ByVal wImePodFolder As String, ByVal wImePodPodFolder As String, ByVal wImeFile As String) As String
        ' Example: "C:\d", "a", "b", "f.txt" gives "C:\d\a\b\f.txt".
        DajIme = wImeFolder + "\" + wImePodFolder + "\" + wImePodPodFolder + "\" + wImeFile
    End Function
    Private Function ObezbediFolderi(ByVal wImeFolder As String, ByVal wImePodFolder As String, ByVal wImePodPodFolder As String) As Boolean
        Dim MojFolder As String = wImeFolder
        ' Creates the three levels from the outside in and stops at the first one that fails.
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
        Catch obj As Exception
            MsgBox(obj.Message)
            Return False
        End Try
        Return True
    End Function

    Public Function IzbrisiFolder(ByVal wImeFolder As String, ByVal wImePodFolder As String) As Boolean
        Dim PodFolder As String
        PodFolder = (wImeFolder + "\" + wImePodFolder).Trim()
        ' Refuses very short paths: "C:" with "" trims to "C:\", which is 3 characters, so False
        ' is returned without deleting anything.
        If PodFolder.Length <= 4 Then Return False
        If (System.IO.Directory.Exists(PodFolder) = True) Then
            Try
                ' True deletes recursively; a folder that does not exist also returns True below.
                System.IO.Directory.Delete(PodFolder, True)
            Catch obj As Exception
                MsgBox(obj.Message)
                Return False
            End Try
            Return True
        End If
        Return True
    End Function

End Class
