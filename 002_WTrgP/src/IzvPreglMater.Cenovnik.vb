' Configures an already loaded Crystal Reports document, oRpt, for price-list style reports by
' rewriting formula field text, passing parameter values and setting the record selection formula.
' Cenovnik does most of the work: for each requested price column it picks a price field, adjusts
' it by the ProcOsn percentage according to two "D" flags, and writes a caption and two price
' formulas at fixed positions in the report's formula collection. CeniPoOe and IzvDistr only pass
' scalar values into named report parameters. All three methods act only when sOutput is "E", "P"
' or "XLS", and all share oRpt and the class-level parameter list pvCollection. oRpt must
' therefore already hold a report that defines every formula position and parameter name they
' touch, and the report has to be produced after these calls for the values to show.
Option Strict Off
Option Explicit On
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class IzvPreglMater
    Inherits IzvPreglOpst

    ''' <summary>
    ''' Each stKoiCeni entry supplies ImePole (which price field to read), DaliDanok and ImeCena
    ''' (the caption text). The formulas treat DaliDanok = "D" as meaning the stored price already
    ''' includes the ProcOsn percentage, and SoDanok = "D" as asking for output that includes it.
    ''' </summary>
    Public Sub Cenovnik(ByVal SoDanok As String, ByVal stKoiCeni() As SiteCeni, ByVal KolkuCeni As Integer, _
                        ByVal simeProc As String, ByVal Podred As String, ByVal PocnuvaSo As DaNe, ByVal sGrpBy As String, _
                        ByVal KolicOd As String, ByVal KolicDo As String, ByVal sPrikZaliha As String, _
                        ByVal GrOrgEd As DaNe, ByVal Podr As String, ByVal Kurs As Decimal)

        ' For any other sOutput value the method returns without touching oRpt, so formulas,
        ' parameters and selection keep whatever the report already held.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            ' Empty bounds become extreme numeric literals so the range filter built at the end
            ' still has a number on both sides and lets practically every row through. Non-empty
            ' values are inserted into the formula exactly as given, so they must already be text
            ' that Crystal reads as a number.
            If KolicOd = "" Then KolicOd = "-9999999999999999999.99"
            If KolicDo = "" Then KolicDo = "9999999999999999999.99"

            ' Set only when ImePole matches one of the seven known price fields, and it decides
            ' whether this column's caption formula is written.
            Dim bFormilaName As Boolean

            ' Formula fields are addressed by position, not by name: position iBr holds the
            ' caption, iBr + 6 the sGotCena formula and iBr + 12 the sProdCena formula, so the
            ' report's formula order must follow this layout.
            Dim myFormulas As FormulaFieldDefinitions
            myFormulas = oRpt.DataDefinition.FormulaFields

            ' odF has slots 0 to 5, odF01 0 to 11 and odF02 0 to 6. With the +6 and +12 offsets,
            ' columns stay separate only while stKoiCeni has at most six entries (UBound 5). A
            ' seventh entry would read the formula at position 12, which is the same one the first
            ' entry's sProdCena is written to.
            Dim odF(5) As FormulaFieldDefinition
            Dim odF01(11) As FormulaFieldDefinition
            Dim odF02(6) As FormulaFieldDefinition

            Dim iBr As Integer

            ' Each pass handles one price column: it resolves the two formula texts from the data
            ' source, ImePole and the flags, writes them with the Kurs factor, then writes the
            ' caption.
            For iBr = 0 To UBound(stKoiCeni)
                ' The flag and both formula strings are reset for every column, so an entry whose
                ' ImePole matches nothing does not inherit the previous column's text. Such an
                ' entry still gets its two price formulas written as empty parentheses followed by
                ' the rate, and its caption position is left as the report defines it.
                bFormilaName = False
                Dim sGotCena As String = ""
                Dim sProdCena As String = ""

                ' For iBr = 2 these are the formulas at positions 8 and 14.
                odF01(iBr) = myFormulas(iBr + 6)
                odF02(iBr) = myFormulas(iBr + 12)

                ' With GrOrgEd = Ne the formulas refer to sp_lanvenex_zaliha_oe, otherwise to
                ' sp_Cenovnik_Gr_Orged. The report must have the matching data source, or Crystal
                ' rejects the field names.
                If GrOrgEd = DaNe.Ne Then

                    ' The six plain price fields all follow the same four-way pattern, and only
                    ' the field name changes. For example, take the field at 100, ProcOsn 18 and
                    ' ImaKomerc 2. Both flags "D" gives 100 and 200. SoDanok "D" with another
                    ' DaliDanok gives 118 and 236. Another SoDanok with DaliDanok "D" gives about
                    ' 84.75 and 169.49. With neither flag "D" the result is 100 and 200.
                    If stKoiCeni(iBr).ImePole = "DogCena" Then
                        ' SoDanok is compared only with "D", and any other value, including empty,
                        ' takes the Else branch, where the ProcOsn percentage is removed or left
                        ' out.
                        If SoDanok = "D" Then
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_lanvenex_zaliha_oe.Dogcena}"
                                ' In every branch sProdCena is the sGotCena expression multiplied
                                ' by ImaKomerc, so the two formulas differ only by that factor.
                                sProdCena = "{sp_lanvenex_zaliha_oe.Dogcena}*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            Else
                                ' Adds the percentage: field × (1 + ProcOsn/100).
                                sGotCena = "{sp_lanvenex_zaliha_oe.Dogcena}*(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)"
                                sProdCena = "{sp_lanvenex_zaliha_oe.Dogcena}*(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                ' Divides the percentage back out, the inverse of the
                                ' multiplication used when SoDanok is "D".
                                sGotCena = "{sp_lanvenex_zaliha_oe.Dogcena}/(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)"
                                sProdCena = "{sp_lanvenex_zaliha_oe.Dogcena}/(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            Else
                                sGotCena = "{sp_lanvenex_zaliha_oe.Dogcena}"
                                sProdCena = "{sp_lanvenex_zaliha_oe.Dogcena}*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            End If
                        End If
                        bFormilaName = True
                    ElseIf stKoiCeni(iBr).ImePole = "MalCena" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_lanvenex_zaliha_oe.Malcena}"
                                sProdCena = "{sp_lanvenex_zaliha_oe.Malcena}*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            Else
                                sGotCena = "{sp_lanvenex_zaliha_oe.Malcena}*(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)"
                                sProdCena = "{sp_lanvenex_zaliha_oe.Malcena}*(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_lanvenex_zaliha_oe.Malcena}/(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)"
                                sProdCena = "{sp_lanvenex_zaliha_oe.Malcena}/(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            Else
                                sGotCena = "{sp_lanvenex_zaliha_oe.Malcena}"
                                sProdCena = "{sp_lanvenex_zaliha_oe.Malcena}*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            End If
                        End If
                        bFormilaName = True
                    ElseIf stKoiCeni(iBr).ImePole = "GotCena" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_lanvenex_zaliha_oe.Gotcena}"
                                sProdCena = "{sp_lanvenex_zaliha_oe.Gotcena}*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            Else
                                sGotCena = "{sp_lanvenex_zaliha_oe.Gotcena}*(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)"
                                sProdCena = "{sp_lanvenex_zaliha_oe.Gotcena}*(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_lanvenex_zaliha_oe.Gotcena}/(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)"
                                sProdCena = "{sp_lanvenex_zaliha_oe.Gotcena}/(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            Else
                                sGotCena = "{sp_lanvenex_zaliha_oe.Gotcena}"
                                sProdCena = "{sp_lanvenex_zaliha_oe.Gotcena}*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            End If
                        End If
                        bFormilaName = True
                    ElseIf stKoiCeni(iBr).ImePole = "SpeCena" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_lanvenex_zaliha_oe.SpeCena}"
                                sProdCena = "{sp_lanvenex_zaliha_oe.SpeCena}*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            Else
                                sGotCena = "{sp_lanvenex_zaliha_oe.SpeCena}*(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)"
                                sProdCena = "{sp_lanvenex_zaliha_oe.SpeCena}*(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_lanvenex_zaliha_oe.SpeCena}/(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)"
                                sProdCena = "{sp_lanvenex_zaliha_oe.SpeCena}/(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            Else
                                sGotCena = "{sp_lanvenex_zaliha_oe.SpeCena}"
                                sProdCena = "{sp_lanvenex_zaliha_oe.SpeCena}*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            End If
                        End If
                        bFormilaName = True
                    ElseIf stKoiCeni(iBr).ImePole = "Nabavna" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_lanvenex_zaliha_oe.Nabavna}"
                                sProdCena = "{sp_lanvenex_zaliha_oe.Nabavna}*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            Else
                                sGotCena = "{sp_lanvenex_zaliha_oe.Nabavna}*(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)"
                                sProdCena = "{sp_lanvenex_zaliha_oe.Nabavna}*(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_lanvenex_zaliha_oe.Nabavna}/(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)"
                                sProdCena = "{sp_lanvenex_zaliha_oe.Nabavna}/(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            Else
                                sGotCena = "{sp_lanvenex_zaliha_oe.Nabavna}"
                                sProdCena = "{sp_lanvenex_zaliha_oe.Nabavna}*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            End If
                        End If
                        bFormilaName = True
                    ElseIf stKoiCeni(iBr).ImePole = "PoslNabavna" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                ' ImePole "PoslNabavna" reads the NNabCena field rather than a
                                ' field of the same name, so the data source must expose NNabCena.
                                sGotCena = "{sp_lanvenex_zaliha_oe.NNabCena}"
                                sProdCena = "{sp_lanvenex_zaliha_oe.NNabCena}*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            Else
                                sGotCena = "{sp_lanvenex_zaliha_oe.NNabCena}*(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)"
                                sProdCena = "{sp_lanvenex_zaliha_oe.NNabCena}*(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_lanvenex_zaliha_oe.NNabCena}/(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)"
                                sProdCena = "{sp_lanvenex_zaliha_oe.NNabCena}/(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            Else
                                sGotCena = "{sp_lanvenex_zaliha_oe.NNabCena}"
                                sProdCena = "{sp_lanvenex_zaliha_oe.NNabCena}*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                            End If
                        End If
                        bFormilaName = True
                    ElseIf stKoiCeni(iBr).ImePole = "Cena" Then
                        ' For ImePole "Cena" the flag comes from each row's DanCena field instead
                        ' of stKoiCeni(iBr).DaliDanok, so Crystal makes the decision per record. A
                        ' row with DanCena "D" is handled like DaliDanok "D" in the other fields,
                        ' and any other row like the Else case.
                        If SoDanok = "D" Then
                            sGotCena = "if {sp_lanvenex_zaliha_oe.DanCena}=""D"" then {sp_lanvenex_zaliha_oe.Cena} else " & _
                                   "{sp_lanvenex_zaliha_oe.Cena}*(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)"

                            sProdCena = "if {sp_lanvenex_zaliha_oe.DanCena}=""D"" then {sp_lanvenex_zaliha_oe.Cena}*{sp_lanvenex_zaliha_oe.ImaKomerc} else " & _
                                   "{sp_lanvenex_zaliha_oe.Cena}*(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)*{sp_lanvenex_zaliha_oe.ImaKomerc}"

                        Else
                            ' Without SoDanok "D", rows whose DanCena is "D" are divided by (1 +
                            ' ProcOsn/100) and other rows pass through unchanged. For example,
                            ' Cena 118 with ProcOsn 18 becomes 100 on a "D" row and stays 118
                            ' otherwise.
                            sGotCena = "if {sp_lanvenex_zaliha_oe.DanCena}=""D"" then {sp_lanvenex_zaliha_oe.Cena}/(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100) else " & _
                                   "{sp_lanvenex_zaliha_oe.Cena}"

                            sProdCena = "if {sp_lanvenex_zaliha_oe.DanCena}=""D"" then {sp_lanvenex_zaliha_oe.Cena}/(1+{sp_lanvenex_zaliha_oe.ProcOsn}/100)*{sp_lanvenex_zaliha_oe.ImaKomerc} else " & _
                                   "{sp_lanvenex_zaliha_oe.Cena}*{sp_lanvenex_zaliha_oe.ImaKomerc}"
                        End If
                        bFormilaName = True
                    End If

                Else

                    ' This branch maps each field exactly like the branch above, but reads from
                    ' sp_Cenovnik_Gr_Orged. A change to one branch has to be mirrored in the other
                    ' to keep both report variants giving the same figures.
                    If stKoiCeni(iBr).ImePole = "DogCena" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_Cenovnik_Gr_Orged.Dogcena}"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.Dogcena}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                sGotCena = "{sp_Cenovnik_Gr_Orged.Dogcena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.Dogcena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_Cenovnik_Gr_Orged.Dogcena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.Dogcena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                sGotCena = "{sp_Cenovnik_Gr_Orged.Dogcena}"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.Dogcena}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        End If
                        bFormilaName = True
                    ElseIf stKoiCeni(iBr).ImePole = "MalCena" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_Cenovnik_Gr_Orged.Malcena}"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.Malcena}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                sGotCena = "{sp_Cenovnik_Gr_Orged.Malcena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.Malcena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_Cenovnik_Gr_Orged.Malcena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.Malcena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                sGotCena = "{sp_Cenovnik_Gr_Orged.Malcena}"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.Malcena}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        End If
                        bFormilaName = True
                    ElseIf stKoiCeni(iBr).ImePole = "GotCena" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_Cenovnik_Gr_Orged.Gotcena}"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.Gotcena}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                sGotCena = "{sp_Cenovnik_Gr_Orged.Gotcena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.Gotcena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_Cenovnik_Gr_Orged.Gotcena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.Gotcena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                sGotCena = "{sp_Cenovnik_Gr_Orged.Gotcena}"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.Gotcena}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        End If
                        bFormilaName = True
                    ElseIf stKoiCeni(iBr).ImePole = "SpeCena" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_Cenovnik_Gr_Orged.SpeCena}"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.SpeCena}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                sGotCena = "{sp_Cenovnik_Gr_Orged.SpeCena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.SpeCena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_Cenovnik_Gr_Orged.SpeCena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.SpeCena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                sGotCena = "{sp_Cenovnik_Gr_Orged.SpeCena}"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.SpeCena}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        End If
                        bFormilaName = True
                    ElseIf stKoiCeni(iBr).ImePole = "Nabavna" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_Cenovnik_Gr_Orged.Nabavna}"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.Nabavna}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                sGotCena = "{sp_Cenovnik_Gr_Orged.Nabavna}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.Nabavna}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_Cenovnik_Gr_Orged.Nabavna}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.Nabavna}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                sGotCena = "{sp_Cenovnik_Gr_Orged.Nabavna}"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.Nabavna}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        End If
                        bFormilaName = True
                    ElseIf stKoiCeni(iBr).ImePole = "PoslNabavna" Then
                        If SoDanok = "D" Then
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                ' PoslNabavna again maps to NNabCena in this data source.
                                sGotCena = "{sp_Cenovnik_Gr_Orged.NNabCena}"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.NNabCena}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                sGotCena = "{sp_Cenovnik_Gr_Orged.NNabCena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.NNabCena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        Else
                            If stKoiCeni(iBr).DaliDanok = "D" Then
                                sGotCena = "{sp_Cenovnik_Gr_Orged.NNabCena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.NNabCena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            Else
                                sGotCena = "{sp_Cenovnik_Gr_Orged.NNabCena}"
                                sProdCena = "{sp_Cenovnik_Gr_Orged.NNabCena}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                            End If
                        End If
                        bFormilaName = True
                    ElseIf stKoiCeni(iBr).ImePole = "Cena" Then
                        If SoDanok = "D" Then
                            ' This is the same per-row DanCena decision as in the other data
                            ' source, and it also ignores DaliDanok.
                            sGotCena = "if {sp_Cenovnik_Gr_Orged.DanCena}=""D"" then {sp_Cenovnik_Gr_Orged.Cena} else " & _
                                   "{sp_Cenovnik_Gr_Orged.Cena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)"
                            sProdCena = "if {sp_Cenovnik_Gr_Orged.DanCena}=""D"" then {sp_Cenovnik_Gr_Orged.Cena}*{sp_Cenovnik_Gr_Orged.ImaKomerc} else " & _
                                   "{sp_Cenovnik_Gr_Orged.Cena}*(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc}"
                        Else
                            sGotCena = "if {sp_Cenovnik_Gr_Orged.DanCena}=""D"" then {sp_Cenovnik_Gr_Orged.Cena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100) else " & _
                                   "{sp_Cenovnik_Gr_Orged.Cena}"
                            sProdCena = "if {sp_Cenovnik_Gr_Orged.DanCena}=""D"" then {sp_Cenovnik_Gr_Orged.Cena}/(1+{sp_Cenovnik_Gr_Orged.ProcOsn}/100)*{sp_Cenovnik_Gr_Orged.ImaKomerc} else " & _
                                   "{sp_Cenovnik_Gr_Orged.Cena}*{sp_Cenovnik_Gr_Orged.ImaKomerc}"

                        End If
                        bFormilaName = True
                    End If

                End If

                ' Each formula is put in parentheses and the rate is appended as a trailing " * "
                ' factor, using Kurs as text from Konv.ObjVoStr. With Kurs 2, the formula
                ' "{sp_lanvenex_zaliha_oe.Gotcena}" becomes "({sp_lanvenex_zaliha_oe.Gotcena}) * 2".
                Dim sValuta As String = " * " & Konv.ObjVoStr(Kurs)

                ' Both price formulas get the same Kurs factor. Setting Text replaces whatever
                ' formula the report held at that position.
                odF01(iBr).Text = "(" & sGotCena & ")" & sValuta
                odF02(iBr).Text = "(" & sProdCena & ")" & sValuta

                ' Captions are written only for recognised price fields, so odF(iBr) stays Nothing
                ' for an unmatched entry. odF is not read after this loop.
                If bFormilaName Then
                    odF(iBr) = myFormulas(iBr)
                    ' The caption is wrapped in double quotes so Crystal evaluates the formula as
                    ' a string literal. For example, an ImeCena of Price A yields the formula text
                    ' "Price A" including the quotes.
                    odF(iBr).Text = """" & stKoiCeni(iBr).ImeCena & """"
                End If

            Next

            Dim pvcPrikPodg As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvcPrikZal As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvcGrupBy As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvcPod As New CrystalDecisions.Shared.ParameterDiscreteValue

            ' PocnuvaSo is reduced to the text "D" or "N", and any value other than DaNe.Da sends
            ' "N", not only DaNe.Ne.
            If PocnuvaSo = DaNe.Da Then
                pvcPrikPodg.Value = "D"
            Else
                pvcPrikPodg.Value = "N"
            End If
            ' pvCollection comes from the base class and is cleared before each value is added,
            ' so each ApplyCurrentValues call receives only its own value.
            pvCollection.Clear()
            pvCollection.Add(pvcPrikPodg)

            ' Parameters are looked up by name, so the report must define PrikPodg, GrpBy,
            ' PrikZaliha and Podr. Each is applied from a freshly cleared pvCollection holding
            ' exactly one value.
            oRpt.DataDefinition.ParameterFields("PrikPodg").ApplyCurrentValues(pvCollection)

            ' sGrpBy, sPrikZaliha and Podr are passed to their parameters unchanged, with no check
            ' or conversion.
            pvcGrupBy.Value = sGrpBy
            pvCollection.Clear()
            pvCollection.Add(pvcGrupBy)
            oRpt.DataDefinition.ParameterFields("GrpBy").ApplyCurrentValues(pvCollection)

            pvcPrikZal.Value = sPrikZaliha
            pvCollection.Clear()
            pvCollection.Add(pvcPrikZal)
            oRpt.DataDefinition.ParameterFields("PrikZaliha").ApplyCurrentValues(pvCollection)

            pvcPod.Value = Podr
            pvCollection.Clear()
            pvCollection.Add(pvcPod)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)

            Dim sRecordFormula As String = ""

            ' Both bounds are concatenated as raw text. KolicOd "0" and KolicDo "50" give
            ' "{@Vl-Iz}>=0 and {@Vl-Iz}<=50", and {@Vl-Iz} must exist as a formula in the report.
            sRecordFormula = "{@Vl-Iz}>=" & KolicOd & " and {@Vl-Iz}<=" & KolicDo
            ' The assignment replaces any selection formula the report already had instead of
            ' combining with it.
            oRpt.DataDefinition.RecordSelectionFormula = sRecordFormula
        End If

    End Sub

    ''' <summary>
    ''' Passes four text values straight into report parameters of the same names, using the same
    ''' clear, add and apply pattern as Cenovnik. It writes no formulas and filters no records.
    ''' </summary>
    Public Sub CeniPoOe(ByVal SoProdCeni As String, ByVal SoFiksniCeni As String, ByVal SoPoslNabCeni As String, ByVal SoRazlCeni As String)

        ' Uses the same output guard as Cenovnik, so nothing is applied for other sOutput values.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim pvcSoProdCeni As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvcSoFiksniCeni As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvcSoPoslNabCeni As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pvcSoRazlCeni As New CrystalDecisions.Shared.ParameterDiscreteValue

            pvcSoProdCeni.Value = SoProdCeni
            pvCollection.Clear()
            pvCollection.Add(pvcSoProdCeni)
            oRpt.DataDefinition.ParameterFields("SoProdCeni").ApplyCurrentValues(pvCollection)

            pvcSoFiksniCeni.Value = SoFiksniCeni
            pvCollection.Clear()
            pvCollection.Add(pvcSoFiksniCeni)
            oRpt.DataDefinition.ParameterFields("SoFiksniCeni").ApplyCurrentValues(pvCollection)

            pvcSoPoslNabCeni.Value = SoPoslNabCeni
            pvCollection.Clear()
            pvCollection.Add(pvcSoPoslNabCeni)
            oRpt.DataDefinition.ParameterFields("SoPoslNabCeni").ApplyCurrentValues(pvCollection)

            pvcSoRazlCeni.Value = SoRazlCeni
            pvCollection.Clear()
            pvCollection.Add(pvcSoRazlCeni)
            oRpt.DataDefinition.ParameterFields("SoRazlCeni").ApplyCurrentValues(pvCollection)

        End If

    End Sub

    ''' <summary>
    ''' Stores PrethPromet in UplatenPromet and passes it and DistUplVoKas into the report
    ''' parameters PrethPromet and DistUpl, unless a draft print is being prepared.
    ''' </summary>
    Public Sub IzvDistr(ByVal PrethPromet As Decimal, ByVal DistUplVoKas As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            ' UplatenPromet is set even when the parameters below are skipped, so later code
            ' reading it sees the value on draft prints too.
            UplatenPromet = PrethPromet

            ' Parameters are skipped only when sOutput is "P" and DraftDali is True. For "E" and
            ' "XLS", OrElse stops at the first test, so DraftDali is not consulted.
            If sOutput <> "P" OrElse DraftDali = False Then

                Dim pvcPrethPromet As New CrystalDecisions.Shared.ParameterDiscreteValue
                Dim pvcDistUpl As New CrystalDecisions.Shared.ParameterDiscreteValue

                pvCollection.Clear()

                ' The Decimal is set on the discrete value as it is, so the report's PrethPromet
                ' parameter has to accept a number.
                pvcPrethPromet.Value = PrethPromet
                pvCollection.Add(pvcPrethPromet)
                oRpt.DataDefinition.ParameterFields("PrethPromet").ApplyCurrentValues(pvCollection)

                ' DistUplVoKas goes to the parameter named DistUpl, whose name differs from the
                ' argument's, so a rename in the report must match "DistUpl".
                pvcDistUpl.Value = DistUplVoKas
                pvCollection.Clear()
                pvCollection.Add(pvcDistUpl)
                oRpt.DataDefinition.ParameterFields("DistUpl").ApplyCurrentValues(pvCollection)

            End If

        End If

    End Sub

End Class
