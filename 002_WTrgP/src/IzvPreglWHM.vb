' When the user picks a row of a report, this form opens a follow-up report for that row, and it
' also pushes single values into named Crystal Reports parameters. SprovediOdNestoStoIzbra picks
' the branch from the trimmed, lower-cased stored procedure name held in sImeStProc. It then reads
' the row from gTabelata by its zero-based index, and the column names it reads depend on which
' procedure filled the table. The setter methods act only when sOutput is "E", "P" or "XLS". They
' all reuse pvCollection, and they dereference oRpt, so oRpt must already hold the report when
' they are called.
Imports WTrgP
Namespace Global.WTrgP
Public Class IzvPreglWHM
    ''' <summary>
    ''' Org-unit code supplied by the caller; nothing in this class assigns it, and the lot, card
    ''' and stock follow-up reports receive it where no row value is used.
    ''' </summary>
    Public gSifraOe As String
    ''' <summary>
    ''' Parameterless constructor that only runs the designer setup.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub
    ''' <summary>
    ''' Forwards the report name, stored procedure name, title, comment and author unchanged to the
    ''' base constructor.
    ''' </summary>
    Public Sub New(ByVal ImeReport As String, ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String)
        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor)
    End Sub

    ''' <summary>
    ''' TekRedNulaBaziran indexes gTabelata directly, so it must be a valid zero-based row. Each
    ''' branch reads only the columns that its procedure returns.
    ''' </summary>
    Protected Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)
        ' Both sides of every comparison are lower-cased, so a stored name such as "SP_SoMag_Datum
        ' " still matches the "sp_SoMag_Datum" branch.
        Dim sStProc As String = sImeStProc.ToLower().Trim
        Dim ImePole As String = ImeNaPoleto.ToLower().Trim
        ' The three work-order procedures share one branch, which prints the row's work order
        ' (Sifra_OeRab, Broj_RabN) to screen "E" with fixed options.
        If sStProc = "sp_Pregl_RabNal_Servis".ToLower() OrElse sStProc = "sp_Pregl_RabNal_AutoAuto".ToLower() OrElse sStProc = "sp_Kartica_Art_RabNal_Servis".ToLower() Then
            Dim Sifra_Oe As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OeRab").ToString()
            Dim Broj_RabN As String = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_RabN").ToString()
            IzvMater.PecRabNal("E", Sifra_Oe, Broj_RabN, "", DaNe.Ne, "D", TipObrazec.Faktura, "", "N", False)
        ElseIf sStProc = "sp_SostojbaMag_po_Lotovi_Lokacii".ToLower() OrElse sStProc = "sp_SoMag_Datum".ToLower() Then
            Dim Sifra_Art As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Art").ToString()
            ' The lot and location are trimmed before being passed, and a blank article code skips
            ' the follow-up report without any message.
            Dim Sifra_Lot As String = gTabelata.Rows(TekRedNulaBaziran).Item("LotBr").ToString().Trim()
            Dim Sifra_Lok As String = gTabelata.Rows(TekRedNulaBaziran).Item("Lokacija").ToString().Trim()
            If Sifra_Art <> "" Then
                IzvWHM.KartArtLot("G", Sifra_Art, gSifraOe, "", "", "", Sifra_Lot, Sifra_Lok, "", "", "", "", "")
            End If
        ElseIf sStProc = "sp_Kartica_Artikal_SoLotBroj".ToLower() Then
            Dim Sifra_OE As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OE").ToString()
            Dim Sifra_Dok As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Dok").ToString().Trim()
            Dim Broj_Dok As String = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Dok").ToString().Trim()
            ' The document view depends on system parameters: with Whm "D" the warehouse document
            ' opens, otherwise with MagSerBr "D" the packing list opens, and otherwise nothing is
            ' shown.
            If TekParam.Whm = "D" Then
                IzvWHM.PreglMaterDok("E", Sifra_OE, Broj_Dok, Sifra_Dok, DaNe.Ne, DaNe.Ne)
            ElseIf TekParam.ZemiStr("MagSerBr") = "D" Then
                IzvMater.PakingLista("E", Sifra_OE, Broj_Dok, TipObrazec.Faktura, 1, Sifra_Dok)
            End If
        ElseIf (sStProc = "sp_zal_nekoj_minus_na_kart_imali") Then
            Dim Sifra_Art As String = gTabelata.Rows(TekRedNulaBaziran).Item("sifra_art").ToString()
            IzvMater.KarticaArtikal("G", Sifra_Art, gSifraOe, DaNe.Da, DaNe.Ne, "", "", "", "", DaNe.Ne, RastiOpagja.Rastecki, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Da)
        ElseIf (sStProc.ToLower() = "sp_whm_kontrola_pick_desktop") Then
            Dim Sifra_Art As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Art").ToString()
            If Sifra_Art <> "" Then
                ' Opens stock by lot, grouped by article and limited to positive stock, with the
                ' row's article passed both as the article filter and again further down the
                ' argument list.
                IzvWHM.SostPoLot("G", "", gSifraOe, Sifra_Art, "", "", "", "", GrupirajPo.PoArtkl, KojaZaliha.Pozitivni, "", "", "", Sifra_Art, True, True, "", "", False, "", "D", "")
            End If
        ElseIf (sStProc.ToLower() = "sp_sostojbamag_po_lotovi_lokacii10") Then
            Dim Sifra_Art As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Art").ToString()
            Dim Sifra_Lot As String = gTabelata.Rows(TekRedNulaBaziran).Item("LotBr").ToString().Trim()
            If Sifra_Art <> "" Then
                ' Same call as the lot-and-location branch, except that an empty string goes where
                ' that branch passes Sifra_Lok.
                IzvWHM.KartArtLot("G", Sifra_Art, gSifraOe, "", "", "", Sifra_Lot, "", "", "", "", "", "")
            End If
        ElseIf (sStProc.ToLower() = "sp_sporedba_magacinsko_materijalno_whm") Then
            Dim Sifra_OE As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Oe").ToString()
            If Sifra_OE <> "" Then
                ' Only rows with a non-empty Sifra_Oe open the option choice.
                OpciiMatMag(gTabelata.Rows(TekRedNulaBaziran))
            End If
        ElseIf (sStProc.ToLower() = "sp_sporedba_magstavr_stavr") Then
            Dim Sifra_Art As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Art").ToString()
            If Sifra_Art <> "" Then
                IzvWHM.SostPoLot("G", "", gSifraOe, Sifra_Art, "", "", "", "", GrupirajPo.PoArtkl, KojaZaliha.Pozitivni, "", "", "", Sifra_Art, True, True, "", "", False, "", "D", "")
            End If
        Else
            ' Any procedure name that matches no branch ends here with a message.
            MsgBox("Nema nareden izvestaj")
        End If
    End Sub
    ''' <summary>
    ''' Offers three resource-labelled options under the "p-pecati" group. When the choice returns
    ''' True and nCopy is non-zero, nCopy is displayed.
    ''' </summary>
    Private Sub OpciiMatMag(ByVal wRow As DataRow)
        ' The upper bound is 2, so the array has three slots, indices 0 to 2.
        Dim aOpcii As String() = New String(2) {}
        aOpcii(0) = resTek.GetStrRob("iskluci-od-sporedba")
        aOpcii(1) = resTek.GetStrRob("vkluci-vo-sporedba")
        aOpcii(2) = resTek.GetStrRob("kopi-lot-vo-dok")

        Dim nCopy As Integer
        If (Izbor.OpciiGrp("p-pecati", aOpcii, nCopy)) Then
            If nCopy <> 0 Then
                MsgBox(nCopy)
            End If
        End If
    End Sub

    Public Sub GrpBy(ByVal sGrp As String)
        Dim pPromenliva As CrystalDecisions.Shared.ParameterDiscreteValue
        ' Other output codes, such as "G", leave the report parameter untouched.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pPromenliva = New CrystalDecisions.Shared.ParameterDiscreteValue()
            pPromenliva.Value = sGrp
            ' pvCollection is shared across setters, so it is cleared here before the value is added.
            pvCollection.Clear()
            pvCollection.Add(pPromenliva)
            oRpt.DataDefinition.ParameterFields("GrpBy").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    Public Sub BrDok(ByVal BrDok As String)
        Dim pPromenliva As CrystalDecisions.Shared.ParameterDiscreteValue
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pPromenliva = New CrystalDecisions.Shared.ParameterDiscreteValue()
            pPromenliva.Value = BrDok
            pvCollection.Clear()
            pvCollection.Add(pPromenliva)
            oRpt.DataDefinition.ParameterFields("BrDok").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Sets three report parameters in turn: Podr, PrethVlez and PrethIzlez, each from its own
    ''' discrete value.
    ''' </summary>
    Public Sub KarticaArtLot(ByVal KolVl As Decimal, ByVal KolIzl As Decimal, ByVal sPodr As String)
        Dim pPodr As CrystalDecisions.Shared.ParameterDiscreteValue
        Dim pKolVl As CrystalDecisions.Shared.ParameterDiscreteValue
        Dim pKolIzl As CrystalDecisions.Shared.ParameterDiscreteValue
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pKolVl = New CrystalDecisions.Shared.ParameterDiscreteValue()
            pKolIzl = New CrystalDecisions.Shared.ParameterDiscreteValue
            pPodr = New CrystalDecisions.Shared.ParameterDiscreteValue()
            pPodr.Value = sPodr
            pvCollection.Clear()
            pvCollection.Add(pPodr)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)
            ' This clear stops the Podr value from also being applied to PrethVlez.
            pvCollection.Clear()
            ' ova vrednosti sa Aplekacija
            pKolVl.Value = KolVl
            pvCollection.Add(pKolVl)
            oRpt.DataDefinition.ParameterFields("PrethVlez").ApplyCurrentValues(pvCollection)

            ' The collection is cleared so that the PrethVlez value is not applied again to PrethIzlez.
            pvCollection.Clear()
            pKolIzl.Value = KolIzl
            pvCollection.Add(pKolIzl)
            oRpt.DataDefinition.ParameterFields("PrethIzlez").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    Public Sub Stavki(ByVal Stavki As String)
        Dim pPromenliva As CrystalDecisions.Shared.ParameterDiscreteValue
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pPromenliva = New CrystalDecisions.Shared.ParameterDiscreteValue()
            pPromenliva.Value = Stavki
            pvCollection.Clear()
            pvCollection.Add(pPromenliva)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    Public Sub Lokacija(ByVal Lokacija As String)
        Dim pPromenliva As CrystalDecisions.Shared.ParameterDiscreteValue
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pPromenliva = New CrystalDecisions.Shared.ParameterDiscreteValue()
            pPromenliva.Value = Lokacija
            pvCollection.Clear()
            pvCollection.Add(pPromenliva)
            oRpt.DataDefinition.ParameterFields("Lokacija").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' The table is added to dsTek only for the same output codes as the parameter setters. ADO.NET
    ''' rejects a table that already belongs to another DataSet, or one whose name is already in the
    ''' set.
    ''' </summary>
    Public Sub DodajTabela(ByVal dt As DataTable)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            dsTek.Tables.Add(dt)
        End If
    End Sub
    ''' <summary>
    ''' Sets the "Prikazi" report parameter for the same output codes.
    ''' </summary>
    Public Sub Prikazi(ByVal Prik As String)
        Dim pPromenliva As CrystalDecisions.Shared.ParameterDiscreteValue
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pPromenliva = New CrystalDecisions.Shared.ParameterDiscreteValue()
            ' Like the other setters, this one clears first, so only Prik is applied to
            ' "Prikazi".
            pvCollection.Clear()
            pPromenliva.Value = Prik
            pvCollection.Add(pPromenliva)
            oRpt.DataDefinition.ParameterFields("Prikazi").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Sets the "OznObr" report parameter from the given value.
    ''' </summary>
    Public Sub OznObr(ByVal OznObr As String)
        Dim pPromenliva As CrystalDecisions.Shared.ParameterDiscreteValue
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            pPromenliva = New CrystalDecisions.Shared.ParameterDiscreteValue()
            pPromenliva.Value = OznObr
            pvCollection.Clear()
            pvCollection.Add(pPromenliva)
            oRpt.DataDefinition.ParameterFields("OznObr").ApplyCurrentValues(pvCollection)
        End If
    End Sub
End Class
End Namespace
