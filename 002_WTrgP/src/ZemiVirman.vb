''' <summary>
''' Reads one field from XML files under PatekaVirmani (Virmani.xml, Pret.xml, Doznaki.xml) or from
''' a given path. Every call disposes the single shared DataSet and loads it again from disk. The
''' first three functions pass the value through the shared OpstTextBox before returning it. Any
''' failure returns Nothing, and only ZemiXMLOpst also shows the error.
''' </summary>
Public Class ZemiVirman


    Private Shared txtVirman As New OpstTextBox
    Private Shared book As New DataSet

    Public Shared Function ZemiKoordVirman(ByVal sPole As String, ByVal iKojVirman As Integer) As String

        ' The file is read again on every call, so edits to the XML take effect at once, at the
        ' cost of a full parse per field.
        If IsNothing(book) Then
            book = New DataSet
        Else
            book.Dispose()
            book = Nothing
            book = New DataSet
        End If

        Try
            book.ReadXml(PatekaVirmani + "\Virmani.xml", XmlReadMode.Auto)

            ' iKojVirman is a zero-based row index into the first table, so 2 reads the third row;
            ' an out-of-range index or an unknown field ends in the Catch.
            txtVirman.Text = book.Tables(0).Rows(iKojVirman).Item(sPole).ToString
            Return txtVirman.Text

        Catch
        End Try

    End Function

    Public Shared Function ZemiPret(ByVal sPole As String) As String

        If IsNothing(book) Then
            book = New DataSet
        Else
            book.Dispose()
            book = Nothing
            book = New DataSet
        End If

        Try
            book.ReadXml(PatekaVirmani + "\Pret.xml", XmlReadMode.Auto)

            txtVirman.Text = book.Tables(0).Rows(0).Item(sPole).ToString
            Return txtVirman.Text

        Catch
        End Try
    End Function

    Public Shared Function ZemiKoordDoznaka(ByVal sPole As String, ByVal iKojaDoznaka As Integer) As String

        If IsNothing(book) Then
            book = New DataSet
        Else
            book.Dispose()
            book = Nothing
            book = New DataSet
        End If

        Try
            book.ReadXml(PatekaVirmani + "\Doznaki.xml", XmlReadMode.Auto)

            txtVirman.Text = book.Tables(0).Rows(iKojaDoznaka).Item(sPole).ToString
            Return txtVirman.Text

        Catch
        End Try
    End Function

    Public Shared Function ZemiXMLOpst(ByVal Pateka As String, ByVal ImeXml As String, ByVal sPole As String) As String
        If IsNothing(book) Then
            book = New DataSet
        Else
            book.Dispose()
            book = Nothing
            book = New DataSet
        End If

        Try
            ' Pateka and ImeXml are joined with no separator between them, so Pateka must end with
            ' one.
            book.ReadXml(Pateka + ImeXml, XmlReadMode.Auto)

            Return book.Tables(0).Rows(0).Item(sPole).ToString

        Catch ex As Exception
            MessageBox.Show(ex.Message)

        End Try
    End Function
End Class
