''' <summary>
''' Opens follow-up views from a selected report row, using the stored procedure name to choose
''' which gTabelata columns to read and what to open. Depending on Sifra_Za, VlIzl or the
''' Dolzi/Pobaruva amounts, it opens a Faktura or Kalkulacija form. After a Msg.Norrelor choice, it
''' opens an editing screen through MeniAktSite.MeniAkt, or a print or preview instead. Only unknown
''' procedures, and sp_izvzanaplata_ednost rows without a matching code or nonzero amount, end in
''' the no-report message, and exceptions show their text instead. Opis12 sets the Opis1 and Opis2
''' report parameters for E, P or XLS output.
''' </summary>
Public Class IzvPreglDM5

    ' Pokazuvac da se *obrabotuva* selektiranata stavka od treto (posredno) pole

    Public gSifraOe As String = ""
    Public gGrupaOe As String = ""

    Public gKupuvacDobavuvac As KupuvacDobavuvac

    ' Pokazuvac za tekst za vnes pri formiranje/stornirnaje nadokna

    Public gKto As String = ""

    ' Tekovna sostojba na zadadeni filter
    Public gFiltTab As IzvPreglOpst.FilterTabela = Nothing

    ' Procent za provizija koj se koristi za predvnesuvanje vo fakturi

    Public PrProm As Decimal

    ' Pomosni promenlivi

    Public sSifNal, sBrNal, sDatNal As String

    Public sDatDokOd, sDatDokDo As String


    Public SifZa As String = ""

    Public Sub New(ByVal ImeReport As String, _
                   ByVal ImeNaStoredProc As String, _
                   ByVal ReportNaslov As String, _
                   ByVal Komentar As String, _
                   ByVal Avtor As String)

        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor)

    End Sub

    Protected Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)

        ' Za ovoj slucaj izvr{uvanjeto go prevzemame tuka

        Dim sp, pole As String
        sp = sImeStProc.ToLower.Trim
        pole = ImeNaPoleto.ToLower.Trim

        Dim ImaUslov As Boolean = False
        Dim Dolzi, Pobaruva As Decimal
        Dim sSifZa, sSifDok, sBrDok, sVlIzl, sSifOe, sSifArt, sSerBr, sKsBr, sVlVoKsBr, sIznosCen, sSifMest, sImeMat As String
        Dim AliPreFakt As DaNe

        Try
            If sp = "sp_izvzanaplata_ednost" Then
                sSifZa = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Za").ToString
                sSifOe = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OE").ToString
                sSifDok = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Dok").ToString
                sBrDok = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Dok").ToString
                Dolzi = Konv.ObjVoDec(gTabelata.Rows(TekRedNulaBaziran).Item("Dolzi"))
                Pobaruva = Konv.ObjVoDec(gTabelata.Rows(TekRedNulaBaziran).Item("Pobaruva"))
                If sSifZa = "1" Then
                    If Dolzi <> 0 Then
                        FakturaKalkulacija("E", sSifOe, sSifDok, sBrDok, "", TipObrazec.Faktura, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                        ImaUslov = True
                        Exit Sub
                    End If
                ElseIf sSifZa = "2" Then
                    If Pobaruva <> 0 Then
                        FakturaKalkulacija("E", sSifOe, sSifDok, sBrDok, "", TipObrazec.Kalkulacija, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                        ImaUslov = True
                        Exit Sub
                    End If
                End If
            ElseIf (sp = "sp_amd_brz") Then
                sSifZa = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Za").ToString
                sSifOe = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OE").ToString
                sSifDok = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Dok").ToString
                sBrDok = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Dok").ToString
                AliPreFakt = DaNe.Ne
                If TekParam.ZemiStr("def_vlez_vo_dok") = "D" Then
                    AliPreFakt = DaNe.Da
                End If
                ImaUslov = True
                If sSifOe = "" Then Exit Sub
                If Msg.Norrelor("izberi-opcija", "", AliPreFakt, True, "x-azur", "x-pregled") Then
                    MeniAktSite.MeniAkt("a-matdok", "DirNal" & sSifOe, sSifDok, sBrDok, Me)
                ElseIf sSifZa = "2" Then
                    FakturaKalkulacija("E", sSifOe, sSifDok, sBrDok, "", TipObrazec.Kalkulacija, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                Else
                    FakturaKalkulacija("E", sSifOe, sSifDok, sBrDok, "", TipObrazec.Faktura, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                End If
            ElseIf sp = "sp_otkupnalista" OrElse sp = "sp_otkupnalista_isplatna" Then
                sSifOe = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OE").ToString
                Dim sSifDokOt, sBrDokOt As String
                sSifDokOt = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Dok").ToString
                sBrDokOt = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Dok").ToString
                ImaUslov = True
                If sSifOe = "" Then Exit Sub
                If Msg.Norrelor("izberi-opcija", "", DaNe.Da, True, "x-azur", "x-pregled") Then
                    MeniAktSite.MeniAkt("a-otkup", "DirNal" & sSifOe, sSifDokOt, sBrDokOt, Me)
                Else
                    OtkupnaBeleska("E", Konv.ObjVoInt(sSifOe), Konv.ObjVoInt(sSifDokOt), Konv.ObjVoInt(sBrDokOt))
                End If

            ElseIf sp = "sp_list_vozila" Then
                Dim SifArt As String
                SifArt = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Art").ToString
                ImaUslov = True
                If SifArt.Trim = "" Then
                    MsgBox("Nema odbrano vozilo")
                    Exit Sub
                End If

                Dim Pat As String = "DirNal" & SifArt
                If Msg.Norrelor("izberi-opcija", "", DaNe.Ne, True, "x-azur", "x-pregled") Then
                    MeniAktSite.MeniAkt("a-vozila", Pat, "", Nothing, Me)
                Else
                    UnvForsSer.IzborPecati(SifArt)
                End If

            ElseIf sp = "sp_pregledkrediti" _
                OrElse sp = "sp_pregledkrediti_rati" _
                OrElse sp = "sp_pregledkrediti_opsiren" _
                OrElse sp = "sp_kreditispecifikacija" _
                OrElse sp = "sp_krediti_skalanadatumi" Then
                Dim brKred, SifraOe As String
                brKred = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Kredit"))
                SifraOe = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Oe"))

                ImaUslov = True
                If brKred.Trim = "" Then
                    MsgBox("Nema odbran kredit")
                    Exit Sub
                End If

                Dim Pat As String = "DirNal" & SifraOe
                If Msg.Norrelor("izberi-opcija", "", DaNe.Ne, True, "x-azur", "x-pregled") Then
                    MeniAktSite.MeniAkt("a-kredit", Pat, "I", brKred, Nothing)
                Else
                    Dim ArrUligi() As String = {modPrv.resTek.GetStrRob("dogovor"), modPrv.resTek.GetStrRob("opomena"), modPrv.resTek.GetStrRob("kart-za-kredit")}
                    UnvFunkcii.ProbajPecatiDokument(TipObrazec.Dogovor, ArrUligi, SifraOe, "", brKred)
                End If

            ElseIf sp = "sp_anal_matdok_potipdok" Then
                Dim VlIzl As String

                VlIzl = gTabelata.Rows(TekRedNulaBaziran).Item("VlIzl").ToString
                sSifOe = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OE").ToString
                sSifDok = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Dok").ToString
                sBrDok = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Dok").ToString
                ImaUslov = True

                If VlIzl = "V" Then
                    FakturaKalkulacija("E", sSifOe, sSifDok, sBrDok, "", TipObrazec.Kalkulacija, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                Else
                    FakturaKalkulacija("E", sSifOe, sSifDok, sBrDok, "", TipObrazec.Faktura, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                End If

            End If
        Catch exc As Exception
            MsgBox(exc.Message)
            ImaUslov = True
        End Try

        If Not ImaUslov Then
            MsgBox("Nema nareden izvestaj")
        End If

    End Sub

    Public Sub Opis12(ByVal Opis1 As String, ByVal Opis2 As String)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim OpisDiskValue1, OpisDiskValue2 As New CrystalDecisions.Shared.ParameterDiscreteValue

            OpisDiskValue1.Value = Opis1
            pvCollection.Add(OpisDiskValue1)
            oRpt.DataDefinition.ParameterFields("Opis1").ApplyCurrentValues(pvCollection)

            pvCollection.Clear()
            OpisDiskValue2.Value = Opis2
            pvCollection.Add(OpisDiskValue2)
            oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)

        End If

    End Sub

End Class
