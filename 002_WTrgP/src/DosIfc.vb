' Gets a price for an article code by running a batch file in the PatekaIzv folder with the code
' as its argument. It waits for the batch to finish, then reads the Cena attribute from the
' CenKata.xml file left there. The old XML is deleted first so no earlier result is read, and a
' failed delete, a blank code or a code with shell-special characters each return 0.
Imports System.Data.SqlClient
Imports ADODB
Public Class DosIfc
    Public Shared Function ZemiCenaOdKasa(ByVal wSifArt As String) As Decimal
        Dim vxKomanda As String
        Dim vxCena As Decimal
        Dim vxPat As String
        Dim vxIzlezen As String
        Dim vxXmlReader As Xml.XmlTextReader = Nothing
        vxPat = PatekaIzv & "CenKata.xml"
        Try
            System.IO.File.Delete(vxPat)
        Catch ex As Exception
            Return 0
        End Try
        vxIzlezen = ""
        vxCena = 0
        If wSifArt.Trim = "" Then Return 0
        ' The code goes straight onto a command line, so characters the shell treats specially are
        ' refused.
        If wSifArt.IndexOfAny("&|<>^""%".ToCharArray()) >= 0 Then Return 0
        vxKomanda = PatekaIzv & "wDajCe.bat " & wSifArt
        ' Waiting for the batch to end means the XML is complete before it is read.
        Shell(vxKomanda, AppWinStyle.MinimizedNoFocus, True)
        Try
            vxXmlReader = New Xml.XmlTextReader(vxPat)
            ' Each element with a Cena attribute overwrites the price, so the last one wins. If
            ' reading fails, the message is shown and the price parsed so far, or 0, is returned.
            While (vxXmlReader.Read())
                If vxXmlReader.NodeType = Xml.XmlNodeType.Element Then
                    If vxXmlReader.HasAttributes Then
                        If vxXmlReader.MoveToAttribute("Sifra_Art") Then
                            vxIzlezen = ObjVoStr(vxXmlReader.Value)
                        End If
                        If vxXmlReader.MoveToAttribute("Cena") Then
                            vxCena = ObjVoDec(vxXmlReader.Value)
                        End If
                    End If
                    vxXmlReader.MoveToElement() 'Moves the reader back to the element node.
                End If
            End While
            vxXmlReader.Close()
        Catch x As Exception
            MessageBox.Show(x.Message())
        Finally
            If vxXmlReader IsNot Nothing Then vxXmlReader.Close()
        End Try
        Return vxCena
    End Function

End Class
