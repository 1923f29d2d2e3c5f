Option Strict Off
Option Explicit On

Imports System.Xml

''' <summary>
''' Alternative names that an installation gives to the captions of its screens and menus, e.g. its
''' own word for "Podgrupa", the article and customer divisions (p-pod_art1.., meni-kdr1..) or
''' "p-divizija". They are read once from AltIm.xml in the configuration folder (PatekaKonfig, beside
''' Konfig.xml), one element per resource key, in one section per resource set:
''' <code>
''' &lt;AltIm&gt;
'''   &lt;Maska&gt;&lt;Podgrupa&gt;Kategorija&lt;/Podgrupa&gt;&lt;/Maska&gt;
'''   &lt;Meni&gt;&lt;a-kdr1&gt;Regioni&lt;/a-kdr1&gt;&lt;/Meni&gt;
'''   &lt;Norrelor&gt;&lt;vo-malopr-ed&gt;Vo apteka&lt;/vo-malopr-ed&gt;&lt;/Norrelor&gt;
''' &lt;/AltIm&gt;
''' </code>
''' Without the file, or without an element for a key, the key has no alternative name and the
''' callers fall back to their resource text.
''' </summary>
Public Module AltIm

    Private htMaska As Hashtable
    Private htMeni As Hashtable
    Private htNorrelor As Hashtable

    ''' <summary>
    ''' Caption for the layout routines of EkranOpst (DodPole*, NovGroup*): the alternative name
    ''' marked with EkranOpst.PrefixNeKod, so it is shown as written, or the key itself when there
    ''' is none, so it is looked up in the screen resources as usual.
    ''' </summary>
    Public Function NajdiOpcImeMaska(ByVal Kod As String) As String
        ProcitajAkoTreba()
        Return SoPrefix(Kod, NajdiVo(htMaska, Kod))
    End Function

    ''' <summary>
    ''' The alternative name as plain text, or the key itself when there is none.
    ''' </summary>
    Public Function NajdiOpcImeMaskaCist(ByVal Kod As String) As String
        ProcitajAkoTreba()
        Dim Ime As String = NajdiVo(htMaska, Kod)
        If Ime = "" Then Return Kod
        Return Ime
    End Function

    ''' <summary>
    ''' Alternative name of a menu option. With Cist it is plain text (a window title), otherwise
    ''' marked like NajdiOpcImeMaska. Without one the code itself comes back, so the caller knows to
    ''' use the menu resource text.
    ''' </summary>
    Public Function NajdiOpcImeMeni(ByVal Kod As String, ByVal Cist As Boolean) As String
        ProcitajAkoTreba()
        Dim Ime As String = NajdiVo(htMeni, Kod)
        If Ime = "" Then Return Kod
        If Cist Then Return Ime
        Return EkranOpst.PrefixNeKod & Ime
    End Function

    ''' <summary>
    ''' Text of the print question about the retail unit, from the Norrelor (message) section:
    ''' marked like NajdiOpcImeMaska, or the key itself for the message resources.
    ''' </summary>
    Public Function MaloprEdNorrelor(ByVal Kod As String) As String
        ProcitajAkoTreba()
        Return SoPrefix(Kod, NajdiVo(htNorrelor, Kod))
    End Function

    Private Function SoPrefix(ByVal Kod As String, ByVal Ime As String) As String
        If Ime = "" Then Return Kod
        Return EkranOpst.PrefixNeKod & Ime
    End Function

    Private Function NajdiVo(ByVal ht As Hashtable, ByVal Kod As String) As String
        If Kod Is Nothing OrElse Not ht.ContainsKey(Kod) Then Return ""
        Return CStr(ht(Kod))
    End Function

    ''' <summary>
    ''' Reads AltIm.xml on first use. Empty elements give no alternative name; element names are
    ''' matched exactly, as the resource keys are.
    ''' </summary>
    Private Sub ProcitajAkoTreba()
        If htMaska IsNot Nothing Then Exit Sub
        Dim Maska As New Hashtable, Meni As New Hashtable, Norrelor As New Hashtable
        Dim Pateka As String = modPrv.PatekaKonfig & "AltIm.xml"
        If IO.File.Exists(Pateka) Then
            Dim Dok As New XmlDocument
            Dok.XmlResolver = Nothing
            Dok.Load(Pateka)
            For Each Sekcija As XmlNode In Dok.DocumentElement.ChildNodes
                Dim ht As Hashtable = Nothing
                If Sekcija.Name = "Maska" Then
                    ht = Maska
                ElseIf Sekcija.Name = "Meni" Then
                    ht = Meni
                ElseIf Sekcija.Name = "Norrelor" Then
                    ht = Norrelor
                End If
                If ht Is Nothing Then Continue For
                For Each Ime As XmlNode In Sekcija.ChildNodes
                    If Ime.NodeType = XmlNodeType.Element AndAlso Ime.InnerText.Trim <> "" Then ht(Ime.Name) = Ime.InnerText.Trim
                Next
            Next
        End If
        htMeni = Meni
        htNorrelor = Norrelor
        htMaska = Maska
    End Sub

End Module
