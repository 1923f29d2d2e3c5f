' Adjusts Crystal Reports layouts at run time. Each routine walks the sections of a report
' definition, picks out objects by kind and by their lower-cased object or data-source name, and
' rewrites fonts, positions, widths, section heights or section suppression. FormatFaktLogo and
' FormatKalkLogo work on the form's oRpt and place header and footer fields from Koordinati
' values. FormatImeLatinica switches name fields to a Latin or smaller font and recurses into
' subreports. FormatProred unsuppresses a spacing or lines section. All changes are made on the
' loaded ReportDocument in memory, so oRpt must already be loaded when these run.
Imports WTrgP.Konv
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class IzvPreglOpst
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lays out the invoice header and footer of oRpt in a single pass over every section. It sets
    ''' the logo size, the fonts and left edges of the company fields, customer and free-text
    ''' placement, the footer columns tekst4 to tekst7 in both the main report and the footer
    ''' subreport, and the article-name and article-code column widths. A Nothing font or a
    ''' non-positive coordinate leaves the designed value in place, so callers can pass partial
    ''' settings.
    ''' </summary>
    Sub FormatFaktLogo(ByVal FontImePret As Font, ByVal FontNsl As Font, ByVal FontEMail As Font, ByVal FontSlTekst As Font, _
                       ByVal FontKomint As Font, ByVal FontDospeva As Font, ByVal FontDolu1 As Font, ByVal FontDolu2 As Font, _
                       ByVal KoordLogo As Koordinati, ByVal KoordKomint As Koordinati, ByVal KoordSlTekst As Koordinati, _
                       ByVal LeftOff As String, ByVal KoordDolu4 As Koordinati, ByVal KoordDolu5 As Koordinati, _
                       ByVal KoordDolu6 As Koordinati, ByVal KoordDolu7 As Koordinati, ByVal PrikPodg As String, _
                       ByVal VisMemoGore As Integer, ByVal VisMemoDolu As Integer, ByVal KoordDopTekst As Koordinati)
        Dim MemoGore As ReportObject, oSec As Section, oSecs As Sections, sAvicIznosP As String
        Dim oImg As BlobFieldObject, oImp As FieldObject, ObjKind As ReportObjectKind, oSubRep As SubreportObject
        Dim oSubDoc As ReportDocument, oSubObjs As ReportObjects, oSubSec As Section, oSubObj As ReportObject, oTxt As TextObject
        ' Rows(0) needs at least one row in the Logo table of dsTek. The flag read here is used
        ' further down only to decide how the iimeart column is sized.
        sAvicIznosP = ObjVoStr(dsTek.Tables("Logo").Rows(0)("PrikPakuv"))
        oSecs = oRpt.ReportDefinition.Sections
        For Each oSec In oSecs
            ' A section height changes only for a positive value, so 0 keeps the designed height.
            ' The same rule holds for every Koordinati field below, where 0 means "not set".
            If oSec.Name = "MemoGore" AndAlso VisMemoGore > 0 Then oSec.Height = VisMemoGore
            If oSec.Name = "MemoDolu" AndAlso VisMemoDolu > 0 Then oSec.Height = VisMemoDolu

            ' MemoGore is the loop variable for every object in every section, not only for
            ' objects of the upper memo section.
            For Each MemoGore In oSec.ReportObjects
                ObjKind = MemoGore.Kind
                Select Case ObjKind
                    Case ReportObjectKind.BlobFieldObject
                        oImg = CType(MemoGore, BlobFieldObject)
                        ' Only the blob bound to the field named picture is treated as the logo.
                        ' The CType assumes its DataSource is a FieldDefinition.
                        If (CType(oImg.DataSource, FieldDefinition).Name().ToLower = "picture") Then
                            If KoordLogo.Visina > 0 Then MemoGore.Height = KoordLogo.Visina
                            If KoordLogo.Sirina > 0 Then MemoGore.Width = KoordLogo.Sirina
                            If KoordLogo.Levo > 0 Then MemoGore.Left = KoordLogo.Levo
                            If KoordLogo.Gore > 0 Then MemoGore.Top = KoordLogo.Gore
                        End If
                    Case ReportObjectKind.FieldObject
                        oImp = CType(MemoGore, FieldObject)
                        ' The company name is matched on its data-source name, while every later
                        ' branch matches the object's own name. Both names are lower-cased, so the
                        ' casing used in the design does not matter.
                        If oImp.DataSource.Name().ToLower = "imepret" Then
                            If Not IsNothing(FontImePret) Then oImp.ApplyFont(FontImePret)
                            ' LeftOff arrives as text. An empty string keeps the designed
                            ' position, and anything else is converted with ObjVoInt and used as
                            ' the left edge.
                            If Not LeftOff = "" Then MemoGore.Left = ObjVoInt(LeftOff)
                        ElseIf (MemoGore.Name().ToLower = "adresa" Or MemoGore.Name().ToLower = "smesto" Or MemoGore.Name().ToLower = "banka" Or _
                                MemoGore.Name().ToLower = "telefon" Or MemoGore.Name().ToLower = "smetka" Or MemoGore.Name().ToLower = "ddvbroj") Then
                            If Not IsNothing(FontNsl) Then oImp.ApplyFont(FontNsl)
                            If Not LeftOff = "" Then MemoGore.Left = ObjVoInt(LeftOff)
                            ' smesto is first placed at LeftOff like the other address lines and
                            ' then moved 4000 further right. With LeftOff "500" it ends at 4500;
                            ' with an empty LeftOff neither step runs.
                            If MemoGore.Name().ToLower = "smesto" Then
                                If Not LeftOff = "" Then MemoGore.Left = ObjVoInt(LeftOff) + 4000
                            End If
                        ElseIf MemoGore.Name().ToLower = "email" Then
                            If Not IsNothing(FontEMail) Then oImp.ApplyFont(FontEMail)
                            If Not LeftOff = "" Then MemoGore.Left = ObjVoInt(LeftOff)
                        ElseIf MemoGore.Name().ToLower = "dokomint" Then
                            If Not IsNothing(FontKomint) Then oImp.ApplyFont(FontKomint)
                            ' dokomint is the only customer field that is repositioned; dokomint1
                            ' gets the same font but keeps its designed place.
                            If KoordKomint.Gore > 0 Then MemoGore.Top = KoordKomint.Gore
                            If KoordKomint.Levo > 0 Then MemoGore.Left = KoordKomint.Levo
                            If KoordKomint.Sirina > 0 Then MemoGore.Width = KoordKomint.Sirina
                        ElseIf MemoGore.Name().ToLower = "dokomint1" Then
                            If Not IsNothing(FontKomint) Then oImp.ApplyFont(FontKomint)
                        ElseIf MemoGore.Name().ToLower = "dospeva" Or MemoGore.Name().ToLower = "patnik" Then
                            If Not IsNothing(FontDospeva) Then oImp.ApplyFont(FontDospeva)
                        ElseIf MemoGore.Name().ToLower = "slobtekst" Then
                            If Not IsNothing(FontSlTekst) Then oImp.ApplyFont(FontSlTekst)
                            ' Free text is moved and widened only by the positive parts of
                            ' KoordSlTekst; its height stays as designed.
                            If KoordSlTekst.Gore > 0 Then MemoGore.Top = KoordSlTekst.Gore
                            If KoordSlTekst.Levo > 0 Then MemoGore.Left = KoordSlTekst.Levo
                            If KoordSlTekst.Sirina > 0 Then MemoGore.Width = KoordSlTekst.Sirina
                        ElseIf MemoGore.Name().ToLower = "tekst2" Then
                            If Not IsNothing(FontDolu1) Then oImp.ApplyFont(FontDolu1)
                        ElseIf MemoGore.Name().ToLower = "tekst3" Then
                            If Not IsNothing(FontDolu2) Then oImp.ApplyFont(FontDolu2)
                        ElseIf MemoGore.Name().ToLower = "tekst4" Then
                            ' Each of the three footer texts has a fixed fallback column when no
                            ' positive Levo is given: 840, 4320 and 7920, which are 3480 and 3600
                            ' apart. Their Top stays as designed unless Gore is positive. doptekst
                            ' and tekst7 have no fallback column.
                            If KoordDolu4.Gore > 0 Then MemoGore.Top = KoordDolu4.Gore
                            If KoordDolu4.Levo > 0 Then
                                MemoGore.Left = KoordDolu4.Levo
                            Else
                                MemoGore.Left = 840
                            End If
                        ElseIf MemoGore.Name().ToLower = "tekst5" Then
                            If KoordDolu5.Gore > 0 Then MemoGore.Top = KoordDolu5.Gore
                            If KoordDolu5.Levo > 0 Then
                                MemoGore.Left = KoordDolu5.Levo
                            Else
                                MemoGore.Left = 4320
                            End If
                        ElseIf MemoGore.Name().ToLower = "tekst6" Then
                            If KoordDolu6.Gore > 0 Then MemoGore.Top = KoordDolu6.Gore
                            If KoordDolu6.Levo > 0 Then
                                MemoGore.Left = KoordDolu6.Levo
                            Else
                                MemoGore.Left = 7920
                            End If
                        ElseIf MemoGore.Name().ToLower = "doptekst" Then
                            If KoordDopTekst.Gore > 0 Then MemoGore.Top = KoordDopTekst.Gore
                            If KoordDopTekst.Levo > 0 Then MemoGore.Left = KoordDopTekst.Levo
                        ElseIf MemoGore.Name().ToLower = "tekst7" Then
                            If KoordDolu7.Gore > 0 Then MemoGore.Top = KoordDolu7.Gore
                            If KoordDolu7.Levo > 0 Then MemoGore.Left = KoordDolu7.Levo
                        ElseIf MemoGore.Name().ToLower = "swift" Then
                            ' swift follows the same LeftOff rule as the address lines but keeps
                            ' its designed font.
                            If Not LeftOff = "" Then MemoGore.Left = ObjVoInt(LeftOff)
                        ElseIf MemoGore.Name().ToLower = "iimeart" Then
                            ' Trace for iimeart. If the Logo flag is not "D" and PrikPodg is "D",
                            ' the width becomes 2100 and the left edge 1940. If the flag is not
                            ' "D" and PrikPodg is not "D", the width becomes 3720 only when
                            ' TekParam.DaliAvic is not "D". If the flag is "D", only the PrikPodg
                            ' "D" case applies, and otherwise nothing changes.
                            If sAvicIznosP <> "D" Then
                                If PrikPodg = "D" Then
                                    oImp.Width = 2100
                                    MemoGore.Left = 1940
                                Else
                                    If TekParam.DaliAvic <> "D" Then oImp.Width = 3720
                                End If
                            Else
                                If PrikPodg = "D" Then
                                    oImp.Width = 2100
                                    MemoGore.Left = 1940
                                End If
                            End If
                        ElseIf MemoGore.Name().ToLower = "isifart" Then
                            ' The article-code column narrows to 1725 only when PrikPodg is "D";
                            ' otherwise it keeps its designed width.
                            If PrikPodg = "D" Then
                                oImp.Width = 1725
                            End If
                        ElseIf MemoGore.Name().ToLower = "iedmera" Then
                        End If
                    Case ReportObjectKind.TextObject
                        oTxt = CType(MemoGore, TextObject)
                        If oTxt.Name().ToLower = "nedmera" Then
                        End If
                    Case ReportObjectKind.SubreportObject
                        oSubRep = CType(MemoGore, SubreportObject)
                        ' The fixed name FakturaFooter is used rather than the object's own
                        ' SubreportName, so every subreport object found in oRpt opens that same
                        ' footer.
                        oSubDoc = oSubRep.OpenSubreport("FakturaFooter")
                        For Each oSubSec In oSubDoc.ReportDefinition.Sections
                            oSubObjs = oSubSec.ReportObjects
                            For Each oSubObj In oSubObjs
                                ObjKind = oSubObj.Kind
                                ' Inside the footer only field objects named tekst4 to tekst7 are
                                ' moved, with the same fallbacks as in the main report. The
                                ' columns therefore line up whether these texts sit in the main
                                ' report or in the subreport.
                                If ObjKind = ReportObjectKind.FieldObject Then
                                    If oSubObj.Name().ToLower = "tekst4" Then
                                        If KoordDolu4.Gore > 0 Then oSubObj.Top = KoordDolu4.Gore
                                        If KoordDolu4.Levo > 0 Then
                                            oSubObj.Left = KoordDolu4.Levo
                                        Else
                                            oSubObj.Left = 840
                                        End If
                                    ElseIf oSubObj.Name().ToLower = "tekst5" Then
                                        If KoordDolu5.Gore > 0 Then oSubObj.Top = KoordDolu5.Gore
                                        If KoordDolu5.Levo > 0 Then
                                            oSubObj.Left = KoordDolu5.Levo
                                        Else
                                            oSubObj.Left = 4320
                                        End If
                                    ElseIf oSubObj.Name().ToLower = "tekst6" Then
                                        If KoordDolu6.Gore > 0 Then oSubObj.Top = KoordDolu6.Gore
                                        If KoordDolu6.Levo > 0 Then
                                            oSubObj.Left = KoordDolu6.Levo
                                        Else
                                            oSubObj.Left = 7920
                                        End If
                                    ElseIf oSubObj.Name().ToLower = "tekst7" Then
                                        If KoordDolu7.Gore > 0 Then oSubObj.Top = KoordDolu7.Gore
                                        If KoordDolu7.Levo > 0 Then oSubObj.Left = KoordDolu7.Levo
                                    End If
                                End If
                            Next
                        Next
                End Select
            Next
        Next
    End Sub

    ''' <summary>
    ''' Applies the article-name font to name fields of KojRep and of every subreport it contains.
    ''' Article names always get the font. Group and subgroup names get it only when KirLatGrPodg is
    ''' "L", and customer or supplier names only when KirLatKomint is "L". The font itself is chosen
    ''' once, before the walk, from FaktFont8, the special mask setting and KojJazik.
    ''' </summary>
    Private Sub FormatImeLatinica(ByVal KojRep As ReportDocument, ByVal KirLatGrPodg As String, ByVal KirLatKomint As String, ByVal KojJazik As String)
        Dim sProm As Integer, oImp As FieldObject, oSubRep As SubreportObject, oSubDoc As ReportDocument, ObjKind As ReportObjectKind
        Dim oSecs As Sections, oSec As Section, MemoGore As ReportObject, FontImeArt As Font, FontImeBr As String
        Dim FaktFont8 As String = TekParam.ZemiStr("FaktFont8").Trim

        ' The order of these steps matters. The default is 9 pt, and FaktFont8 "D" or "K" drops it
        ' to 8 pt. The Telnevex mask or language "HR" then replaces either choice with the Latin
        ' font at 9 pt.
        FontImeArt = New Font(TekProm.fontTekNum, 9, FontStyle.Regular)
        sProm = 0
        If FaktFont8 = "D" OrElse FaktFont8 = "K" Then
            FontImeArt = New Font(TekProm.fontTekNum, 8, FontStyle.Regular)
        End If

        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex OrElse KojJazik = "HR" Then
            FontImeArt = New Font(TekProm.fontTekLatYU, 9, FontStyle.Regular)
        End If

        oSecs = KojRep.ReportDefinition.Sections
        For Each oSec In oSecs
            For Each MemoGore In oSec.ReportObjects
                ObjKind = MemoGore.Kind
                Select Case ObjKind
                    Case ReportObjectKind.FieldObject
                        oImp = CType(MemoGore, FieldObject)
                        FontImeBr = oImp.DataSource.Name.ToLower
                        ' The width is saved before any font is applied and written back after
                        ' each ApplyFont. This way the field keeps the width it had before the
                        ' font change.
                        sProm = MemoGore.Width
                        ' Fields whose data source contains imeart get the font, except the exact
                        ' names ime_podg and ime_gr. Those group names are handled only under the
                        ' KirLatGrPodg rule below.
                        If CStr(oImp.DataSource.Name.ToLower) Like "*imeart*" AndAlso Not CStr(oImp.DataSource.Name.ToLower) = "ime_podg" AndAlso Not CStr(oImp.DataSource.Name.ToLower) = "ime_gr" Then
                            Call oImp.ApplyFont(FontImeArt)
                            MemoGore.Width = sProm
                        End If
                        FontImeBr = MemoGore.Name.ToLower
                        ' The same test runs on the object name, excluding exactly pimeart and
                        ' gimeart. A field that matches both tests simply receives the same font
                        ' twice.
                        If CStr(MemoGore.Name.ToLower) Like "*imeart*" AndAlso Not CStr(MemoGore.Name.ToLower) = "pimeart" AndAlso Not CStr(MemoGore.Name.ToLower) = "gimeart" Then
                            Call oImp.ApplyFont(FontImeArt)
                            MemoGore.Width = sProm
                        End If

                        ' With KirLatGrPodg "L", group and subgroup fields matched by data-source
                        ' name also get the article font.
                        If KirLatGrPodg = "L" Then
                            If CStr(oImp.DataSource.Name.ToLower) Like "*ime_gr*" OrElse CStr(oImp.DataSource.Name.ToLower) Like "*ime_podg*" Then
                                Call oImp.ApplyFont(FontImeArt)
                                MemoGore.Width = sProm
                            End If
                        End If

                        If KirLatGrPodg = "L" Then
                            ' The same group and subgroup rule is checked by object name, so
                            ' fields bound to other data sources are still caught.
                            If CStr(MemoGore.Name.ToLower) Like "*gimeart*" OrElse CStr(MemoGore.Name.ToLower) Like "*pimeart*" Then
                                Call oImp.ApplyFont(FontImeArt)
                                MemoGore.Width = sProm
                            End If
                        End If

                        ' With KirLatKomint "L", any field whose object name contains imekup,
                        ' imedob or imekom gets the article font as well.
                        If KirLatKomint = "L" Then
                            If CStr(MemoGore.Name.ToLower) Like "*imekup*" OrElse CStr(MemoGore.Name.ToLower) Like "*imedob*" OrElse CStr(MemoGore.Name.ToLower) Like "*imekom*" Then
                                Call oImp.ApplyFont(FontImeArt)
                                MemoGore.Width = sProm
                            End If
                        End If
                    Case ReportObjectKind.SubreportObject
                        oSubRep = CType(MemoGore, SubreportObject)
                        ' Each subreport is opened by its own name and processed with the same
                        ' arguments. Nested objects therefore follow exactly the same rules as the
                        ' outer report.
                        oSubDoc = oSubRep.OpenSubreport(oSubRep.SubreportName)
                        FormatImeLatinica(oSubDoc, KirLatGrPodg, KirLatKomint, KojJazik)
                End Select
            Next
        Next
    End Sub

    ''' <summary>
    ''' Shows the spacing or grid-line section when sProred or RepLinii is "D"; otherwise nothing is
    ''' touched.
    ''' </summary>
    Private Sub FormatProred()
        Dim oSec As Section, oSecs As Sections = oRpt.ReportDefinition.Sections
        If sProred = "D" OrElse RepLinii = "D" Then
            For Each oSec In oSecs
                ' Exit For stops at the first section named Prored or AltLinii, in section order.
                ' If a report has both, only the earlier one is unsuppressed.
                If oSec.Name() = "Prored" OrElse oSec.Name() = "AltLinii" Then
                    oSec.SectionFormat.EnableSuppress = False
                    Exit For
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Places the footer texts tekst4 to tekst7 of oRpt using the same fallback columns as
    ''' FormatFaktLogo. It changes no fonts and does not enter subreports, so footers kept inside a
    ''' subreport are left as designed.
    ''' </summary>
    Sub FormatKalkLogo(ByVal KoordDolu4 As Koordinati, ByVal KoordDolu5 As Koordinati, _
                       ByVal KoordDolu6 As Koordinati, ByVal KoordDolu7 As Koordinati)
        Dim MemoGore As ReportObject, oSec As Section, oSecs As Sections, ObjKind As ReportObjectKind
        oSecs = oRpt.ReportDefinition.Sections
        For Each oSec In oSecs
            For Each MemoGore In oSec.ReportObjects
                ObjKind = MemoGore.Kind
                Select Case ObjKind
                    Case ReportObjectKind.FieldObject
                        If MemoGore.Name().ToLower = "tekst4" Then
                            ' A positive Gore moves the text down, and a non-positive Levo falls
                            ' back to column 840, for example KoordDolu4 with Gore 0 and Levo 0
                            ' keeps the designed Top and sets Left to 840.
                            If KoordDolu4.Gore > 0 Then MemoGore.Top = KoordDolu4.Gore
                            If KoordDolu4.Levo > 0 Then
                                MemoGore.Left = KoordDolu4.Levo
                            Else
                                MemoGore.Left = 840
                            End If
                        ElseIf MemoGore.Name().ToLower = "tekst5" Then
                            If KoordDolu5.Gore > 0 Then MemoGore.Top = KoordDolu5.Gore
                            If KoordDolu5.Levo > 0 Then
                                MemoGore.Left = KoordDolu5.Levo
                            Else
                                MemoGore.Left = 4320
                            End If
                        ElseIf MemoGore.Name().ToLower = "tekst6" Then
                            If KoordDolu6.Gore > 0 Then MemoGore.Top = KoordDolu6.Gore
                            If KoordDolu6.Levo > 0 Then
                                MemoGore.Left = KoordDolu6.Levo
                            Else
                                MemoGore.Left = 7920
                            End If
                        ElseIf MemoGore.Name().ToLower = "tekst7" Then
                            ' tekst7 has no fallback column and moves only by its positive
                            ' coordinates.
                            If KoordDolu7.Gore > 0 Then MemoGore.Top = KoordDolu7.Gore
                            If KoordDolu7.Levo > 0 Then MemoGore.Left = KoordDolu7.Levo
                        End If
                End Select
            Next
        Next
    End Sub

End Class
