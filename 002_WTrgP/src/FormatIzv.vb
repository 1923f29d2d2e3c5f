''' <summary>
''' Builds the short Macedonian-language caption fragments used in report headers: a date or
''' date-range phrase, a single-date phrase, and an organisational-unit label whose name is looked
''' up through BazaOrgEd.ImeDaj. The nested structures only group string settings for ordering and
''' grouping, and no method here reads them.
''' </summary>
Public Class FormatIzv
    Structure XMLParamStru
        Dim Podreduvanje As XMLPodreduvanje
        Dim Grupiranje As XMLGrupiranje
    End Structure
    Structure XMLPodreduvanje
        Dim PodrediPo As String
    End Structure
    Structure XMLGrupiranje
        Dim SubGrPo As String
        Dim ForsPrazenRedPoSubGr As String
        Dim DetalniRediciGrupa As String
        Dim Skrati1Grp As String
        Dim SubSubGr As String
    End Structure
    ''' <summary>
    ''' With SiteDatumi True the period phrase is empty; otherwise equal bounds such as 5.3 to 5.3
    ''' give "za 5.3", and differing bounds give "za period 5.3 - 9.3", in the current culture's
    ''' short date format.
    ''' </summary>
    Public Shared Function PeriodDok(ByVal SiteDatumi As Boolean, ByVal Datum_Dok_Od As Date, ByVal Datum_Dok_Do As Date) As String
        If SiteDatumi = True Then
            Return ""
        Else
            If Datum_Dok_Od = Datum_Dok_Do Then
                Return "za " & Datum_Dok_Od.ToShortDateString
            Else
                Return "za period " & Datum_Dok_Od.ToShortDateString & " - " & Datum_Dok_Do.ToShortDateString
            End If
        End If
    End Function
    Public Shared Function NaDatum(ByVal Datum As Date) As String
        Return "za " & Datum.ToShortDateString
    End Function

    ''' <summary>
    ''' Text is produced only for a non-empty wSifOe; in every other case the result is an empty
    ''' string.
    ''' </summary>
    Public Shared Function OrgEdinici(ByVal wSifOe As String, ByVal wGrOrg As String) As String
        If wSifOe <> "" Then
            Return "Org.ed:" & wSifOe & "-" & BazaOrgEd.ImeDaj(wSifOe)
        ElseIf wGrOrg <> "" Then

        End If

        Return ""
    End Function
End Class
