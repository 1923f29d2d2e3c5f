' Looks up one field's display settings by scanning a per-language XML file on every call, and
' stops at the first element whose Kod equals the requested code.
Imports System.Xml

Public Class IzvIfcKom
    Private KolkuPolinja As Integer

#Region "Citaj Od Xml"

    Public Function NajdiPoleReportIma(ByVal BarajKodPole As String, _
                                      ByRef PoleReport As IzvIfc.PolinjaReport) As Boolean

        ' For language MK the method returns False at once and leaves PoleReport untouched.
        If Zemi.JazikIzv = "MK" Then Return False

        Dim Dr As String
        Dim Dr2 As String
        Dim Kod As String
        Dim Font As String
        Dim Tekst As String

        ' The file name is the config path, IzvKom and the report language code.
        Dim reader As New XmlTextReader(PatekaKonfig + "IzvKom" & Zemi.JazikIzv & ".xml")
        Try
        reader.XmlResolver = Nothing

        ' Only GoIma is reset here; the other fields keep the caller's values unless the matching
        ' element supplies them.
        PoleReport.GoIma = False
        While reader.Read()

            If reader.NodeType = XmlNodeType.Element Then
                If reader.HasAttributes Then
                    If reader.MoveToAttribute("Kod") Then
                        Kod = reader.Value
                        If Kod = BarajKodPole Then
                            PoleReport.GoIma = True
                            If reader.MoveToAttribute("Tekst") Then
                                Tekst = reader.Value
                                PoleReport.Tekst = Tekst
                            End If
                            If reader.MoveToAttribute("Font") Then
                                Font = reader.Value
                                PoleReport.Font = Font
                            End If

                            If reader.MoveToAttribute("Drg1") Then
                                Dr = reader.Value
                                PoleReport.Drg1 = Dr
                            End If
                            ' Once the code matches, the loop ends whether or not Drg2 is present,
                            ' so later elements with the same code are never read.
                            If Not reader.MoveToAttribute("Drg2") Then Exit While
                            Dr2 = reader.Value
                            PoleReport.Drg2 = Dr2
                            Exit While
                        End If
                    End If
                End If
                reader.MoveToElement()
            End If

        End While

        Finally
            reader.Close()
        End Try
        Return PoleReport.GoIma
    End Function

#End Region
End Class
