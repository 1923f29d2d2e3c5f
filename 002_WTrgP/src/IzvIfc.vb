' Collects report field codes, attaches display settings for them from a per-language XML file,
' and answers lookups by code. Callers reset with PocniPolnenje, add codes with DodajPole, and
' call ZavrsiPolnenje before any lookup; it trims the array, builds the code-to-index map and
' fills matched entries from the XML. KolkuPolinja holds the index of the last stored entry, and
' -1 means no codes, which makes every lookup return False.
Imports System.Xml

Public Class IzvIfc

    Private bPolinjas() As PolinjaReport

    ''' <summary>
    ''' One report field: the lowercased code, the values read from the XML, and GoIma, which
    ''' becomes True only when the XML has an element for the code.
    ''' </summary>
    Public Structure PolinjaReport
        Dim Kod As String
        Dim Tekst As String
        Dim Font As String
        Dim Drg1 As String
        Dim Drg2 As String
        Dim GoIma As Boolean
    End Structure

    ''' <summary>
    ''' Maps each lowercased code to its index in bPolinjas. If a code was added twice, the later
    ''' index overwrites the earlier one, so only that entry receives XML values.
    ''' </summary>
    Private KoloniMap As Hashtable
    Private KolkuPolinja As Integer

    Public Sub New()
        KolkuPolinja = -1
    End Sub

#Region "Plni Ga Do Kraj Java Na Cs Prevod"
    Public Sub PocniPolnenje()
        KolkuPolinja = -1
        bPolinjas = Nothing
        KoloniMap = Nothing
    End Sub

    Public Sub ZavrsiPolnenje()
        If KolkuPolinja < 0 Then Exit Sub
        ' Cuts off the unfilled slots, so the map loop below meets only entries that have a code.
        ReDim Preserve bPolinjas(KolkuPolinja)
        ' The map must exist before the XML pass, because that pass finds entries through it.
        Call NapolniHashTable()
        Call NapolniOdXML()
    End Sub

    ''' <summary>
    ''' Only codes starting with ii, pp, kk, cr or dd, in any case, are kept. The array starts at
    ''' bound 10 and grows when full; for example, the 12th code (index 11) exceeds bound 10 and the
    ''' bound becomes 21. Duplicates are not checked.
    ''' </summary>
    Public Sub DodajPole(ByVal NovKodOrig As String)
        Dim KodLcase As String = NovKodOrig.ToLower
        If Not (KodLcase.StartsWith("ii") OrElse KodLcase.StartsWith("pp") OrElse KodLcase.StartsWith("kk") OrElse KodLcase.StartsWith("cr") OrElse KodLcase.StartsWith("dd")) Then Exit Sub
        If KolkuPolinja < 0 Then
            ReDim bPolinjas(10)

        End If
        KolkuPolinja += 1

        If KolkuPolinja > UBound(bPolinjas) Then
            ReDim Preserve bPolinjas(KolkuPolinja + 10)
        End If

        With bPolinjas(KolkuPolinja)
            .Kod = KodLcase
            .GoIma = False
        End With

    End Sub

#End Region

#Region "Citaj Od Xml"

    Private Sub NapolniOdXML()
        If KolkuPolinja < 0 Then Exit Sub
        Dim Dr As String
        Dim Dr2 As String
        Dim Kod As String
        Dim Font As String
        Dim Tekst As String

        Dim reader As New XmlTextReader(PatekaKonfig + "IzvPar" & Zemi.JazikIzv & ".xml")
        reader.XmlResolver = Nothing
        Try

        Dim wKade As Integer

        While reader.Read()

            If reader.NodeType = XmlNodeType.Element Then
                If reader.HasAttributes Then
                    If reader.MoveToAttribute("Kod") Then
                        Kod = reader.Value
                        ' The lookup lowercases the XML code, so matching ignores case, and
                        ' elements with codes that were never added are skipped. An absent
                        ' attribute leaves that field unchanged, and a repeated code overwrites
                        ' the earlier values.
                        If NajdiPoleReportIndex(Kod, wKade) Then
                            With bPolinjas(wKade)
                                .GoIma = True
                                If reader.MoveToAttribute("Tekst") Then
                                    Tekst = reader.Value
                                    .Tekst = Tekst

                                End If
                                If reader.MoveToAttribute("Font") Then
                                    Font = reader.Value
                                    .Font = Font
                                End If

                                If reader.MoveToAttribute("Drg1") Then
                                    Dr = reader.Value
                                    .Drg1 = Dr
                                End If
                                If reader.MoveToAttribute("Drg2") Then
                                    Dr2 = reader.Value
                                    .Drg2 = Dr2
                                End If
                            End With
                        End If
                    End If
                End If
                reader.MoveToElement()
            End If

        End While

        Finally
            reader.Close()
        End Try

    End Sub

#End Region

#Region "Nov Model"
    Private Sub NapolniHashTable()
        KoloniMap = New Hashtable
        Dim kadeK As Integer
        If bPolinjas Is Nothing Then Exit Sub

        For kadeK = 0 To UBound(bPolinjas)
            KoloniMap(bPolinjas(kadeK).Kod) = kadeK
        Next
    End Sub


    ''' <summary>
    ''' Setting the property replaces the array only; KoloniMap and KolkuPolinja are left as they
    ''' were.
    ''' </summary>
    Public Property PolinjaS() As PolinjaReport()
        Get
            Return bPolinjas
        End Get
        Set(ByVal Value As PolinjaReport())
            bPolinjas = Value
        End Set

    End Property

    ''' <summary>
    ''' Returns True for any added code, even one with no XML element, whose text fields stay unset;
    ''' NajdiPoleReportIma returns GoIma instead.
    ''' </summary>
    Public Function NajdiPoleReport(ByVal KodPole As String, _
                                    ByRef PoleReport As PolinjaReport) As Boolean

        If KolkuPolinja < 0 Then Return False
        Dim ivalue As Object = KoloniMap(KodPole.ToLower)
        If ivalue Is Nothing Then Return False
        PoleReport = bPolinjas(Convert.ToInt32(ivalue))
        Return True
    End Function

    Public Function NajdiPoleReportIndex(ByVal KodPole As String, ByRef wKade As Integer) As Boolean

        If KolkuPolinja < 0 Then Return False
        Dim ivalue As Object = KoloniMap(KodPole.ToLower)
        If ivalue Is Nothing Then Return False
        wKade = Convert.ToInt32(ivalue)
        Return True
    End Function

    Public Function NajdiPoleReportIma(ByVal KodPole As String, _
                                    ByRef PoleReport As PolinjaReport) As Boolean

        If KolkuPolinja < 0 Then Return False
        Dim ivalue As Object = KoloniMap(KodPole.ToLower)
        If ivalue Is Nothing Then Return False
        PoleReport = bPolinjas(Convert.ToInt32(ivalue))
        Return PoleReport.GoIma
    End Function

#End Region

End Class
