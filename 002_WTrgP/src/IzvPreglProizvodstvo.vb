' Extends the shared report-preview form with production and service behaviour. It reacts to a
' clicked report row by choosing a follow-up action from the current stored procedure name, and it
' provides setters that push values into Crystal Reports parameters. Each setter acts only when
' sOutput is "E", "P" or "XLS". Each setter clears the shared pvCollection, fills it with
' ParameterDiscreteValue objects and applies them to named fields of oRpt, so the report must
' already be loaded and must define those parameter names. The drill-down reads sDatDokOd,
' sDatDokDo and sFazaRabNal, so these public fields need values before a row is clicked.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient
Imports System.Windows.Forms.Form

Public Class IzvPreglProizvodstvo

    Inherits WTrgP.IzvPreglOpst

    ''' <summary>
    ''' Start of the date range, kept as text and passed unchanged as the third argument to
    ''' IzvProizvodstvo.ServisKartArt by both specification drill-downs.
    ''' </summary>
    Public sDatDokOd As String
    ''' <summary>
    ''' End of the date range, passed as the fourth argument to ServisKartArt alongside sDatDokOd.
    ''' </summary>
    Public sDatDokDo As String
    ''' <summary>
    ''' Work-order phase code. "4" sends a clicked work order to the multi-option print menu, and
    ''' any other value, including the empty default, leads to the two-choice question. The value is
    ''' also forwarded to MeniAktSite.MeniAkt.
    ''' </summary>
    Public sFazaRabNal As String = ""

    ''' <summary>
    ''' Parameterless constructor used by the Windows Forms designer; it skips the base overload
    ''' that takes report and procedure names.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Passes the report file name, stored procedure, title, comment and author straight to the
    ''' base form; nothing production-specific is initialised here.
    ''' </summary>
    Public Sub New(ByVal ImeReport As String, _
                   ByVal ImeNaStoredProc As String, _
                   ByVal ReportNaslov As String, _
                   ByVal Komentar As String, _
                   ByVal Avtor As String)

        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor)

    End Sub

    ''' <summary>
    ''' Invoked by the base form with the zero-based row index and field name. The stored procedure
    ''' name is trimmed and lower-cased, and each literal is lower-cased with ToLower, so mixed-case
    ''' names still match. Any procedure not listed ends in the "Nema nareden izvestaj" message box.
    ''' </summary>
    Protected Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)

        Dim sStP As String = sImeStProc.ToLower.Trim
        Dim sIm As String = ImeNaPoleto.ToLower.Trim
        If sStP = "sp_Pregl_RabNal_Servis".ToLower _
        Or sStP = "sp_Pregl_RabNal_ZalraVel".ToLower _
        Or sStP = "sp_Kartica_Art_RabNal_Servis".ToLower _
        Or sStP = "sp_Kartica_Art_RabNal_Servis_Tros".ToLower Then
            ' The unit code and order number are read from the row as trimmed text. If either is
            ' empty, the branch does nothing and shows no message.
            Dim StrOe As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OeRab").ToString.Trim
            Dim BrNalVoString As String = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_RabN").ToString.Trim
            ' Defaults to Ne for the two article-card procedures and becomes Da only for the two
            ' work-order overview procedures. It is passed as the third argument of Msg.Norrelor.
            Dim DaliPregNal As DaNe = DaNe.Ne
            If sStP = "sp_Pregl_RabNal_Servis".ToLower _
            Or sStP = "sp_Pregl_RabNal_ZalraVel".ToLower Then DaliPregNal = DaNe.Da
            If StrOe <> "" And BrNalVoString.Trim <> "" Then
                ' A phase of "4" offers the full option list in IzborPecatiRabNal. Otherwise a
                ' True answer opens the service-intake action with "DirNal" plus the unit code,
                ' and any other answer prints the work order.
                If sFazaRabNal = "4" Then
                    IzborPecatiRabNal(StrOe, BrNalVoString, sFazaRabNal)
                Else
                    If Msg.Norrelor("izberi-opcija", "", DaliPregNal, True, "x-azur", "x-pregled") = True Then
                        MeniAktSite.MeniAkt("a-servis_rn_priem", "DirNal" & StrOe, BrNalVoString, sFazaRabNal, Me)
                    Else
                        IzvMater.PecRabNal("E", StrOe, BrNalVoString, "", DaNe.Ne, "D", TipObrazec.Faktura, "", "N", False)
                    End If
                End If
            End If
            '******************************************************************************************************
            'Servis kartica na artikl
            '******************************************************************************************************
        ElseIf sStP = "sp_Specif_RabNal_Servis".ToLower Then
            ' The row's article code is not trimmed here, unlike the work-order fields above. The
            ' card opens with output "G" over the sDatDokOd–sDatDokDo range.
            Dim SifArt As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Art").ToString
            IzvProizvodstvo.ServisKartArt("G", "", sDatDokOd, sDatDokDo, SifArt, "", DaNe.Da, DaNe.Da, "", "", "", False, False, "", "", "")

            '******************************************************************************************************
            'Servis specifikacija per art & + tros
            '******************************************************************************************************
        ElseIf sStP = "sp_Specif_RabNal_Servis_Tros".ToLower Then
            ' Identical to the plain specification call except that the twelfth argument is True
            ' instead of False. That argument is the only difference between the two specification
            ' branches.
            Dim SifArt As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Art").ToString
            IzvProizvodstvo.ServisKartArt("G", "", sDatDokOd, sDatDokDo, SifArt, "", DaNe.Da, DaNe.Da, "", "", "", True, False, "", "", "")

        Else
            MsgBox("Nema nareden izvestaj")
        End If
    End Sub

    ''' <summary>
    ''' Only Podreduvanje.PoDatNal changes anything. It replaces the first sort field with Datum_Otv
    ''' from the report's first table, so the report design must already contain at least one sort
    ''' field. Any other value keeps the designed sort.
    ''' </summary>
    Public Sub SpecRabNal(ByVal Podr As Podreduvanje)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            If Podr = Podreduvanje.PoDatNal Then
                Dim sTmp1 As FieldDefinition = oRpt.Database.Tables(0).Fields("Datum_Otv")
                oRpt.DataDefinition.SortFields(0).Field = sTmp1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts the date text with Konv.ObjVoDate before applying it to "Datum", then applies
    ''' KojIzv to the parameter of the same name.
    ''' </summary>
    Public Sub PvoTek(ByVal DatumOd As String, ByVal KojIzv As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim DateCursor As New ParameterDiscreteValue
            Dim StrCursor As New ParameterDiscreteValue
            ' pvCollection is a base-class field shared by every setter, so it is cleared before
            ' use to drop values left over from an earlier call.
            pvCollection.Clear()
            DateCursor.Value = Konv.ObjVoDate(DatumOd)
            pvCollection.Add(DateCursor)
            oRpt.DataDefinition.ParameterFields("Datum").ApplyCurrentValues(pvCollection)
            StrCursor.Value = KojIzv 'Polozba na materijalite 
            pvCollection.Add(StrCursor)
            oRpt.DataDefinition.ParameterFields("KojIzv").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Applies the grouping choice to "GroupBy" and the item flag to "Stavki".
    ''' </summary>
    Public Sub KaloRaz(ByVal GroupBy As String, ByVal SoStavki As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim StrCursor As New ParameterDiscreteValue
            Dim StrCursor1 As New ParameterDiscreteValue
            pvCollection.Clear()
            StrCursor.Value = GroupBy 'Kalkulativni razliki
            pvCollection.Add(StrCursor)
            oRpt.DataDefinition.ParameterFields("GroupBy").ApplyCurrentValues(pvCollection)
            StrCursor1.Value = SoStavki 'Kalkulativni razliki
            pvCollection.Add(StrCursor1)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as KaloRaz, but for the single parameter named "GrpBy".
    ''' </summary>
    Public Sub GrpBy(ByVal GroupBy As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim StrCursor As New ParameterDiscreteValue
            pvCollection.Clear()
            StrCursor.Value = GroupBy 'Kalkulativni razliki
            pvCollection.Add(StrCursor)
            oRpt.DataDefinition.ParameterFields("GrpBy").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    Public Sub KojIzv(ByVal KojIzv As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim StrCursor As New ParameterDiscreteValue
            pvCollection.Clear()
            StrCursor.Value = KojIzv 'Polozba na materijalite 
            pvCollection.Add(StrCursor)
            oRpt.DataDefinition.ParameterFields("KojIzv").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Writes the decimal to the "PotrosSur" parameter.
    ''' </summary>
    Public Sub Rand(ByVal PotrosSur As Decimal)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim DecimCursor As New ParameterDiscreteValue
            pvCollection.Clear()
            DecimCursor.Value = PotrosSur 
            pvCollection.Add(DecimCursor)
            oRpt.DataDefinition.ParameterFields("PotrosSur").ApplyCurrentValues(pvCollection)


        End If
    End Sub

    ''' <summary>
    ''' Writes the decimal to the "PriemSur" parameter.
    ''' </summary>
    Public Sub KonMeso(ByVal PriemSur As Decimal)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim DecimCursor As New ParameterDiscreteValue
            pvCollection.Clear()
            DecimCursor.Value = PriemSur
            pvCollection.Add(DecimCursor)
            oRpt.DataDefinition.ParameterFields("PriemSur").ApplyCurrentValues(pvCollection)


        End If

    End Sub

    Public Sub PrikVredn(ByVal PrikVredn As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim StrCursor As New ParameterDiscreteValue
            pvCollection.Clear()
            StrCursor.Value = PrikVredn 'Polozba na materijalite 
            pvCollection.Add(StrCursor)
            oRpt.DataDefinition.ParameterFields("PrikVredn").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' The coefficient keeps its Decimal type inside the discrete value even though the variable is
    ''' named like a string cursor.
    ''' </summary>
    Public Sub Koef(ByVal Koef As Decimal)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim StrCursor As New ParameterDiscreteValue
            pvCollection.Clear()
            StrCursor.Value = Koef 'Koeficientot 
            pvCollection.Add(StrCursor)
            oRpt.DataDefinition.ParameterFields("Koef").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sets the display option "PrikProd" and the two quantities "KolicV" and "AKolicV" in that
    ''' order.
    ''' </summary>
    Public Sub RandMeso(ByVal PrikProd As String, ByVal KolicV As Decimal, ByVal AKolicV As Decimal)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim StrCursor As New ParameterDiscreteValue
            Dim KolicVCursor As New ParameterDiscreteValue
            Dim AKolicVCursor As New ParameterDiscreteValue
            pvCollection.Clear()
            StrCursor.Value = PrikProd
            pvCollection.Add(StrCursor)
            oRpt.DataDefinition.ParameterFields("PrikProd").ApplyCurrentValues(pvCollection)
            pvCollection.Clear()
            KolicVCursor.Value = KolicV
            pvCollection.Add(KolicVCursor)
            oRpt.DataDefinition.ParameterFields("KolicV").ApplyCurrentValues(pvCollection)
            AKolicVCursor.Value = AKolicV
            pvCollection.Add(AKolicVCursor)
            oRpt.DataDefinition.ParameterFields("AKolicV").ApplyCurrentValues(pvCollection)


        End If
    End Sub

    ''' <summary>
    ''' Applies four decimals, counts and kilograms for inputs and outputs, to VlBr, IzlBr, VlKgr
    ''' and IzlKgr in that order.
    ''' </summary>
    Public Sub KartartMeso(ByVal VlBr As Decimal, ByVal IzlBr As Decimal, ByVal VlKgr As Decimal, ByVal IzlKgr As Decimal)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim VlBrCursor As New ParameterDiscreteValue
            Dim IzlBrCursor As New ParameterDiscreteValue
            Dim VlKgrCursor As New ParameterDiscreteValue
            Dim IzlKgrCursor As New ParameterDiscreteValue
            pvCollection.Clear()
            VlBrCursor.Value = VlBr
            pvCollection.Add(VlBrCursor)
            oRpt.DataDefinition.ParameterFields("VlBr").ApplyCurrentValues(pvCollection)
            IzlBrCursor.Value = IzlBr
            pvCollection.Add(IzlBrCursor)
            oRpt.DataDefinition.ParameterFields("IzlBr").ApplyCurrentValues(pvCollection)
            VlKgrCursor.Value = VlKgr
            pvCollection.Add(VlKgrCursor)
            oRpt.DataDefinition.ParameterFields("VlKgr").ApplyCurrentValues(pvCollection)
            IzlKgrCursor.Value = IzlKgr
            pvCollection.Add(IzlKgrCursor)
            oRpt.DataDefinition.ParameterFields("IzlKgr").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Applies the three carried-forward totals, previous input, output and amount, to the Preth*
    ''' parameters of an article service card.
    ''' </summary>
    Public Sub KartartServis(ByVal PrethVlez As Decimal, ByVal PrethIzlez As Decimal, ByVal PrethIznos As Decimal)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim PrethVlezCursor As New ParameterDiscreteValue
            Dim PrethIzlezCursor As New ParameterDiscreteValue
            Dim PrethIznosCursor As New ParameterDiscreteValue
            pvCollection.Clear()
            PrethVlezCursor.Value = PrethVlez
            pvCollection.Add(PrethVlezCursor)
            oRpt.DataDefinition.ParameterFields("PrethVlez").ApplyCurrentValues(pvCollection)
            PrethIzlezCursor.Value = PrethIzlez
            pvCollection.Add(PrethIzlezCursor)
            oRpt.DataDefinition.ParameterFields("PrethIzlez").ApplyCurrentValues(pvCollection)
            PrethIznosCursor.Value = PrethIznos
            pvCollection.Add(PrethIznosCursor)
            oRpt.DataDefinition.ParameterFields("PrethIznos").ApplyCurrentValues(pvCollection)

        End If

    End Sub

    ''' <summary>
    ''' The document date is applied as the raw string, with no conversion through Konv, unlike the
    ''' date in PvoTek.
    ''' </summary>
    Public Sub ListOtkup(ByVal EDB As String, ByVal DatDok As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim StrCursor As New ParameterDiscreteValue
            Dim DatumCursor As New ParameterDiscreteValue
            pvCollection.Clear()
            StrCursor.Value = EDB
            pvCollection.Add(StrCursor)
            oRpt.DataDefinition.ParameterFields("EDB").ApplyCurrentValues(pvCollection)
            DatumCursor.Value = DatDok
            pvCollection.Add(DatumCursor)
            oRpt.DataDefinition.ParameterFields("Datum_Dok").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    Public Sub PrikStavkiServZIK(ByVal PrikStavki As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim StrCursor As New ParameterDiscreteValue
            pvCollection.Clear()
            StrCursor.Value = PrikStavki
            pvCollection.Add(StrCursor)
            oRpt.DataDefinition.ParameterFields("PrikStavki").ApplyCurrentValues(pvCollection)
        End If

    End Sub

    ''' <summary>
    ''' Shows five options whose array index is also the action code. The chosen indices come back
    ''' in CollOpcii, and each one runs in the order returned, so several actions can run in one
    ''' pass. For example, choosing 0 and 3 first closes the order with today's date and then prints
    ''' it.
    ''' </summary>
    Private Sub IzborPecatiRabNal(ByVal wSifOe As String, ByVal wBrNal As String, _
                                  ByVal sFazaRabNal As String)
        Dim Opcii() As String
        ' Starts as an empty array, so the loop runs zero times when the chooser returns no
        ' selections.
        Dim CollOpcii() As Integer = {}
        Dim OpcVo As Integer
        Dim SifTipD, SifTipDStr As String
        Dim SifTipFakt As Integer

        ReDim Opcii(4)
        Opcii(0) = resTek.GetStrRob("zatvori")
        Opcii(1) = resTek.GetStrRob("p-faktura")
        Opcii(2) = resTek.GetStrRob("p-fisc")
        Opcii(3) = resTek.GetStrRob("p-rabnal")
        Opcii(4) = resTek.GetStrRob("x-azur")

        Dim ArrStr() As String = Opcii

        If Izbor.OpciiChk("prazen", ArrStr, CollOpcii) = True Then

            ' Guards the case where the chooser sets the array to Nothing rather than leaving it
            ' empty.
            If Not CollOpcii Is Nothing Then
                Dim i As Integer
                For i = 0 To CollOpcii.Length - 1
                    OpcVo = CollOpcii(i)
                    If OpcVo = 0 Then 'Zatvori rabotniot nalog
                        BazaRabN.ZatvoriRabNal(wSifOe, wBrNal, Date.Today)

                    ElseIf OpcVo = 1 Then 'Faktura
                        ' The invoice uses the document type from parameter "proiz_tipd_trosok",
                        ' and the work-order number doubles as the document number.
                        SifTipFakt = TekParam.ZemiInt("proiz_tipd_trosok")
                        SifTipD = SifTipFakt.ToString
                        IzvMater.FakturaKalkulacija("E", wSifOe, SifTipD, wBrNal, "", TipObrazec.Faktura, False, DaNe.Ne, 1, _
                                                    KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)

                    ElseIf OpcVo = 2 Then 'Fiskalna
                        ' The fiscal receipt reads the same "proiz_tipd_trosok" document type as
                        ' the invoice branch.
                        SifTipFakt = TekParam.ZemiInt("proiz_tipd_trosok")
                        SifTipDStr = SifTipFakt.ToString
                        CistoPecFisc(wSifOe, SifTipDStr, wBrNal)

                    ElseIf OpcVo = 3 Then 'Rabotna nalog
                        IzvMater.PecRabNal("E", wSifOe, wBrNal, "", DaNe.Ne, "D", TipObrazec.Faktura, "", "N", False)

                    ElseIf OpcVo = 4 Then
                        ' Opens the same service-intake action as the non-phase-4 path, forwarding
                        ' this method's phase argument.
                        MeniAktSite.MeniAkt("a-servis_rn_priem", "DirNal" & wSifOe, wBrNal, sFazaRabNal, Me)
                    End If
                Next i

            End If

        End If
    End Sub

    ''' <summary>
    ''' Chooses the fiscal printing route. An active fiscal driver calls FiscSmetka with an extra
    ''' True argument. Otherwise, in Kosovo, the document items are loaded through BazaDokr and sent
    ''' to FiskKS with the three codes converted to integers. Everywhere else the four-argument
    ''' FiscSmetka is called.
    ''' </summary>
    Private Shared Function CistoPecFisc(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrDok As String) As Boolean
        If FiskDriv.AktivenDriv = True Then
            IzvFiscGeneralen.FiscSmetka(wSifOe, wSifDok, wBrDok, False, True)
        ElseIf TekParam.DrzavaE = RegSet.Drzavi.Kosovo Then
            Dim bFisc As New BazaDokr
            Dim Stavr() As WTrgP.Stavr
            ' The unit, type and number are set on the BazaDokr object before reading Stavki, so
            ' the items come from that exact document.
            With bFisc
                .Sifra_oe = wSifOe
                .Sifra_dok = wSifDok
                .Broj_dok = wBrDok
                Stavr = .Stavki
            End With
            FiskKS.PecatiEdenDok(Konv.ObjVoInt(wSifOe), Konv.ObjVoInt(wSifDok), Konv.ObjVoInt(wBrDok), Stavr)
        Else : IzvFiscGeneralen.FiscSmetka(wSifOe, wSifDok, wBrDok, False)
        End If
    End Function

    ''' <summary>
    ''' Applies the weight flag to the "DaliTezina" parameter.
    ''' </summary>
    Public Sub DaliTezina(ByVal DaliTezina As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim StrCursor As New ParameterDiscreteValue
            pvCollection.Clear()
            StrCursor.Value = DaliTezina
            pvCollection.Add(StrCursor)
            oRpt.DataDefinition.ParameterFields("DaliTezina").ApplyCurrentValues(pvCollection)
        End If
    End Sub

End Class
