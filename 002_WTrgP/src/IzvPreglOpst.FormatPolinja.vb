' Adjusts the layout and content of the Crystal Reports document held in oRpt. It moves and
' resizes the picture blob field and the name and address fields, restyles fields and text objects
' from a lookup, rewrites the page-number and print-date formulas, and hides value fields. Each
' method walks ReportDefinition.Sections and each section's ReportObjects, switching on the object
' Kind. Objects are matched by object name or by the formula name of their data source, mostly
' after lowercasing. NajdiFont fills the shared Align and crTekFont, which FormatPolinjaReport
' reads right after each call. A coordinate of zero or less keeps the position or size set in the
' report design.
Partial Public Class IzvPreglOpst
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Repositions the picture blob and the imepret, adresa and email fields in every section in a
    ''' single pass, taking the logo box from KoordLogo and the text block from KoordKomint.
    ''' </summary>
    Public Sub FormatOpomenaLogo(ByVal KoordKomint As Koordinati, ByVal KoordLogo As Koordinati)

        ' The whole pass runs only when KoordKomint has a positive Gore or Levo. With both at
        ' zero, even a filled KoordLogo is ignored here, whereas FormatSlika applies KoordLogo
        ' unconditionally.
        If KoordKomint.Gore > 0 OrElse KoordKomint.Levo > 0 Then

            Dim MySections As CrystalDecisions.CrystalReports.Engine.Sections = oRpt.ReportDefinition.Sections
            Dim mySection As CrystalDecisions.CrystalReports.Engine.Section
            Dim MyObjects As CrystalDecisions.CrystalReports.Engine.ReportObjects
            Dim MyObject As CrystalDecisions.CrystalReports.Engine.ReportObject
            Dim myBlobFieldObject As CrystalDecisions.CrystalReports.Engine.BlobFieldObject
            Dim myFieldObject As CrystalDecisions.CrystalReports.Engine.FieldObject

            For Each mySection In MySections
                ' Gain access to the report objects within each section of the report.
                MyObjects = mySection.ReportObjects

                ' Loop through all the report objects and, if appropriate, change their position.
                For Each MyObject In MyObjects

                    ' Change the format of certain types of objects. In these cases,
                    '   field objects.
                    Select Case MyObject.Kind

                        Case CrystalDecisions.Shared.ReportObjectKind.BlobFieldObject

                            myBlobFieldObject = CType(MyObject, _
                                    CrystalDecisions.CrystalReports.Engine.BlobFieldObject)
                            ' The data source name is lowercased, so "Picture" or "PICTURE" also
                            ' match. Each property is set only when its coordinate is positive.
                            ' For example, Levo 500 with Sirina 0 moves the logo to Left 500 and
                            ' keeps its designed width.
                            If myBlobFieldObject.DataSource.Name.ToLower = "picture" Then
                                If KoordLogo.Visina > 0 Then
                                    myBlobFieldObject.Height = KoordLogo.Visina
                                End If

                                If KoordLogo.Sirina > 0 Then
                                    myBlobFieldObject.Width = KoordLogo.Sirina
                                End If

                                If KoordLogo.Levo > 0 Then
                                    myBlobFieldObject.Left = KoordLogo.Levo
                                End If

                                If KoordLogo.Gore > 0 Then
                                    myBlobFieldObject.Top = KoordLogo.Gore
                                End If
                            End If

                        Case CrystalDecisions.Shared.ReportObjectKind.FieldObject
                            myFieldObject = CType(MyObject, CrystalDecisions.CrystalReports.Engine.FieldObject)
                            ' Text fields are matched by the report object's own name, not by
                            ' their data source. imepret takes Top, Left and Width directly from
                            ' KoordKomint.
                            If MyObject.Name.ToLower = "imepret" Then
                                If KoordKomint.Gore > 0 Then
                                    myFieldObject.Top = KoordKomint.Gore
                                End If

                                If KoordKomint.Levo > 0 Then
                                    myFieldObject.Left = KoordKomint.Levo
                                End If

                                If KoordKomint.Sirina > 0 Then
                                    myFieldObject.Width = KoordKomint.Sirina
                                End If

                            ElseIf MyObject.Name.ToLower = "adresa" Then
                                If KoordKomint.Gore > 0 Then
                                    ' Crystal positions are in twips, so adresa is kept a fixed
                                    ' 240 twips below imepret. For example, Gore 1000 puts imepret
                                    ' at Top 1000 and adresa at Top 1240, which preserves the line
                                    ' spacing.
                                    myFieldObject.Top = KoordKomint.Gore + 240
                                End If

                                If KoordKomint.Levo > 0 Then
                                    myFieldObject.Left = KoordKomint.Levo
                                End If

                                If KoordKomint.Sirina > 0 Then
                                    myFieldObject.Width = KoordKomint.Sirina
                                End If
                            ElseIf MyObject.Name.ToLower = "email" Then
                                ' email only follows horizontally. Its Top stays as designed, so a
                                ' new Gore moves imepret and adresa but not email.
                                If KoordKomint.Levo > 0 Then
                                    myFieldObject.Left = KoordKomint.Levo
                                End If

                                If KoordKomint.Sirina > 0 Then
                                    myFieldObject.Width = KoordKomint.Sirina
                                End If
                            ElseIf MyObject.Name.ToLower = "smesto" Then
                            ElseIf MyObject.Name.ToLower = "opis2" Then
                            ElseIf MyObject.Name.ToLower = "komint" Then
                            End If 'myfieldobject.name
                        Case Else
                            ' Leave other report objects alone
                    End Select
                Next MyObject
            Next
        End If 'komint
    End Sub

#Region "PrintUserDatumVreme"
    ''' <summary>
    ''' Puts the user name under the page number by rewriting the BrStr formula, and shifts that
    ''' field and date fields to a fixed left position.
    ''' </summary>
    Private Sub PrikUser(ByVal KojRep As CrystalDecisions.CrystalReports.Engine.ReportDocument)
        ' Reports whose lowercased name contains any of these fragments are left completely
        ' unchanged.
        If sImeRep.ToLower Like "*crfak*" Or sImeRep.ToLower Like "*crnar*" Or sImeRep.ToLower Like "*crkal*" Or _
                sImeRep.ToLower Like "*crpli*" Or sImeRep.ToLower Like "*crplt*" Or sImeRep.ToLower Like "*crdevfak*" Or sImeRep.ToLower Like "*crdevkal*" Or _
            sImeRep.ToLower Like "*crpli*" Or sImeRep.ToLower Like "*crplt*" OrElse _
            sImeRep.ToLower Like "*crisp*" OrElse sImeRep.ToLower Like "*crpriem*" Then
            'ova ne se sporeduva , tuku legla n prvata i 4-tata copij  nu
        Else
            ' For crpreglnal and crprnal reports, a UserNal_Prik of "N" turns the user line off.
            ' Any other value falls through to the rewrite below.
            If (sImeRep.ToLower Like "*crpreglnal*" Or sImeRep.ToLower Like "*crprnal*") AndAlso TekParam.UserNal_Prik = "N" Then
            Else
                Dim MySections As CrystalDecisions.CrystalReports.Engine.Sections = oRpt.ReportDefinition.Sections
                Dim mySection As CrystalDecisions.CrystalReports.Engine.Section
                Dim MyObjects As CrystalDecisions.CrystalReports.Engine.ReportObjects
                Dim MyObject As CrystalDecisions.CrystalReports.Engine.ReportObject
                Dim myFieldObject As CrystalDecisions.CrystalReports.Engine.FieldObject
                For Each mySection In MySections

                    ' Only the section named exactly "Section2" is searched, and the name compare
                    ' is case-sensitive.
                    If mySection.Name = "Section2" Then
                        ' Gain access to the report objects within each section of the report.
                        MyObjects = mySection.ReportObjects

                        ' Loop through all the report objects and, if appropriate, change them.
                        For Each MyObject In MyObjects

                            ' Change the format of certain types of objects. In these cases,
                            '   field objects are changed.
                            Select Case MyObject.Kind
                                Case CrystalDecisions.Shared.ReportObjectKind.FieldObject
                                    myFieldObject = CType(MyObject, CrystalDecisions.CrystalReports.Engine.FieldObject)
                                    ' The formula text below shows Crystal's PageNofM with the
                                    ' words replaced, then a carriage return and the user name.
                                    ' For example, "Page 2 of 5" becomes "Strana 2 od 5", followed
                                    ' by ImeNaUserot on the next line.
                                    If myFieldObject.DataSource.FormulaName.ToLower Like "*brstr*" Then
                                        With oRpt.DataDefinition
                                            With .FormulaFields
                                                ' The formula is changed in the report's
                                                ' DataDefinition, so every object that uses BrStr
                                                ' shows the new text, not just this field.
                                                With .Item("BrStr")
                                                    .Text &= ""
                                                    .Text = "Replace(Replace(PageNofM,'Page' ,'Strana'),'of', 'od')+Chr(13)+'" & ImeNaUserot & "'"
                                                End With
                                                ' 9300 twips from the section's left edge. The
                                                ' strdat branch below uses the same value, so both
                                                ' fields line up.
                                                myFieldObject.Left = 9300
                                            End With
                                        End With
                                        ' The scan stops at the first brstr field. A strdat field
                                        ' that comes after it in the section's object order is not
                                        ' moved.
                                        Exit Sub
                                    ElseIf myFieldObject.DataSource.FormulaName.ToLower Like "*strdat*" Then
                                        myFieldObject.Left = 9300
                                    End If
                            End Select
                        Next MyObject
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the StrDatum formula to the print date and time, or clears it for crpreglnal and
    ''' crprnal reports when their date option is off.
    ''' </summary>
    Private Sub PrikVreme(ByVal KojRep As CrystalDecisions.CrystalReports.Engine.ReportDocument)
        If sImeRep.ToLower Like "*crfak*" Or sImeRep.ToLower Like "*crnar*" Or sImeRep.ToLower Like "*crkal*" Or _
                sImeRep.ToLower Like "*crpli*" Or sImeRep.ToLower Like "*crplt*" Or sImeRep.ToLower Like "*crdevfak*" Or sImeRep.ToLower Like "*crdevkal*" Or _
            sImeRep.ToLower Like "*crpli*" Or sImeRep.ToLower Like "*crplt*" OrElse _
            sImeRep.ToLower Like "*crisp*" OrElse sImeRep.ToLower Like "*crpriem*" Then
            'ova ne se sporeduva , tuku legla n prvata i 4-tata copij  nu
        Else
            Dim MySections As CrystalDecisions.CrystalReports.Engine.Sections = oRpt.ReportDefinition.Sections
            Dim mySection As CrystalDecisions.CrystalReports.Engine.Section
            Dim MyObjects As CrystalDecisions.CrystalReports.Engine.ReportObjects
            Dim MyObject As CrystalDecisions.CrystalReports.Engine.ReportObject
            Dim myFieldObject As CrystalDecisions.CrystalReports.Engine.FieldObject

            If sImeRep.ToLower Like "*crpreglnal*" OrElse sImeRep.ToLower Like "*crprnal*" Then
                ' A DatNal_Prik of "N" empties StrDatum, so fields using it print nothing.
                If TekParam.DatNal_Prik = "N" Then

                    For Each mySection In MySections
                        If mySection.Name = "Section2" Then
                            ' Gain access to the report objects within each section of the report.
                            MyObjects = mySection.ReportObjects
                            ' Loop through all the report objects and, if appropriate, change them.
                            For Each MyObject In MyObjects
                                ' Change the format of certain types of objects. In these cases,
                                '   field objects are changed.
                                Select Case MyObject.Kind
                                    Case CrystalDecisions.Shared.ReportObjectKind.FieldObject
                                        myFieldObject = CType(MyObject, _
                                                CrystalDecisions.CrystalReports.Engine.FieldObject)
                                        If myFieldObject.DataSource.FormulaName.ToLower Like "*strdat*" Then
                                            With oRpt.DataDefinition
                                                With .FormulaFields
                                                    With .Item("StrDatum")
                                                        .Text = ""
                                                    End With
                                                End With
                                            End With
                                            ' Stops at the first strdat field, since StrDatum is
                                            ' report-wide and one change covers all its uses.
                                            Exit Sub
                                        End If
                                End Select
                            Next MyObject
                        End If
                    Next
                    ' Exits whether or not a strdat field was found, so these reports never reach
                    ' the date formula below.
                    Exit Sub

                End If
            End If
            For Each mySection In MySections
                If mySection.Name = "Section2" Then
                    ' Gain access to the report objects within each section of the report.
                    MyObjects = mySection.ReportObjects
                    ' Loop through all the report objects and, if appropriate, change them.
                    For Each MyObject In MyObjects
                        ' Change the format of certain types of objects. In these cases,
                        '   field objects are changed.
                        Select Case MyObject.Kind

                            Case CrystalDecisions.Shared.ReportObjectKind.FieldObject
                                myFieldObject = CType(MyObject, _
                                        CrystalDecisions.CrystalReports.Engine.FieldObject)
                                ' The formula prints two-digit day and month, a four-digit year,
                                ' then a space and the 24-hour time with minutes. These come from
                                ' Crystal's PrintDate and PrintTime when the report is printed.
                                If myFieldObject.DataSource.FormulaName.ToLower Like "*strdat*" Then
                                    With oRpt.DataDefinition
                                        With .FormulaFields
                                            With .Item("StrDatum")
                                                .Text &= ""
                                                .Text = "ToText(PrintDate,'dd.MM.yyyy')&' '&ToText(PrintTime,'HH:mm')"
                                            End With
                                        End With
                                    End With
                                    Exit Sub
                                End If
                        End Select
                    Next MyObject
                End If
            Next
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Restyles field and text objects whose names are listed in MoiPolinja, recursing into
    ''' subreports with the same lookup. Nesting depth is limited only by how deeply the subreports
    ''' themselves nest.
    ''' </summary>
    Private Sub FormatPolinjaReport(ByVal crSections As CrystalDecisions.CrystalReports.Engine.Sections, ByVal MoiPolinja As IzvIfc)
        Dim crSection As CrystalDecisions.CrystalReports.Engine.Section
        Dim crReportObjects As CrystalDecisions.CrystalReports.Engine.ReportObjects
        Dim crReportObject As CrystalDecisions.CrystalReports.Engine.ReportObject
        Dim crSubreportObject As CrystalDecisions.CrystalReports.Engine.SubreportObject
        Dim crCrossTabObject As CrystalDecisions.CrystalReports.Engine.CrossTabObject
        Dim crChartObject As CrystalDecisions.CrystalReports.Engine.ChartObject
        Dim crFieldObject As CrystalDecisions.CrystalReports.Engine.FieldObject
        Dim crTextObject As CrystalDecisions.CrystalReports.Engine.TextObject
        Dim TekPole As IzvIfc.PolinjaReport
        Dim subReportDoc As CrystalDecisions.CrystalReports.Engine.ReportDocument

        '   Get the Sections Collection from the Crystal Reports Document.
        For Each crSection In crSections

            '   Get the ReportObjects Collection from the Crystal Reports Document.
            crReportObjects = crSection.ReportObjects

            '   Loop thru each object in the collection and get it's properties.
            For Each crReportObject In crReportObjects

                '    Retrieve the object kind, this is determined by the type of object.
                '    CType() is used to cast the object kind to the type of the object.
                Select Case crReportObject.Kind
                    Case CrystalDecisions.Shared.ReportObjectKind.FieldObject
                        crFieldObject = CType(crReportObject, CrystalDecisions.CrystalReports.Engine.FieldObject)
                        ' The lookup uses the report object's name. When it returns True, TekPole
                        ' as left by the call drives the font, alignment and, for text objects,
                        ' the caption.
                        If MoiPolinja.NajdiPoleReportIma(crReportObject.Name.ToString, TekPole) Then
                            ' NajdiFont must run before ApplyFont because it sets crTekFont and
                            ' Align. If TekPole.Font is empty, both keep the values from the
                            ' previous styled object or earlier call.
                            NajdiFont(TekPole)
                            crFieldObject.ApplyFont(crTekFont)
                            crReportObject.ObjectFormat.HorizontalAlignment = Align
                        End If

                    Case CrystalDecisions.Shared.ReportObjectKind.TextObject
                        crTextObject = CType(crReportObject, CrystalDecisions.CrystalReports.Engine.TextObject)
                        If MoiPolinja.NajdiPoleReportIma(crReportObject.Name.ToString, TekPole) Then
                            ' Text objects also take their caption from TekPole.Tekst before the
                            ' font is applied.
                            crTextObject.Text = TekPole.Tekst
                            NajdiFont(TekPole)
                            crTextObject.ApplyFont(crTekFont)
                            crReportObject.ObjectFormat.HorizontalAlignment = Align
                        End If

                    ' Each subreport is opened by name and its sections go through the same
                    ' method, so its objects get the same name-based styling.
                    Case CrystalDecisions.Shared.ReportObjectKind.SubreportObject
                        crSubreportObject = CType(crReportObject, CrystalDecisions.CrystalReports.Engine.SubreportObject)
                        '   Open the subreport.
                        subReportDoc = crSubreportObject.OpenSubreport(crSubreportObject.SubreportName)

                        ' *** Recursively call this function for the subreport.
                        FormatPolinjaReport(subReportDoc.ReportDefinition.Sections, MoiPolinja)


                    Case CrystalDecisions.Shared.ReportObjectKind.CrossTabObject
                        crCrossTabObject = CType(crReportObject, CrystalDecisions.CrystalReports.Engine.CrossTabObject)
                    Case CrystalDecisions.Shared.ReportObjectKind.ChartObject
                        crChartObject = CType(crReportObject, CrystalDecisions.CrystalReports.Engine.ChartObject)
                    Case Else
                        ' Leave other report objects alone
                End Select
            Next
        Next
    End Sub


    ''' <summary>
    ''' Applies KoordLogo to the "picture" blob field in every section, using the same positive-only
    ''' rule as FormatOpomenaLogo but without requiring client coordinates.
    ''' </summary>
    Public Sub FormatSlika(ByVal KoordLogo As Koordinati)

        Dim MySections As CrystalDecisions.CrystalReports.Engine.Sections = oRpt.ReportDefinition.Sections
        Dim mySection As CrystalDecisions.CrystalReports.Engine.Section
        Dim MyObjects As CrystalDecisions.CrystalReports.Engine.ReportObjects
        Dim MyObject As CrystalDecisions.CrystalReports.Engine.ReportObject
        Dim myBlobFieldObject As CrystalDecisions.CrystalReports.Engine.BlobFieldObject

        For Each mySection In MySections
            ' Gain access to the report objects within each section of the report.
            MyObjects = mySection.ReportObjects

            ' Loop through all the report objects and, if appropriate, change their position.
            For Each MyObject In MyObjects

                ' Change the format of certain types of objects. In these cases,
                '   blob field objects.
                Select Case MyObject.Kind

                    Case CrystalDecisions.Shared.ReportObjectKind.BlobFieldObject

                        myBlobFieldObject = CType(MyObject, _
                                CrystalDecisions.CrystalReports.Engine.BlobFieldObject)
                        If myBlobFieldObject.DataSource.Name.ToLower = "picture" Then
                            If KoordLogo.Visina > 0 Then
                                myBlobFieldObject.Height = KoordLogo.Visina
                            End If

                            If KoordLogo.Sirina > 0 Then
                                myBlobFieldObject.Width = KoordLogo.Sirina
                            End If
                            If KoordLogo.Levo > 0 Then
                                myBlobFieldObject.Left = KoordLogo.Levo
                            End If

                            If KoordLogo.Gore > 0 Then
                                myBlobFieldObject.Top = KoordLogo.Gore
                            End If
                        End If

                    Case Else
                        ' Leave other report objects alone
                End Select
            Next MyObject
        Next

    End Sub
    ''' <summary>
    ''' Alignment chosen by the latest NajdiFont call, and read by FormatPolinjaReport right after
    ''' that call.
    ''' </summary>
    Dim Align As CrystalDecisions.Shared.Alignment

    ''' <summary>
    ''' Turns TekPole.Font into crTekFont and Align. It does nothing, and leaves both unchanged,
    ''' when the string is empty.
    ''' </summary>
    Private Sub NajdiFont(ByVal TekPole As IzvIfc.PolinjaReport)
        Dim sFont As String
        Dim Temp(10) As String
        Dim TekStil As System.Drawing.FontStyle
        If TekPole.Font <> "" Then
            sFont = TekPole.Font
            ' The string is expected as name,size,style,align. Parts 0 to 3 are all read, so a
            ' non-empty string with fewer than four comma-separated parts fails on indexing.
            Temp = Split(sFont, ",")
            If Temp(2) = "B" Then
                TekStil = System.Drawing.FontStyle.Bold
            ElseIf Temp(2) = "I" Then
                TekStil = FontStyle.Italic
            ElseIf Temp(2) = "U" Then
                TekStil = FontStyle.Underline
            Else
                TekStil = FontStyle.Regular
            End If
            ' R gives right alignment and L gives left. Any other value, including an empty fourth
            ' part, centres the object.
            If Temp(3) = "R" Then
                Align = CrystalDecisions.Shared.Alignment.RightAlign
            ElseIf Temp(3) = "L" Then
                Align = CrystalDecisions.Shared.Alignment.LeftAlign
            Else
                Align = CrystalDecisions.Shared.Alignment.HorizontalCenterAlign
            End If
            ' For example, "Arial,10,B,R" gives bold 10-point Arial, right-aligned. The size part
            ' must convert with Convert.ToSingle.
            crTekFont = New System.Drawing.Font(Temp(0), Convert.ToSingle(Temp(1)), TekStil)
        End If
    End Sub
    ''' <summary>
    ''' Hides every field whose data source formula name contains a value-related fragment, in the
    ''' main report and in its first-level subreports.
    ''' </summary>
    Private Sub PrikaziVredn()
        Dim MySections As CrystalDecisions.CrystalReports.Engine.Sections = oRpt.ReportDefinition.Sections
        Dim mySection As CrystalDecisions.CrystalReports.Engine.Section
        Dim MyObjects As CrystalDecisions.CrystalReports.Engine.ReportObjects
        Dim MyObject As CrystalDecisions.CrystalReports.Engine.ReportObject
        Dim myFieldObject As CrystalDecisions.CrystalReports.Engine.FieldObject
        Dim mySubreportObject As CrystalDecisions.CrystalReports.Engine.SubreportObject
        Dim mySubReportDoc As CrystalDecisions.CrystalReports.Engine.ReportDocument

        For Each mySection In MySections
            ' Gain access to the report objects within each section of the report.
            MyObjects = mySection.ReportObjects
            ' Loop through all the report objects and, if appropriate, hide value fields.
            For Each MyObject In MyObjects
                ' Change the format of certain types of objects. In these cases,
                '   field objects are changed.
                Select Case MyObject.Kind
                    Case CrystalDecisions.Shared.ReportObjectKind.FieldObject
                        myFieldObject = CType(MyObject, _
                                CrystalDecisions.CrystalReports.Engine.FieldObject)
                        ' VB Like treats * as any text and _ as a literal underscore, so "*vr_*"
                        ' needs "vr_" itself. Matching is on the lowercased name and anywhere in
                        ' it, so any name containing "cen" is caught.
                        If myFieldObject.DataSource.FormulaName.ToLower Like "*vred*" Or
                            myFieldObject.DataSource.FormulaName.ToLower Like "*cen*" OrElse
                            myFieldObject.DataSource.FormulaName.ToLower Like "*razl*" OrElse
                            myFieldObject.DataSource.FormulaName.ToLower Like "*vr_*" OrElse
                            myFieldObject.DataSource.FormulaName.ToLower Like "*vrnab*" OrElse
                            myFieldObject.DataSource.FormulaName.ToLower Like "*vrprod*" OrElse
                            myFieldObject.DataSource.FormulaName.ToLower Like "*vk_*" Then
                            ' Suppression hides the object on output. The field itself stays in
                            ' the report.
                            myFieldObject.ObjectFormat.EnableSuppress = True
                        End If
                    ' Cross-tab objects are passed over without changes.
                    Case CrystalDecisions.Shared.ReportObjectKind.CrossTabObject
                    Case CrystalDecisions.Shared.ReportObjectKind.SubreportObject
                        mySubreportObject = CType(MyObject, _
                                CrystalDecisions.CrystalReports.Engine.SubreportObject)
                        ' Only objects directly in this subreport's sections are checked. A
                        ' subreport nested inside it is not opened here, unlike in
                        ' FormatPolinjaReport.
                        mySubReportDoc = mySubreportObject.OpenSubreport(mySubreportObject.SubreportName)
                        ' Value fields inside the subreport are hidden by the same name rules.
                        For Each subSection As CrystalDecisions.CrystalReports.Engine.Section In mySubReportDoc.ReportDefinition.Sections
                            For Each subObject As CrystalDecisions.CrystalReports.Engine.ReportObject In subSection.ReportObjects
                                If subObject.Kind = CrystalDecisions.Shared.ReportObjectKind.FieldObject Then
                                    myFieldObject = CType(subObject, _
                                            CrystalDecisions.CrystalReports.Engine.FieldObject)
                                    If myFieldObject.DataSource.FormulaName.ToLower Like "*vred*" Or
                                        myFieldObject.DataSource.FormulaName.ToLower Like "*cen*" OrElse
                                        myFieldObject.DataSource.FormulaName.ToLower Like "*razl*" OrElse
                                        myFieldObject.DataSource.FormulaName.ToLower Like "*vr_*" OrElse
                                        myFieldObject.DataSource.FormulaName.ToLower Like "*vrnab*" OrElse
                                        myFieldObject.DataSource.FormulaName.ToLower Like "*vrprod*" OrElse
                                        myFieldObject.DataSource.FormulaName.ToLower Like "*vk_*" Then
                                        myFieldObject.ObjectFormat.EnableSuppress = True
                                    End If
                                End If
                            Next
                        Next
                End Select
            Next MyObject
        Next
    End Sub

    Private Sub IzvPreglOpst_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' KeyPreview makes the form receive keyboard events before the focused control does.
        Me.KeyPreview = True
    End Sub

End Class
