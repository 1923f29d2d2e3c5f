' Configures a loaded Crystal Reports document, oRpt, before it is shown, printed or exported, and
' reacts to what the user does with the grid data in gTabelata. Each public setter acts only when
' sOutput is "E", "P" or "XLS", and then pushes values into named report parameters through the
' shared pvCollection, rewrites formula-field text, or switches the first sort field. The report
' must therefore already be loaded and must contain every parameter, formula and field name a
' setter uses. SprovediOdNestoStoIzbra and CistoSprovediPotvrda branch on the lowercased
' stored-procedure name sImeStProc. The first opens a follow-on view for a picked row; the second
' turns the D/N choices typed into the grid into group-membership inserts and deletes, run as
' stored procedures over the connection cn.
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Printing
Imports CrystalDecisions.Windows.Forms
Imports System.Data.SqlClient

Partial Public Class IzvPreglMatic

    ''' <summary>
    ''' Hands all five arguments unchanged to the base constructor and adds no state of its own, so
    ''' report name, procedure name, title, comment and author are all held by the base.
    ''' </summary>
    Public Sub New(ByVal ImeReport As String, ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String)
        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor)

    End Sub

    ''' <summary>
    ''' Called with the zero-based index of the picked grid row. It chooses a follow-on action from
    ''' the report's stored-procedure name, not from the column that was clicked. The name is
    ''' lowercased and trimmed first, so the match ignores case and surrounding spaces. Only the
    ''' user-list procedure must match exactly. The article and partner procedures match by prefix,
    ''' so any name beginning with "sp_katart_pregled" takes the article branch. PronajdenNeshto
    ''' ends True only when an action was started.
    ''' </summary>
    Protected Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)
        Dim sImeStProc, sImepole As String
        ' The local has the same name as the field, so Me. is needed to read the field; every
        ' later use of sImeStProc here reads the normalized local copy.
        sImeStProc = Me.sImeStProc.ToLower.Trim
        sImepole = ImeNaPoleto.ToLower.Trim
        Dim PronajdenNeshto As Boolean = False
        ' Any failure, such as a column this report lacks or a row index out of range, is shown
        ' to the user and ends the pick without the "nothing to open" message.
        Try
            If sImeStProc = "sp_pregledkorisnici" Then
                ' The user code is taken as read, neither trimmed nor checked for blank, so this
                ' branch always counts as found once the column can be read.
                Dim ime As String = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Kor"))
                PronajdenNeshto = True
                ' Today's date is passed as both date arguments, so the opened view covers the
                ' current day only.
                IzvEdnost.PreglKartKredit("G", "", ime, 0, Date.Today, Date.Today, True, "X")
            ElseIf sImeStProc.StartsWith("sp_katart_pregled") Then
                ' The code is trimmed before the blank test, so a value made only of spaces is
                ' treated as empty and falls through to the "nothing to open" message.
                Dim ime As String = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Art")).Trim
                If ime = "" Then
                Else
                    ' The target key is the prefix plus the code, e.g. article code "A17" gives
                    ' "DirArt" & "A17" = "DirArtA17"; the form itself is passed as the last
                    ' argument.
                    MeniAktSite.MeniAkt("a-katart", "DirArt" & ime, "", Nothing, Me)
                    PronajdenNeshto = True
                End If


            ElseIf sImeStProc.StartsWith("sp_pregledkomint") Then
                Dim ime As String = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Kup")).Trim
                If ime = "" Then
                Else
                    ' Same pattern as the article branch, with the "DirKom" prefix and the
                    ' "a-komint" menu key.
                    MeniAktSite.MeniAkt("a-komint", "DirKom" & ime, "", Nothing, Me)
                    PronajdenNeshto = True
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try
        
        ' Also reached when the procedure name matches none of the branches, so any other report
        ' shows the same message on a pick.
        If PronajdenNeshto = False Then
            Msg.Por("NemaNarIzv")
        End If
    End Sub

    ''' <summary>
    ''' Builds a report whose columns are chosen at run time. CelString is a comma-separated list of
    ''' fixed-width entries: characters 1–30 hold a result-set column name and characters 31–60 a
    ''' caption. The report's formula fields are used by position. The first BrTxt hold captions,
    ''' the next BrDB hold field references, and a formula named "GroupBy" holds the grouping field.
    ''' PocSo goes into the parameter of the same name, and Podred chooses the first sort field.
    ''' </summary>
    Overloads Sub Pregled(ByVal CelString As String, ByVal sImeproc As String, ByVal BrTxt As Integer, ByVal BrDB As Integer, ByVal sGroupBy As String, ByVal Podred As String, ByVal PocSo As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            'promeni sql upit za ovoj parametar
            Dim pv1 As New ParameterDiscreteValue
            pv1.Value = PocSo
            ' pvCollection is shared by every setter in this class. Clearing it before each Add
            ' makes the parameter receive exactly this one discrete value. Without the Clear,
            ' values left over from the previous parameter would be applied as well.
            pvCollection.Clear()
            pvCollection.Add(pv1)
            oRpt.DataDefinition.ParameterFields("PocSo").ApplyCurrentValues(pvCollection)


            Dim FormFields As FormulaFieldDefinitions = oRpt.DataDefinition.FormulaFields
            ' Dim x(BrTxt) gives BrTxt+1 slots (0..BrTxt). The loop stops at UBound-1, so exactly
            ' BrTxt slots are filled, from formula fields 0..BrTxt-1. The extra last slot stays
            ' Nothing.
            Dim DodTxtFR(BrTxt) As FormulaFieldDefinition
            Dim i, j As Integer
            For i = 0 To UBound(DodTxtFR) - 1
                DodTxtFR(i) = FormFields.Item(i)
            Next
            Dim DodDBFF(BrDB) As FormulaFieldDefinition
            For i = 0 To UBound(DodDBFF) - 1
                ' The field-reference formulas follow the caption formulas, e.g. BrTxt = 3 and
                ' BrDB = 4 take formula fields 3, 4, 5 and 6.
                DodDBFF(i) = FormFields.Item(i + BrTxt)
            Next

            Dim DodGrpFRDB As FormulaFieldDefinition
            If sGroupBy.Trim <> "" Then
                ' Fetched only when a grouping column is given. Otherwise the variable stays
                ' Nothing, and it is read again only under the same condition further down.
                DodGrpFRDB = FormFields.Item("GroupBy")
            End If

            Dim delovi(BrDB) As String
            j = 0
            ' Split replaces the array sized above, so its length is the number of commas plus
            ' one. The loop below reads indexes 0..BrDB-1, so CelString must have at least BrDB
            ' parts or an index error is raised.
            delovi = Split(CelString, ",")
            For i = 0 To UBound(DodDBFF) - 1
                ' Blank entries are skipped, and j advances only for filled ones, so columns close
                ' up to the left. For example "A,,B" with BrDB = 3 puts A in slot 0 and B in slot
                ' 1, and slot 2 keeps the text it had in the report design.
                If delovi(i).Trim <> "" Then
                    ' Captions exist only for the first BrTxt filled columns. When BrDB is larger,
                    ' the later columns get a field reference but keep their designed caption
                    ' text.
                    If j < BrTxt Then
                        ' Mid(...,31,30) takes characters 31–60. The double quotes turn the
                        ' trimmed caption into a Crystal string literal, e.g. caption Amount
                        ' becomes "Amount".
                        DodTxtFR(j).Text = """" & Mid(delovi(i), 31, 30).Trim & """"
                    End If

                    ' The braces form a Crystal database-field reference with the procedure name
                    ' as the table, e.g. sImeproc "sp_x" and column Kol give {sp_x.Kol}.
                    DodDBFF(j).Text = "{" & sImeproc & "." & Mid(delovi(i), 1, 30).Trim & "}"
                    j = j + 1
                End If
            Next
            If sGroupBy.Trim <> "" Then
                ' Only the first 30 characters of sGroupBy are used, matching the column-name
                ' width in CelString entries.
                DodGrpFRDB.Text = "{" & sImeproc & "." & Mid(sGroupBy, 1, 30).Trim & "}"
            End If


            Dim Pole As FieldDefinition
            ' Only the five listed codes change the sort. Any other value, including an empty one,
            ' leaves the report's designed sort. The report must already define at least one sort
            ' field, because index 0 is overwritten.
            If Podred = "IME" Then
                Pole = oRpt.Database.Tables(0).Fields("Imeart")
                oRpt.DataDefinition.SortFields(0).Field = Pole
            ElseIf Podred = "BRAND" Then
                Pole = oRpt.Database.Tables(0).Fields("Sifra_Drg")
                oRpt.DataDefinition.SortFields(0).Field = Pole
            ElseIf Podred = "GRUPA" Then
                Pole = oRpt.Database.Tables(0).Fields("Sifra_Gr")
                oRpt.DataDefinition.SortFields(0).Field = Pole
            ElseIf Podred = "PODGRUPA" Then
                Pole = oRpt.Database.Tables(0).Fields("Sifra_Podg")
                oRpt.DataDefinition.SortFields(0).Field = Pole
            ElseIf Podred = "ASIFRA" Then
                Pole = oRpt.Database.Tables(0).Fields("Alt_Sifra")
                oRpt.DataDefinition.SortFields(0).Field = Pole
            End If
        End If
    End Sub

    Sub AvtoKatartPregl(ByVal sImeproc As String, ByVal KojAvto As PodreduvanjeArtikli, ByVal sPrikCena As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pv1 As New ParameterDiscreteValue()
            Dim FormFields As FormulaFieldDefinitions = oRpt.DataDefinition.FormulaFields
            Dim GroupByFormula As FormulaFieldDefinition = FormFields.Item("GroupBy")
            If KojAvto = PodreduvanjeArtikli.PoBrend Then
                ' The formula text is a reference to another formula, so the grouping follows
                ' whatever that formula computes in the report design.
                GroupByFormula.Text = "{@Brend}"
            ElseIf KojAvto = PodreduvanjeArtikli.PoProizvoditel Then
                GroupByFormula.Text = "{@Kup}"
            End If
            pv1.Value = sPrikCena
            pvCollection.Clear()
            pvCollection.Add(pv1)
            oRpt.DataDefinition.ParameterFields("PrikCena").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Passes the ordering code to the report's Podred parameter; unlike Pregled, sorting here is
    ''' left to the report itself.
    ''' </summary>
    Sub AvtoCenPodgr(ByVal Podr As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pv6 As New ParameterDiscreteValue()
            pv6.Value = Podr
            pvCollection.Clear()
            pvCollection.Add(pv6)
            oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sets three independent flags, PoNabCeni, PrikCeni and ImaSema. Each is cleared and applied
    ''' on its own, so their order has no effect.
    ''' </summary>
    Sub PrSostav(ByVal sPoNabC As String, ByVal ImaSema As String, ByVal sPrikCeni As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pv1 As New ParameterDiscreteValue()
            Dim pv2 As New ParameterDiscreteValue()
            Dim pv6 As New ParameterDiscreteValue()
            pv1.Value = sPoNabC
            pvCollection.Clear()
            pvCollection.Add(pv1)
            oRpt.DataDefinition.ParameterFields("PoNabCeni").ApplyCurrentValues(pvCollection)
            pv6.Value = sPrikCeni
            pvCollection.Clear()
            pvCollection.Add(pv6)
            oRpt.DataDefinition.ParameterFields("PrikCeni").ApplyCurrentValues(pvCollection)
            pv2.Value = ImaSema
            pvCollection.Clear()
            pvCollection.Add(pv2)
            oRpt.DataDefinition.ParameterFields("ImaSema").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Passes the margin-display flag to the PrikMarza parameter.
    ''' </summary>
    Sub PodgArt(ByVal PrikMarza As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pv1 As New ParameterDiscreteValue()
            pv1.Value = PrikMarza
            pvCollection.Clear()
            pvCollection.Add(pv1)
            oRpt.DataDefinition.ParameterFields("PrikMarza").ApplyCurrentValues(pvCollection)
        End If
    End Sub


    ''' <summary>
    ''' Applies the address-display flag, then chooses the first sort field. "G" and any unlisted
    ''' code keep the designed sort, "K" sorts by ImeKup and "R" by ImeRegion.
    ''' </summary>
    Sub PrProdMesta(ByVal Podr As String, ByVal sPrikAdr As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pv1g As New ParameterDiscreteValue()
            pv1g.Value = sPrikAdr
            pvCollection.Clear()
            pvCollection.Add(pv1g)
            oRpt.DataDefinition.ParameterFields("PrikAdr").ApplyCurrentValues(pvCollection)


            Dim Pole As FieldDefinition

            If Podr = "G" Then
            ElseIf Podr = "K" Then
                Pole = oRpt.Database.Tables(0).Fields("ImeKup")
                oRpt.DataDefinition.SortFields(0).Field = Pole
            ElseIf Podr = "R" Then
                Pole = oRpt.Database.Tables(0).Fields("ImeRegion")
                oRpt.DataDefinition.SortFields(0).Field = Pole
            End If
        End If
    End Sub


    ''' <summary>
    ''' Sets six parameters and then reuses Podred for sorting. The same code therefore reaches the
    ''' report both as the "Podr" parameter and as the first sort field, using the same mapping as
    ''' Pregled.
    ''' </summary>
    Sub StandSifArt(ByVal Opis3 As String, ByVal Opis4 As String, ByVal sPrikBarKod As String, ByVal Podred As String, ByVal sPrikSiteBarKod As String, ByVal PocSo As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            'promeni sql upit za ovoj parametar
            Dim pv3 As New ParameterDiscreteValue()

            Dim pv4 As New ParameterDiscreteValue()
            Dim pv8 As New ParameterDiscreteValue()
            Dim pv9 As New ParameterDiscreteValue()
            Dim pv5 As New ParameterDiscreteValue()
            Dim pv6 As New ParameterDiscreteValue()


            pv3.Value = Opis3
            pvCollection.Clear()
            pvCollection.Add(pv3)
            oRpt.DataDefinition.ParameterFields("Opis3").ApplyCurrentValues(pvCollection)
            pv4.Value = Opis4
            pvCollection.Clear()
            pvCollection.Add(pv4)
            oRpt.DataDefinition.ParameterFields("Opis4").ApplyCurrentValues(pvCollection)
            pv8.Value = sPrikBarKod
            pvCollection.Clear()
            pvCollection.Add(pv8)
            oRpt.DataDefinition.ParameterFields("PrikBarKod").ApplyCurrentValues(pvCollection)
            pv9.Value = sPrikSiteBarKod
            pvCollection.Clear()
            pvCollection.Add(pv9)
            oRpt.DataDefinition.ParameterFields("PrikSiteBarKod").ApplyCurrentValues(pvCollection)
            pv6.Value = Podred
            pvCollection.Clear()
            pvCollection.Add(pv6)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)
            pv5.Value = PocSo
            pvCollection.Clear()
            pvCollection.Add(pv5)
            oRpt.DataDefinition.ParameterFields("PocSo").ApplyCurrentValues(pvCollection)


            Dim Pole As FieldDefinition
            If Podred = "IME" Then
                Pole = oRpt.Database.Tables(0).Fields("Imeart")
                oRpt.DataDefinition.SortFields(0).Field = Pole
            ElseIf Podred = "BRAND" Then
                Pole = oRpt.Database.Tables(0).Fields("Sifra_Drg")
                oRpt.DataDefinition.SortFields(0).Field = Pole
            ElseIf Podred = "GRUPA" Then
                Pole = oRpt.Database.Tables(0).Fields("Sifra_Gr")
                oRpt.DataDefinition.SortFields(0).Field = Pole
            ElseIf Podred = "PODGRUPA" Then
                Pole = oRpt.Database.Tables(0).Fields("Sifra_Podg")
                oRpt.DataDefinition.SortFields(0).Field = Pole
            ElseIf Podred = "ASIFRA" Then
                Pole = oRpt.Database.Tables(0).Fields("Alt_Sifra")
                oRpt.DataDefinition.SortFields(0).Field = Pole
            End If

        End If
    End Sub

    ''' <summary>
    ''' Sets the Podred parameter and the KoiKor parameter; both are passed through as given.
    ''' </summary>
    Sub PregKor(ByVal Podr As String, ByVal KoiKor As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pv10 As New ParameterDiscreteValue()
            Dim pv11 As New ParameterDiscreteValue()
            pv10.Value = Podr
            pvCollection.Clear()
            pvCollection.Add(pv10)
            oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)
            pv11.Value = KoiKor
            pvCollection.Clear()
            pvCollection.Add(pv11)
            oRpt.DataDefinition.ParameterFields("KoiKor").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' PrikZaedno2Bazi is stored in the parameter named "Grupiran", not one named after the
    ''' argument. The first sort field is then always forced to Datum_Akt.
    ''' </summary>
    Sub PrDnevnik(ByVal PrikOpis As String, ByVal PrikZaedno2Bazi As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pvx11 As New ParameterDiscreteValue()
            pvx11.Value = PrikOpis
            pvCollection.Clear()
            pvCollection.Add(pvx11)
            oRpt.DataDefinition.ParameterFields("PrikOpis").ApplyCurrentValues(pvCollection)

            Dim pv4 As New ParameterDiscreteValue
            pv4.Value = PrikZaedno2Bazi
            pvCollection.Clear()
            pvCollection.Add(pv4)
            oRpt.DataDefinition.ParameterFields("Grupiran").ApplyCurrentValues(pvCollection)

            Dim Pole As FieldDefinition
            Pole = oRpt.Database.Tables(0).Fields("Datum_Akt")
            oRpt.DataDefinition.SortFields(0).Field = Pole
            ' Descending order lists the newest activity first, whatever direction the report was
            ' designed with.
            oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.DescendingOrder
        End If
    End Sub


    ''' <summary>
    ''' Passes the display flag to the PrikSur parameter.
    ''' </summary>
    Sub PrikSur(ByVal PrikSur As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pv2_4_4_1 As New ParameterDiscreteValue()
            pv2_4_4_1.Value = PrikSur
            pvCollection.Clear()
            pvCollection.Add(pv2_4_4_1)
            oRpt.DataDefinition.ParameterFields("PrikSur").ApplyCurrentValues(pvCollection)
        End If
    End Sub


    ''' <summary>
    ''' Passes the price-display flag to PrikCena, the same parameter AvtoKatartPregl sets. Calling
    ''' both leaves the value from the later call.
    ''' </summary>
    Sub PrikCena(ByVal PrikCena As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pv6 As New ParameterDiscreteValue()
            pv6.Value = PrikCena
            pvCollection.Clear()
            pvCollection.Add(pv6)
            oRpt.DataDefinition.ParameterFields("PrikCena").ApplyCurrentValues(pvCollection)
        End If
    End Sub


    ''' <summary>
    ''' Sets the NePrikazi and KBanki parameters, then fills five caption formulas,
    ''' KDrugo1..KDrugo5, from AltIm.NajdiOpcImeMaska lookups. Each caption has the "#nekod#" marker
    ''' removed. If the lookup still contains its own key, that key is replaced by a default such as
    ''' "Podelba 1". Sorting by ImeKup is applied only for sPodr = "A".
    ''' </summary>
    Sub PrKomintStrana(ByVal NePrikazi As String, ByVal sPodr As String, ByVal KomBanSifr As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pv100 As New ParameterDiscreteValue()
            pv100.Value = NePrikazi
            pvCollection.Clear()
            pvCollection.Add(pv100)
            oRpt.DataDefinition.ParameterFields("NePrikazi").ApplyCurrentValues(pvCollection)
            Dim pv6 As New ParameterDiscreteValue()
            pv6.Value = KomBanSifr
            pvCollection.Clear()
            pvCollection.Add(pv6)
            oRpt.DataDefinition.ParameterFields("KBanki").ApplyCurrentValues(pvCollection)
            Dim FormFields As FormulaFieldDefinitions = oRpt.DataDefinition.FormulaFields
            Dim DodDrugo1 As FormulaFieldDefinition = FormFields.Item("KDrugo1")
            Dim Naslov1 As String = AltIm.NajdiOpcImeMaska("meni-kdr1")
            ' Example: a lookup giving "#nekod#Region" yields Region, and one giving back
            ' "meni-kdr1" unchanged yields Podelba 1.
            Dim Naslov1Bez As String = Replace(Replace(Naslov1, "#nekod#", ""), "meni-kdr1", "Podelba 1")
            ' Single quotes make the caption a Crystal string literal; the formula shows the text
            ' instead of evaluating it.
            DodDrugo1.Text = "'" & Naslov1Bez & "'"
            Dim DodDrugo2 As FormulaFieldDefinition = FormFields.Item("KDrugo2")
            Dim Naslov2 As String = AltIm.NajdiOpcImeMaska("meni-kdr2")
            Dim Naslov2Bez As String = Replace(Replace(Naslov2, "#nekod#", ""), "meni-kdr2", "Podelba 2")
            DodDrugo2.Text = "'" & Naslov2Bez & "'"
            Dim DodDrugo3 As FormulaFieldDefinition = FormFields.Item("KDrugo3")
            Dim Naslov3 As String = AltIm.NajdiOpcImeMaska("meni-kdr3")
            Dim Naslov3Bez As String = Replace(Replace(Naslov3, "#nekod#", ""), "meni-kdr3", "Podelba 3")
            DodDrugo3.Text = "'" & Naslov3Bez & "'"
            Dim DodDrugo4 As FormulaFieldDefinition = FormFields.Item("KDrugo4")
            Dim Naslov4 As String = AltIm.NajdiOpcImeMaska("podelba4")
            Dim Naslov4Bez As String = Replace(Replace(Naslov4, "#nekod#", ""), "podelba4", "Podelba 4")
            DodDrugo4.Text = "'" & Naslov4Bez & "'"
            Dim DodDrugo5 As FormulaFieldDefinition = FormFields.Item("KDrugo5")
            Dim Naslov5 As String = AltIm.NajdiOpcImeMaska("podelba5")
            Dim Naslov5Bez As String = Replace(Replace(Naslov5, "#nekod#", ""), "podelba5", "Podelba 5")
            DodDrugo5.Text = "'" & Naslov5Bez & "'"

            ' Only "A" changes the sort; other codes keep the designed order.
            If sPodr = "A" Then
                Dim Pole As FieldDefinition
                Pole = oRpt.Database.Tables(0).Fields("ImeKup")
                oRpt.DataDefinition.SortFields(0).Field = Pole
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same caption logic as PrKomintStrana, but with four captions, KDrugo1..KDrugo4, and only the
    ''' NePrikazi parameter. No sort field is changed here.
    ''' </summary>
    Sub PrObjStrana(ByVal NePrikazi As String, ByVal sPodr As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim pv100 As New ParameterDiscreteValue
            pv100.Value = NePrikazi
            pvCollection.Clear()
            pvCollection.Add(pv100)
            oRpt.DataDefinition.ParameterFields("NePrikazi").ApplyCurrentValues(pvCollection)

            Dim FormFields As FormulaFieldDefinitions = oRpt.DataDefinition.FormulaFields
            Dim DodDrugo1 As FormulaFieldDefinition = FormFields.Item("KDrugo1")
            Dim Naslov1 As String = AltIm.NajdiOpcImeMaska("meni-kdr1")
            Dim Naslov1Bez As String = Replace(Replace(Naslov1, "#nekod#", ""), "meni-kdr1", "Podelba 1")
            DodDrugo1.Text = "'" & Naslov1Bez & "'"
            Dim DodDrugo2 As FormulaFieldDefinition = FormFields.Item("KDrugo2")
            Dim Naslov2 As String = AltIm.NajdiOpcImeMaska("meni-kdr2")
            Dim Naslov2Bez As String = Replace(Replace(Naslov2, "#nekod#", ""), "meni-kdr2", "Podelba 2")
            DodDrugo2.Text = "'" & Naslov2Bez & "'"
            Dim DodDrugo3 As FormulaFieldDefinition = FormFields.Item("KDrugo3")
            Dim Naslov3 As String = AltIm.NajdiOpcImeMaska("meni-kdr3")
            Dim Naslov3Bez As String = Replace(Replace(Naslov3, "#nekod#", ""), "meni-kdr3", "Podelba 3")
            DodDrugo3.Text = "'" & Naslov3Bez & "'"
            Dim DodDrugo4 As FormulaFieldDefinition = FormFields.Item("KDrugo4")
            Dim Naslov4 As String = AltIm.NajdiOpcImeMaska("podelba4")
            Dim Naslov4Bez As String = Replace(Replace(Naslov4, "#nekod#", ""), "podelba4", "Podelba 4")
            DodDrugo4.Text = "'" & Naslov4Bez & "'"
        End If
    End Sub

    ''' <summary>
    ''' Sets NePrikazi and fills the article captions Drugo1..Drugo5 and the four price-column
    ''' captions. Unlike the partner captions, only the "#nekod#" marker is removed here. A lookup
    ''' that returns its own key is shown as that key, with no "Podelba" default.
    ''' </summary>
    Sub PrKatartStrana(ByVal NePrikazi As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pv100 As New ParameterDiscreteValue()

            pv100.Value = NePrikazi
            pvCollection.Clear()
            pvCollection.Add(pv100)
            oRpt.DataDefinition.ParameterFields("NePrikazi").ApplyCurrentValues(pvCollection)

            Dim FormFields As FormulaFieldDefinitions = oRpt.DataDefinition.FormulaFields
            Dim DodDrugo1 As FormulaFieldDefinition = FormFields.Item("Drugo1")
            Dim Naslov1 As String = AltIm.NajdiOpcImeMaska("p-pod_art1")
            Dim Naslov1Bez As String = Replace(Naslov1, "#nekod#", "")
            DodDrugo1.Text = "'" & Naslov1Bez & "'"
            Dim DodDrugo2 As FormulaFieldDefinition = FormFields.Item("Drugo2")
            Dim Naslov2 As String = AltIm.NajdiOpcImeMaska("p-pod_art2")
            Dim Naslov2Bez As String = Replace(Naslov2, "#nekod#", "")
            DodDrugo2.Text = "'" & Naslov2Bez & "'"
            Dim DodDrugo3 As FormulaFieldDefinition = FormFields.Item("Drugo3")
            Dim Naslov3 As String = AltIm.NajdiOpcImeMaska("p-pod_art3")
            Dim Naslov3Bez As String = Replace(Naslov3, "#nekod#", "")
            DodDrugo3.Text = "'" & Naslov3Bez & "'"
            Dim DodDrugo4 As FormulaFieldDefinition = FormFields.Item("Drugo4")
            Dim Naslov4 As String = AltIm.NajdiOpcImeMaska("p-pod_art4")
            Dim Naslov4Bez As String = Replace(Naslov4, "#nekod#", "")
            DodDrugo4.Text = "'" & Naslov4Bez & "'"
            Dim DodDrugo5 As FormulaFieldDefinition = FormFields.Item("Drugo5")
            Dim Naslov5 As String = AltIm.NajdiOpcImeMaska("p-pod_art5")
            Dim Naslov5Bez As String = Replace(Naslov5, "#nekod#", "")
            DodDrugo5.Text = "'" & Naslov5Bez & "'"

            Dim DogCena As FormulaFieldDefinition = FormFields.Item("DogCena")
            ' The price captions come from TekParam's CenaNaslov values. Each is converted with
            ' ToString and trimmed, then wrapped in single quotes like the other caption formulas.
            DogCena.Text = "'" & TekParam.CenaNaslov1.ToString.Trim & "'"
            Dim MalCena As FormulaFieldDefinition = FormFields.Item("MalCena")
            MalCena.Text = "'" & TekParam.CenaNaslov2.ToString.Trim & "'"
            Dim GotCena As FormulaFieldDefinition = FormFields.Item("GotCena")
            GotCena.Text = "'" & TekParam.CenaNaslov3.ToString.Trim & "'"
            Dim SpeCena As FormulaFieldDefinition = FormFields.Item("SpeCena")
            SpeCena.Text = "'" & TekParam.CenaNaslovSpe.ToString.Trim & "'"

        End If
    End Sub

    ''' <summary>
    ''' Passes the flag to the PrikStrIme parameter.
    ''' </summary>
    Sub PrKatartStrIme(ByVal PrikStrIme As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pv6 As New ParameterDiscreteValue()
            pv6.Value = PrikStrIme
            pvCollection.Clear()
            pvCollection.Add(pv6)
            oRpt.DataDefinition.ParameterFields("PrikStrIme").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Passes the value to the PoSto parameter.
    ''' </summary>
    Sub PrikPoSo(ByVal PoSto As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pv2 As New ParameterDiscreteValue()
            pv2.Value = PoSto
            pvCollection.Clear()
            pvCollection.Add(pv2)
            oRpt.DataDefinition.ParameterFields("PoSto").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Runs when the user confirms the grid. It dispatches on the exact lowercased, trimmed
    ''' procedure name to one of three membership-saving routines. Every other report only shows a
    ''' message, so confirming there changes nothing.
    ''' </summary>
    Protected Overrides Sub CistoSprovediPotvrda()
        Dim sImeStProc As String
        sImeStProc = Me.sImeStProc.ToLower.Trim


        If sImeStProc = "sp_pregled_grkup_odkomint" Then
            VnesiGrKup()
        ElseIf sImeStProc = "sp_pregled_grkup_odobj" Then
            VnesiGrKupObj()
        ElseIf sImeStProc = "sp_pregled_grart_odartikal" Then
            VnesiGrArt()
        Else
            MsgBox("Nema sto da se raboti pri potvrda")
        End If
    End Sub

    ''' <summary>
    ''' Holds one pending addition: a group code and a partner code. GrKup2 has the same fields and
    ''' holds pending removals.
    ''' </summary>
    Public Structure GrKup
        Dim Sif_GrKup, Sifra_Kup As String
    End Structure
    Public Structure GrKup2
        Dim Sif_GrKup, Sifra_Kup As String
    End Structure

    ''' <summary>
    ''' Reads each grid row's VnesiClen (the user's choice) and Clen (current membership). A "D"/"d"
    ''' choice on a non-member queues an addition. An "N"/"n" choice on a member queues a removal. A
    ''' "D" choice on an existing member only shows a message. All additions are then run through
    ''' sp_ZacuvajSGrKupObj, then all removals through sp_BrisiKomintOdGrKup, and finally the counts
    ''' are reported.
    ''' </summary>
    Private Sub VnesiGrKup()
        Dim i, TekInd, BrPr, BrOdz, max, max2, BrPrKomint, BrOdzKomint As Integer
        Dim KomBasKomint As New BazaGrKup

        Dim grKomint() As GrKup
        Dim grKomint2() As GrKup2
        Dim pomString As String = ""
        Dim CmdVnesuvanje, CmdBrisenje As New SqlCommand

        ' Both lists start with 101 slots (0..100). TekInd and BrPrKomint start at -1, meaning the
        ' lists are empty, and are the index of the last filled slot.
        max = 100
        max2 = 100
        TekInd = -1
        BrPrKomint = -1


        ReDim grKomint(max)
        ReDim grKomint2(max2)


        For i = 0 To gTabelata.Rows.Count - 2 'zatoa sto go zema i posledniot red vo gridot
            ' With two or fewer rows, Count-2 is at most 0, so no row is examined at all. Only
            ' tables with at least three rows are processed.
            If (gTabelata.Rows.Count - 2) > 0 Then
                Dim VnesiPole As String = ""
                Dim ClenPole As String
                ' If either column is missing, the error is swallowed. ClenPole then stays
                ' Nothing, which compares equal to "" in VB, and VnesiPole stays as last read.
                ' With both empty, no branch below matches and the row is ignored.
                Try
                    VnesiPole = gTabelata.Rows(i).Item("VnesiClen").ToString.Trim
                    ClenPole = gTabelata.Rows(i).Item("Clen").ToString.Trim
                Catch
                End Try

                ' Clen is compared with uppercase "D" only, while the choice accepts both cases.
                If ClenPole = "D" And (VnesiPole = "D" Or VnesiPole = "d") Then
                    MsgBox("Komintentot e veke clen na grupata-" & gTabelata.Rows(i).Item("Ime_GrKup").ToString.Trim)
                Else

                    ' Inside the Else, so a row is queued for addition only when it is not already
                    ' a member.
                    If VnesiPole = "D" Or VnesiPole = "d" Then
                        Dim SifGrVne, SifKupVne As String

                        SifGrVne = gTabelata.Rows(i).Item("Sif_GrKup").ToString.Trim
                        SifKupVne = gTabelata.Rows(i).Item("Sifra_Kup").ToString.Trim
                        TekInd = TekInd + 1
                        ' The list grows by 50 when the next index passes the capacity, e.g. the
                        ' 102nd addition gives TekInd 101 > 100, so max becomes 150 and existing
                        ' entries are kept by Preserve.
                        If TekInd > max Then
                            max = max + 50
                            ReDim Preserve grKomint(max)
                        End If

                        With grKomint(TekInd)
                            .Sif_GrKup = SifGrVne
                            .Sifra_Kup = SifKupVne
                        End With

                    End If
                    ' Only current members can be queued for removal; "N" on a non-member row is
                    ' ignored.
                    If ClenPole = "D" And (VnesiPole = "N" Or VnesiPole = "n") Then
                        Dim SifGrVne, SifKupVne As String

                        SifGrVne = gTabelata.Rows(i).Item("Sif_GrKup").ToString.Trim
                        SifKupVne = gTabelata.Rows(i).Item("Sifra_Kup").ToString.Trim
                        BrPrKomint = BrPrKomint + 1
                        If BrPrKomint > max2 Then
                            max2 = max2 + 50
                            ReDim Preserve grKomint2(max2)
                        End If
                        With grKomint2(BrPrKomint)
                            .Sif_GrKup = SifGrVne
                            .Sifra_Kup = SifKupVne
                        End With

                    End If

                End If

            End If
        Next


        ' Trims both lists to their used length. With nothing queued the bound is -1, which gives
        ' an empty array, so UBound is -1 and the loops below run zero times.
        ReDim Preserve grKomint(TekInd)
        ReDim Preserve grKomint2(BrPrKomint)


        BrOdz = 0
        BrOdzKomint = 0
        Try
            ' Despite its name, CmdBrisenje carries the saving procedure here, and CmdVnesuvanje
            ' the removal procedure. One command object per procedure is reused, with its
            ' parameters cleared on every row.
            With CmdBrisenje
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZacuvajSGrKupObj"
            End With
            For TekInd = 0 To UBound(grKomint)
                With CmdBrisenje
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sif_GrKup", grKomint(TekInd).Sif_GrKup))
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", grKomint(TekInd).Sifra_Kup))
                    ' Partner-level membership is saved with a database null for the object code;
                    ' VnesiGrKupObj passes a real object code to the same procedure.
                    .Parameters.Add(New SqlParameter("@Sifra_Obj", System.DBNull.Value))
                    .ExecuteNonQuery()
                    BrOdz = BrOdz + 1
                End With

            Next

        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try

        Try

            With CmdVnesuvanje
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_BrisiKomintOdGrKup"
            End With
            For TekInd = 0 To UBound(grKomint2)
                With CmdVnesuvanje
                    .Parameters.Clear()

                    .Parameters.Add(New SqlParameter("@Sif_GrKup", grKomint2(TekInd).Sif_GrKup))
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", grKomint2(TekInd).Sifra_Kup))
                    .ExecuteNonQuery()

                    BrOdzKomint = BrOdzKomint + 1
                End With
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try


        ' Each message appears only when its count is above zero; if nothing was queued, the user
        ' sees no confirmation at all.
        If BrOdzKomint > 0 Then
            MsgBox("Komintentot e izbrisan od " & BrOdzKomint.ToString & " grupi na komintenti")
        End If
        If BrOdz > 0 Then
            MsgBox("Komintentot e dodaden vo " & BrOdz.ToString & " grupi na komintenti")
        End If
    End Sub


    ''' <summary>
    ''' Pending object-level membership changes: group, partner and object code. GrKupObj2 holds
    ''' removals with the same fields.
    ''' </summary>
    Public Structure GrKupObj
        Dim Sif_GrKup, Sifra_Kup, Sifra_Obj As String
    End Structure
    Public Structure GrKupObj2
        Dim Sif_GrKup, Sifra_Kup, Sifra_Obj As String
    End Structure

    ''' <summary>
    ''' Same flow as VnesiGrKup, but each row also carries Sifra_Obj, which is passed to
    ''' sp_ZacuvajSGrKupObj. Removals go through sp_BrisiObjektOdGrKup with all three codes.
    ''' </summary>
    Private Sub VnesiGrKupObj()
        Dim i, TekInd, BrPr, BrOdz, max, max2, BrPrKomint, BrOdzKomint As Integer
        Dim KomBasKomint As New BazaGrKup

        Dim grKomint() As GrKupObj
        Dim grKomint2() As GrKupObj2
        Dim pomString As String = ""
        Dim CmdVnesuvanje, CmdBrisenje As New SqlCommand

        max = 100
        max2 = 100
        TekInd = -1
        BrPrKomint = -1


        ReDim grKomint(max)
        ReDim grKomint2(max2)


        ' Same row bounds as in VnesiGrKup: the last row is left out, and tables with two or fewer
        ' rows are not processed.
        For i = 0 To gTabelata.Rows.Count - 2 'zatoa sto go zema i posledniot red vo gridot
            If (gTabelata.Rows.Count - 2) > 0 Then
                Dim VnesiPole As String = ""
                Dim ClenPole As String
                Try
                    ' A missing column is swallowed here too, leaving the row unmatched and
                    ' ignored.
                    VnesiPole = gTabelata.Rows(i).Item("VnesiClen").ToString.Trim
                    ClenPole = gTabelata.Rows(i).Item("Clen").ToString.Trim
                Catch
                End Try

                ' An object already in the group with a "D" choice only triggers the message and
                ' is not queued.
                If ClenPole = "D" And (VnesiPole = "D" Or VnesiPole = "d") Then
                    MsgBox("Objektot e veke clen na grupata-" & gTabelata.Rows(i).Item("Ime_GrKup").ToString.Trim)
                Else

                    If VnesiPole = "D" Or VnesiPole = "d" Then
                        Dim SifGrVne, SifKupVne, SifObjVne As String

                        SifGrVne = gTabelata.Rows(i).Item("Sif_GrKup").ToString.Trim
                        SifKupVne = gTabelata.Rows(i).Item("Sifra_Kup").ToString.Trim
                        SifObjVne = gTabelata.Rows(i).Item("Sifra_Obj").ToString.Trim
                        TekInd = TekInd + 1
                        ' Capacity grows in steps of 50 from 101 slots, as in VnesiGrKup.
                        If TekInd > max Then
                            max = max + 50
                            ReDim Preserve grKomint(max)
                        End If

                        With grKomint(TekInd)
                            .Sif_GrKup = SifGrVne
                            .Sifra_Kup = SifKupVne
                            .Sifra_Obj = SifObjVne
                        End With

                    End If
                    If ClenPole = "D" And (VnesiPole = "N" Or VnesiPole = "n") Then
                        Dim SifGrVne, SifKupVne, SifObjVne As String

                        SifGrVne = gTabelata.Rows(i).Item("Sif_GrKup").ToString.Trim
                        SifKupVne = gTabelata.Rows(i).Item("Sifra_Kup").ToString.Trim
                        SifObjVne = gTabelata.Rows(i).Item("Sifra_Obj").ToString.Trim
                        BrPrKomint = BrPrKomint + 1
                        If BrPrKomint > max2 Then
                            max2 = max2 + 50
                            ReDim Preserve grKomint2(max2)
                        End If
                        With grKomint2(BrPrKomint)
                            .Sif_GrKup = SifGrVne
                            .Sifra_Kup = SifKupVne
                            .Sifra_Obj = SifObjVne
                        End With

                    End If

                End If

            End If
        Next


        ' With nothing queued, both lists become empty and their loops are skipped.
        ReDim Preserve grKomint(TekInd)
        ReDim Preserve grKomint2(BrPrKomint)


        BrOdz = 0
        BrOdzKomint = 0
        Try
            With CmdBrisenje
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZacuvajSGrKupObj"
            End With
            For TekInd = 0 To UBound(grKomint)
                With CmdBrisenje
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sif_GrKup", grKomint(TekInd).Sif_GrKup))
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", grKomint(TekInd).Sifra_Kup))
                    ' Unlike partner-level saving, the object code from the grid row is sent
                    ' rather than a null.
                    .Parameters.Add(New SqlParameter("@Sifra_Obj", grKomint(TekInd).Sifra_Obj))
                    .ExecuteNonQuery()
                    BrOdz = BrOdz + 1
                End With
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try

        Try

            With CmdVnesuvanje
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_BrisiObjektOdGrKup"
            End With
            For TekInd = 0 To UBound(grKomint2)
                With CmdVnesuvanje
                    .Parameters.Clear()

                    .Parameters.Add(New SqlParameter("@Sif_GrKup", grKomint2(TekInd).Sif_GrKup))
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", grKomint2(TekInd).Sifra_Kup))
                    .Parameters.Add(New SqlParameter("@Sifra_Obj", grKomint2(TekInd).Sifra_Obj))
                    .ExecuteNonQuery()

                    BrOdzKomint = BrOdzKomint + 1
                End With
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try


        ' Removal and addition counts are reported separately, and only when non-zero.
        If BrOdzKomint > 0 Then
            MsgBox("Objektot e izbrisan od " & BrOdzKomint.ToString & " grupi na Objekti")
        End If
        If BrOdz > 0 Then
            MsgBox("Objektot e dodaden vo " & BrOdz.ToString & " grupi na Objekti")
        End If
    End Sub


    ''' <summary>
    ''' Sets the GroupBy report parameter. This is separate from the GroupBy formula rewritten by
    ''' Pregled and AvtoKatartPregl.
    ''' </summary>
    Sub GrpBy(ByVal GrpBy As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pv4 As New ParameterDiscreteValue()
            pvCollection.Clear()
            pv4.Value = GrpBy
            pvCollection.Add(pv4)
            oRpt.DataDefinition.ParameterFields("GroupBy").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Both values are trimmed before being applied to the Opis1 and Opis2 parameters, so padded
    ''' input reaches the report without its spaces.
    ''' </summary>
    Sub Opis12(ByVal Opis1 As String, ByVal Opis2 As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then


            Dim pv10 As New ParameterDiscreteValue()
            Dim pv11 As New ParameterDiscreteValue()

            pv10.Value = Opis1.Trim
            pvCollection.Clear()
            pvCollection.Add(pv10)
            oRpt.DataDefinition.ParameterFields("Opis1").ApplyCurrentValues(pvCollection)

            pv11.Value = Opis2.Trim
            pvCollection.Clear()
            pvCollection.Add(pv11)
            oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)
        End If
    End Sub


    ''' <summary>
    ''' Pending article-group addition: group code and article code. GrArt2 holds removals with the
    ''' same two values.
    ''' </summary>
    Public Structure GrArt
        Dim Sif_GrArt, Sifra_Art As String
    End Structure
    Public Structure GrArt2
        Dim Sif_GrArt, Sifra_art As String
    End Structure

    ''' <summary>
    ''' Article-group version of VnesiGrKup. Rows are read from Sif_GrArt, Sifra_Art and Ime_GrArt.
    ''' Additions run through sp_ZacuvajSGrArt and removals through sp_BrisiArtikalOdGrArt, each
    ''' with the group and article codes only.
    ''' </summary>
    Private Sub VnesiGrArt()
        Dim i, TekInd, BrPr, BrOdz, max, max2, BrPrKomint, BrOdzKomint As Integer
        Dim KomBasKomint As New BazaGrArt

        Dim grKomint() As GrArt
        Dim grKomint2() As GrArt2
        Dim pomString As String = ""
        Dim CmdVnesuvanje, CmdBrisenje As New SqlCommand

        max = 100
        max2 = 100
        TekInd = -1
        BrPrKomint = -1


        ReDim grKomint(max)
        ReDim grKomint2(max2)


        ' As in the partner routines, the last row is left out, and tables with two or fewer rows
        ' are not processed.
        For i = 0 To gTabelata.Rows.Count - 2 'zatoa sto go zema i posledniot red vo gridot
            If (gTabelata.Rows.Count - 2) > 0 Then
                Dim VnesiPole As String = ""
                Dim ClenPole As String
                ' A missing VnesiClen or Clen column is swallowed, and the row then matches no
                ' branch.
                Try
                    VnesiPole = gTabelata.Rows(i).Item("VnesiClen").ToString.Trim
                    ClenPole = gTabelata.Rows(i).Item("Clen").ToString.Trim
                Catch
                End Try

                ' An article already in the group with a "D" choice is only reported and not
                ' queued again.
                If ClenPole = "D" And (VnesiPole = "D" Or VnesiPole = "d") Then
                    MsgBox("Komintentot e veke clen na grupata-" & gTabelata.Rows(i).Item("Ime_GrArt").ToString.Trim)
                Else

                    If VnesiPole = "D" Or VnesiPole = "d" Then
                        Dim SifGrArtVne, SifArtVne As String

                        SifGrArtVne = gTabelata.Rows(i).Item("Sif_GrArt").ToString.Trim
                        SifArtVne = gTabelata.Rows(i).Item("Sifra_Art").ToString.Trim
                        TekInd = TekInd + 1
                        ' Same growth rule: 101 initial slots, extended by 50 when the next index
                        ' passes the capacity.
                        If TekInd > max Then
                            max = max + 50
                            ReDim Preserve grKomint(max)
                        End If

                        With grKomint(TekInd)
                            .Sif_GrArt = SifGrArtVne
                            .Sifra_Art = SifArtVne
                        End With

                    End If
                    If ClenPole = "D" And (VnesiPole = "N" Or VnesiPole = "n") Then
                        Dim SifGrArtVne, SifArtVne As String

                        SifGrArtVne = gTabelata.Rows(i).Item("Sif_GrArt").ToString.Trim
                        SifArtVne = gTabelata.Rows(i).Item("Sifra_Art").ToString.Trim
                        BrPrKomint = BrPrKomint + 1
                        If BrPrKomint > max2 Then
                            max2 = max2 + 50
                            ReDim Preserve grKomint2(max2)
                        End If

                        With grKomint2(BrPrKomint)
                            .Sif_GrArt = SifGrArtVne
                            .Sifra_art = SifArtVne
                        End With

                    End If

                End If

            End If
        Next

        ' Lists are cut to their used length; an empty list becomes zero-length and its loop below
        ' does not run.
        ReDim Preserve grKomint(TekInd)
        ReDim Preserve grKomint2(BrPrKomint)


        BrOdz = 0
        BrOdzKomint = 0

        Try
            With CmdBrisenje
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZacuvajSGrArt"
            End With
            For TekInd = 0 To UBound(grKomint)
                With CmdBrisenje
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sif_GrArt", grKomint(TekInd).Sif_GrArt))
                    .Parameters.Add(New SqlParameter("@Sifra_Art", grKomint(TekInd).Sifra_Art))
                    .ExecuteNonQuery()
                    BrOdz = BrOdz + 1
                End With

            Next

        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try

        Try

            With CmdVnesuvanje
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_BrisiArtikalOdGrArt"
            End With
            For TekInd = 0 To UBound(grKomint2)
                With CmdVnesuvanje
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sif_GrArt", grKomint2(TekInd).Sif_GrArt))
                    .Parameters.Add(New SqlParameter("@Sifra_Art", grKomint2(TekInd).Sifra_art))
                    .ExecuteNonQuery()
                    BrOdzKomint = BrOdzKomint + 1
                End With
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try

        ' Both counts are reported only when above zero.
        If BrOdzKomint > 0 Then
            MsgBox("Komintentot e izbrisan od " & BrOdzKomint.ToString & " grupi na komintenti")
        End If
        If BrOdz > 0 Then
            MsgBox("Komintentot e dodaden vo " & BrOdz.ToString & " grupi na komintenti")
        End If
    End Sub


End Class
