' Adds to the shared report-preview form the option setters for a set of reports and the handling
' of a chosen result row. Each public setter takes the caller's options and pushes every value
' into a named parameter of the loaded report through the shared pvCollection and oRpt. It does
' this only while sOutput is "E", "P" or "XLS"; with any other output it changes nothing.
' SprovediOdNestoStoIzbra overrides the base hook for a picked row: it reads that row of gTabelata
' and, by the stored-procedure name in sImeStProc, opens a follow-up report or a menu action. That
' path reads gDatNalOd, gDatNalDo and gTekGodina, so they must hold the wanted period and year
' before a row is picked. KopirajTabela works on dsTek instead: it adds a renamed copy of a table
' and rebinds the report to the whole dataset.
Partial Public Class IzvPreglNal
    Inherits IzvPreglOpst

    ''' <summary>
    ''' Set by PrNal from its DatNal argument, and only when the output check there passes; no
    ''' report parameter is built from it in this class.
    ''' </summary>
    Public sDatNal As String
    ''' <summary>
    ''' gDatNalOd and gDatNalDo are the lower and upper period bounds, passed unchanged as text to
    ''' IzvNal.AnalKartKto when a row of the sp_brutobilans result is picked.
    ''' </summary>
    Public gDatNalOd As String
    Public gDatNalDo As String
    ''' <summary>
    ''' Year passed with that period on the same call; if nothing sets it first, its Integer default
    ''' of 0 is what gets passed.
    ''' </summary>
    Public gTekGodina As Integer

    ''' <summary>
    ''' Parameterless constructor; it builds the form's controls through InitializeComponent.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Passes the report name, stored-procedure name, title, comment and author straight to the
    ''' base class; unlike the parameterless constructor, it makes no InitializeComponent call in
    ''' this class.
    ''' </summary>
    Public Sub New(ByVal ImeReport As String, ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String)
        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor)
    End Sub
    ''' <summary>
    ''' TekRedNulaBaziran is used as-is as the zero-based index into gTabelata.Rows, so it must
    ''' point at an existing row. ImeNaPoleto is only normalised and plays no part in choosing the
    ''' action; the branch depends on the stored-procedure name alone.
    ''' </summary>
    Protected Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)
        Dim sImeSp, sImePole As String
        ' Lower-casing and trimming lets the Case labels match however sImeStProc is written; for
        ' example " SP_BrutoBilans " selects the first branch.
        sImeSp = sImeStProc.ToLower.Trim
        sImePole = ImeNaPoleto.ToLower.Trim

        Select Case sImeSp
            Case "sp_brutobilans"
                Dim sKto, sImeAnal, sSifOrgED As String
                ' All three values are trimmed, so column padding never reaches the follow-up
                ' report; a DBNull cell becomes an empty string through ToString.
                sKto = gTabelata.Rows(TekRedNulaBaziran).Item("Kto_Anal").ToString.Trim
                sImeAnal = gTabelata.Rows(TekRedNulaBaziran).Item("ImeAnal").ToString.Trim
                sSifOrgED = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Oe").ToString.Trim
                ' Opens the follow-up report for the row's Kto_Anal, ImeAnal and Sifra_Oe over the
                ' stored period gDatNalOd to gDatNalDo and year gTekGodina; every other argument
                ' is a fixed literal or enum value.
                Call IzvNal.AnalKartKto("E", sKto, sImeAnal, gDatNalOd, gDatNalDo, "", "", sSifOrgED, DaNe.Da, KakovReport.Standarden, "N", Podreduvanje.PoDatNal, DaNe.Ne, DaNe.Ne, "", gTekGodina, DaNe.Da, _
                                      "", "", "", "", DaNe.Ne, "", "", "", "")
            Case "sp_pregl_nalozi"
                Dim sSifraNal As String
                Dim sBrojNal As String
                Dim sPrasajPriPokaz As DaNe
                ' Unlike the other branch, Sifra_Nal and Broj_Nal are kept untrimmed; only the
                ' emptiness test below trims. A key made only of spaces counts as no selection,
                ' while a padded key is passed on with its padding.
                sSifraNal = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Nal").ToString
                sBrojNal = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Nal").ToString
                sPrasajPriPokaz = DaNe.Ne
                ' The option def_vlez_vo_nalog set to "D" switches the third argument of Msg.Norrelor
                ' to DaNe.Da; any other value leaves DaNe.Ne.
                If TekParam.ZemiStr("def_vlez_vo_nalog") = "D" Then sPrasajPriPokaz = DaNe.Da

                ' A blank or all-space Sifra_Nal ends here with a message, and nothing is opened.
                If sSifraNal.Trim = "" Then
                    MsgBox("Nema odbran nalog")
                Else
                    ' The Boolean result of Norrelor chooses the path: True runs the menu action
                    ' for this entry, and False shows it through IzvNal.PreglNalog.
                    If Msg.Norrelor("izberi-opcija", "", sPrasajPriPokaz, True, _
                            "x-azur", "x-pregled") Then
                        ' The second argument is built by prefixing the key, so a Sifra_Nal of 123
                        ' yields "DirNal123".
                        Call MeniAktSite.MeniAkt("a-gknal", "DirNal" & sSifraNal, sBrojNal, Nothing, Me)
                    Else
                        ' Shows the one entry identified by Sifra_Nal and Broj_Nal as a
                        ' KakovReport.Detalen report, with all other options fixed.
                        Call IzvNal.PreglNalog("E", sSifraNal, sBrojNal, 1, KakovReport.Detalen, "", DaNe.Ne, _
                                                         DaNe.Ne, DaNe.Ne, DaNe.Ne, "", "", "", "", DaNe.Ne, DaNe.Ne, "")
                    End If
                End If
            ' Any other stored procedure has no follow-up action; the user only gets a message.
            Case Else
                MsgBox("Nema nareden izvestaj")
        End Select
    End Sub
    ''' <summary>
    ''' Sets the VI parameter. Like every setter below, it does nothing unless sOutput is "E", "P"
    ''' or "XLS", so with other outputs the report keeps whatever values it already had.
    ''' ApplyCurrentValues hands the whole pvCollection to the named parameter.
    ''' </summary>
    Public Sub KngFktNaplata(ByVal VlIzl As String)
        Dim pvKFN As New CrystalDecisions.Shared.ParameterDiscreteValue()
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pvKFN.Value = VlIzl
            pvCollection.Clear()
            pvCollection.Add(pvKFN)
            oRpt.DataDefinition.ParameterFields("VI").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Sets six parameters, each from its own argument and through its own ApplyCurrentValues call,
    ''' so the order of the blocks has no effect. Each name must match a parameter defined in the
    ''' loaded report.
    ''' </summary>
    Public Sub MatNalog(ByVal SoNabVred As String, ByVal SoRabat As String, ByVal PrikNamal As String, ByVal sStavki As _
        String, ByVal CeniSoDanok As String, ByVal Podr As String)
        Dim pvMN As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvMN1 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvMN2 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvMN3 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvMN4 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvMN5 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pvMN.Value = SoNabVred
            pvCollection.Clear()
            pvCollection.Add(pvMN)
            oRpt.DataDefinition.ParameterFields("SoNabVred").ApplyCurrentValues(pvCollection)

            pvMN1.Value = SoRabat
            pvCollection.Clear()
            pvCollection.Add(pvMN1)
            oRpt.DataDefinition.ParameterFields("SoRabat").ApplyCurrentValues(pvCollection)

            pvMN2.Value = sStavki
            pvCollection.Clear()
            pvCollection.Add(pvMN2)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

            pvMN3.Value = PrikNamal
            pvCollection.Clear()
            pvCollection.Add(pvMN3)
            oRpt.DataDefinition.ParameterFields("PrikNamal").ApplyCurrentValues(pvCollection)

            pvMN4.Value = CeniSoDanok
            pvCollection.Clear()
            pvCollection.Add(pvMN4)
            oRpt.DataDefinition.ParameterFields("CeniSoDanok").ApplyCurrentValues(pvCollection)

            pvMN5.Value = Podr
            pvCollection.Clear()
            pvCollection.Add(pvMN5)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Sends PrikStavki to the report parameter of the same name; AnalKartKonto fills that same
    ''' parameter from its Stavki argument.
    ''' </summary>
    Public Sub KartTrosStavki(ByVal PrikStavki As String)
        Dim pvKTS As New CrystalDecisions.Shared.ParameterDiscreteValue()
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pvKTS.Value = PrikStavki
            pvCollection.Clear()
            pvCollection.Add(pvKTS)
            oRpt.DataDefinition.ParameterFields("PrikStavki").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Shares SoNabVred and SoRabat with MatNalog, but sets PrikStavki and PoOrgEd in place of
    ''' MatNalog's other four parameters.
    ''' </summary>
    Public Sub SpecMatNal(ByVal SoNabVred As String, ByVal SoRabat As String, ByVal PrikStavki As String, ByVal _
        sPoOrgEd As String)
        Dim pvSMN As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvSMN1 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvSMN2 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvSMN3 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pvSMN.Value = SoNabVred
            pvCollection.Clear()
            pvCollection.Add(pvSMN)
            oRpt.DataDefinition.ParameterFields("SoNabVred").ApplyCurrentValues(pvCollection)

            pvSMN1.Value = SoRabat
            pvCollection.Clear()
            pvCollection.Add(pvSMN1)
            oRpt.DataDefinition.ParameterFields("SoRabat").ApplyCurrentValues(pvCollection)

            pvSMN2.Value = PrikStavki
            pvCollection.Clear()
            pvCollection.Add(pvSMN2)
            oRpt.DataDefinition.ParameterFields("PrikStavki").ApplyCurrentValues(pvCollection)

            pvSMN3.Value = sPoOrgEd
            pvCollection.Clear()
            pvCollection.Add(pvSMN3)
            oRpt.DataDefinition.ParameterFields("PoOrgEd").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Fills VI, as KngFktNaplata does, and adds Stavki and GrpBy.
    ''' </summary>
    Public Sub KngFakt(ByVal VlIzl As String, ByVal Stavki As String, ByVal GrpBy As String)
        Dim pvKF As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvKF1 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvKF2 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pvKF.Value = VlIzl
            pvCollection.Clear()
            pvCollection.Add(pvKF)
            oRpt.DataDefinition.ParameterFields("VI").ApplyCurrentValues(pvCollection)

            pvKF1.Value = Stavki
            pvCollection.Clear()
            pvCollection.Add(pvKF1)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

            pvKF2.Value = GrpBy
            pvCollection.Clear()
            pvCollection.Add(pvKF2)
            oRpt.DataDefinition.ParameterFields("GrpBy").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Applies three parameters unconditionally, then takes two conditional steps that depend on
    ''' KojReport, SubAnalitika and sPodr: a replacement of the first sort field, and the Podr
    ''' parameter.
    ''' </summary>
    Public Sub AnalKartKonto(ByVal Analiticka As String, ByVal GrpBy As String, ByVal sPodr As String, ByVal _
        Stavki As String, ByVal KojReport As KakovReport, ByVal SubAnalitika As DaNe)
        Dim pvAKK As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvAKK1 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvAKK2 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvAKK3 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pvAKK.Value = Analiticka
            pvCollection.Clear()
            pvCollection.Add(pvAKK)
            oRpt.DataDefinition.ParameterFields("Analiticka").ApplyCurrentValues(pvCollection)

            pvAKK1.Value = GrpBy
            pvCollection.Clear()
            pvCollection.Add(pvAKK1)
            oRpt.DataDefinition.ParameterFields("GrpBy").ApplyCurrentValues(pvCollection)

            ' The Stavki argument goes to the PrikStavki parameter, not to a parameter named
            ' Stavki.
            pvAKK2.Value = Stavki
            pvCollection.Clear()
            pvCollection.Add(pvAKK2)
            oRpt.DataDefinition.ParameterFields("PrikStavki").ApplyCurrentValues(pvCollection)

            ' Example: KojReport Standarden, SubAnalitika Ne and sPodr "N" make Datum_Nal the
            ' first sort field, in descending order. With sPodr "D", SubAnalitika Da or KojReport
            ' PoNalog, the report's own first sort is kept. For this to work, the report must
            ' already define at least one sort field, and its first table must have a Datum_Nal
            ' column.
            If KojReport <> KakovReport.PoNalog AndAlso SubAnalitika = DaNe.Ne AndAlso sPodr = "N" Then
                Dim oSortField As CrystalDecisions.CrystalReports.Engine.FieldDefinition
                oSortField = oRpt.Database.Tables(0).Fields("Datum_Nal")
                oRpt.DataDefinition.SortFields(0).Field = oSortField
                oRpt.DataDefinition.SortFields(0).SortDirection = CrystalDecisions.Shared.SortDirection.DescendingOrder
            End If
            ' Podr is sent only when SubAnalitika is Da; otherwise sPodr only affects the sort
            ' choice above, and the report keeps its previous Podr value.
            If SubAnalitika = DaNe.Da Then
                pvAKK3.Value = sPodr
                pvCollection.Clear()
                pvCollection.Add(pvAKK3)
                oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sends four independent string options, each to the report parameter named after it (sPoOrgEd
    ''' to PoOrgEd, sPoGrupi to PoGrupi).
    ''' </summary>
    Public Sub BrutoBilans(ByVal SamoSint As String, ByVal ZaklList As String, ByVal sPoOrgEd As String, ByVal _
        sPoGrupi As String)
        Dim pvBB As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvBB1 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvBB2 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvBB3 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pvBB.Value = SamoSint
            pvCollection.Clear()
            pvCollection.Add(pvBB)
            oRpt.DataDefinition.ParameterFields("SamoSint").ApplyCurrentValues(pvCollection)

            pvBB1.Value = ZaklList
            pvCollection.Clear()
            pvCollection.Add(pvBB1)
            oRpt.DataDefinition.ParameterFields("ZaklList").ApplyCurrentValues(pvCollection)

            pvBB2.Value = sPoOrgEd
            pvCollection.Clear()
            pvCollection.Add(pvBB2)
            oRpt.DataDefinition.ParameterFields("PoOrgEd").ApplyCurrentValues(pvCollection)

            pvBB3.Value = sPoGrupi
            pvCollection.Clear()
            pvCollection.Add(pvBB3)
            oRpt.DataDefinition.ParameterFields("PoGrupi").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Podred goes to the Podr parameter, the same one that MatNalog and AnalKartKonto fill.
    ''' </summary>
    Public Sub FinNal(ByVal Podred As String)
        Dim pvFN As New CrystalDecisions.Shared.ParameterDiscreteValue()
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pvFN.Value = Podred
            pvCollection.Clear()
            pvCollection.Add(pvFN)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' DatNal is not sent to the report; it is only stored in sDatNal. Like the four parameters,
    ''' that assignment is skipped when the output check fails.
    ''' </summary>
    Public Sub PrNal(ByVal DatNal As String, ByVal sPoOrgEd As String, ByVal sStrana As String, ByVal TDolu1 As _
        String, ByVal TDolu2 As String)
        Dim pvPN As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvPN1 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvPN2 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvPN3 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            sDatNal = DatNal

            pvPN.Value = sPoOrgEd
            pvCollection.Clear()
            pvCollection.Add(pvPN)
            oRpt.DataDefinition.ParameterFields("PoOrgEd").ApplyCurrentValues(pvCollection)

            pvPN1.Value = sStrana
            pvCollection.Clear()
            pvCollection.Add(pvPN1)
            oRpt.DataDefinition.ParameterFields("Strana").ApplyCurrentValues(pvCollection)

            pvPN2.Value = TDolu1
            pvCollection.Clear()
            pvCollection.Add(pvPN2)
            oRpt.DataDefinition.ParameterFields("TDolu1").ApplyCurrentValues(pvCollection)

            pvPN3.Value = TDolu2
            pvCollection.Clear()
            pvCollection.Add(pvPN3)
            oRpt.DataDefinition.ParameterFields("TDolu2").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' The grouping choice goes to a parameter named GroupBy here, whereas KngFakt and
    ''' AnalKartKonto use GrpBy; each name must match the loaded report.
    ''' </summary>
    Public Sub PreglNalozi(ByVal sSamoNesl As String, ByVal sStavki As String, ByVal sGrpBy As String)
        Dim pvPNal As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvPNal1 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvPNal2 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pvPNal.Value = sSamoNesl
            pvCollection.Clear()
            pvCollection.Add(pvPNal)
            oRpt.DataDefinition.ParameterFields("SamoNesl").ApplyCurrentValues(pvCollection)

            pvPNal1.Value = sStavki
            pvCollection.Clear()
            pvCollection.Add(pvPNal1)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

            pvPNal2.Value = sGrpBy
            pvCollection.Clear()
            pvCollection.Add(pvPNal2)
            oRpt.DataDefinition.ParameterFields("GroupBy").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    Public Sub SporAFDGK(ByVal SoSaldo As DaNe)
        If (sOutput = "E" Or sOutput = "P" Or sOutput = "XLS") AndAlso SoSaldo = DaNe.Da Then
            oRpt.DataDefinition.RecordSelectionFormula = "{@Saldo}<>0"
        End If
    End Sub
    ''' <summary>
    ''' The SoStavki argument goes to the Stavki parameter, the same one that MatNalog, KngFakt and
    ''' PreglNalozi fill.
    ''' </summary>
    Public Sub SpecFinNal(ByVal SoStavki As String)
        Dim pvSFN As New CrystalDecisions.Shared.ParameterDiscreteValue()
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pvSFN.Value = SoStavki
            pvCollection.Clear()
            pvCollection.Add(pvSFN)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    Public Sub Grupiraj(ByVal sGrp As String)
        Dim pvGrp As New CrystalDecisions.Shared.ParameterDiscreteValue()
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pvGrp.Value = sGrp
            pvCollection.Clear()
            pvCollection.Add(pvGrp)
            oRpt.DataDefinition.ParameterFields("Grupiraj").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Arguments are applied by name, not by position: the third argument, sSamoPresm, is applied
    ''' before the second, sPrikPresm. Because each parameter gets its own ApplyCurrentValues call,
    ''' this order has no effect.
    ''' </summary>
    Public Sub PrTransNal(ByVal sSamoEden As String, ByVal sPrikPresm As String, ByVal sSamoPresm As String, ByVal _
         sPrikPrev As String)
        Dim pvPT As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvPT1 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvPT2 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        Dim pvPT3 As New CrystalDecisions.Shared.ParameterDiscreteValue()
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pvPT.Value = sSamoEden
            pvCollection.Clear()
            pvCollection.Add(pvPT)
            oRpt.DataDefinition.ParameterFields("SamoEden").ApplyCurrentValues(pvCollection)

            pvPT1.Value = sSamoPresm
            pvCollection.Clear()
            pvCollection.Add(pvPT1)
            oRpt.DataDefinition.ParameterFields("SamoPresm").ApplyCurrentValues(pvCollection)

            pvPT2.Value = sPrikPresm
            pvCollection.Clear()
            pvCollection.Add(pvPT2)
            oRpt.DataDefinition.ParameterFields("PrikPresm").ApplyCurrentValues(pvCollection)

            pvPT3.Value = sPrikPrev
            pvCollection.Clear()
            pvCollection.Add(pvPT3)
            oRpt.DataDefinition.ParameterFields("PrikPrev").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Inside this method the argument shadows the method's own name, so EDB means the string
    ''' value; BrDejnost and TipDok below follow the same pattern.
    ''' </summary>
    Public Sub EDB(ByVal EDB As String)
        Dim pvEDB As New CrystalDecisions.Shared.ParameterDiscreteValue()
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pvEDB.Value = EDB
            pvCollection.Clear()
            pvCollection.Add(pvEDB)
            oRpt.DataDefinition.ParameterFields("EDB").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    Public Sub BrDejnost(ByVal BrDejnost As String)
        Dim pvBD As New CrystalDecisions.Shared.ParameterDiscreteValue()
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pvBD.Value = BrDejnost
            pvCollection.Clear()
            pvCollection.Add(pvBD)
            oRpt.DataDefinition.ParameterFields("BrDejnost").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    Public Sub Prikazi(ByVal Prik As String)
        Dim pvPrikazi As New CrystalDecisions.Shared.ParameterDiscreteValue()
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            ' Empties the collection shared by the setters before adding, so the Prikazi parameter
            ' receives only this one value. The other setters in this class clear the collection
            ' the same way before each value.
            pvCollection.Clear()
            pvPrikazi.Value = Prik
            pvCollection.Add(pvPrikazi)
            oRpt.DataDefinition.ParameterFields("Prikazi").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Unlike the other setters, this one takes an Integer, so the TipDok parameter receives a
    ''' number rather than text.
    ''' </summary>
    Public Sub TipDok(ByVal TipDok As Integer)
        Dim pvTipDok As New CrystalDecisions.Shared.ParameterDiscreteValue()
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pvCollection.Clear()
            pvTipDok.Value = TipDok
            pvCollection.Add(pvTipDok)
            oRpt.DataDefinition.ParameterFields("TipDok").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Runs without the sOutput check. It copies the structure and rows of the named table in
    ''' dsTek, renames the copy, adds it and rebinds oRpt to the whole dataset. A missing source
    ''' name makes Tables.Item return Nothing, so the Copy call throws. A copy name already in the
    ''' dataset makes Add throw, so a second call with the same names fails.
    ''' </summary>
    Public Sub KopirajTabela(ByVal ImeTabelaOriginal As String, ByVal ImeTabelaKopija As String)
        Dim dt As New DataTable
        dt = dsTek.Tables.Item(ImeTabelaOriginal).Copy
        dt.TableName = ImeTabelaKopija
        dsTek.Tables.Add(dt)
        oRpt.SetDataSource(dsTek)
    End Sub
    ''' <summary>
    ''' Pairs a field name with a field type, both held as plain text.
    ''' </summary>
    Public Structure StruKopiTab
        Dim ImePole As String
        Dim TipPole As String
    End Structure
End Class
