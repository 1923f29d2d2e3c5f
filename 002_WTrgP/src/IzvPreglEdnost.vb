' Handles picks and confirmations on a report grid, with the behaviour chosen by the name of its
' stored procedure. When a row is picked, SprovediOdNestoStoIzbra reads that row's key columns and
' either opens the matching document through a menu action or prints it. Confirmation saves the
' per-article quantities typed into the grid against the document held in gSifraOe, gSifraDok and
' gBrojDok. The remaining public methods write values into named parameters of the loaded Crystal
' report, or fill descriptions in the loaded data set, so oRpt, sOutput and dsTek must already be
' set when they are called.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

Public Class IzvPreglEdnost

    ''' <summary>
    ''' gSifraOe, gSifraDok and gBrojDok must identify the document before confirmation runs,
    ''' because VnesiStaPotv uses them as its only key.
    ''' </summary>
    Public gSifraOe As String = ""
    Public gGrupaOe As String = ""
    Public gKupuvacDobavuvac As KupuvacDobavuvac
    Public gKto As String = ""
    Public gFiltTab As FilterTabela = Nothing
    Public PrProm As Decimal
    Public sSifNal As String
    Public sBrNal As String
    Public sDatNal As String
    Public sDatDokOd As String
    Public sDatDokDo As String
    Public SifZa As String = ""
    Public gSifraDok As String = ""
    Public gBrojDok As String = ""

    Public Sub New(ByVal ImeReport As String, _
                   ByVal ImeNaStoredProc As String, _
                   ByVal ReportNaslov As String, _
                   ByVal Komentar As String, _
                   ByVal Avtor As String)
        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor)
    End Sub

    ''' <summary>
    ''' Chooses a branch by the stored procedure name, lower-cased and trimmed, so a name that
    ''' differs only in case or surrounding spaces takes the same branch. Each branch reads its keys
    ''' from row TekRedNulaBaziran of gTabelata, and the picked column name plays no part in the
    ''' choice.
    ''' </summary>
    Protected Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, _
                                                    ByVal ImeNaPoleto As String)
        Dim go As String = sImeStProc.ToLower.Trim
        Dim ime As String = ImeNaPoleto.ToLower.Trim
        Dim vo As New KojVirman

        ' The message at the end appears only while this is False. A branch that sets it and then
        ' exits stays silent.
        Dim bSprovedeno As Boolean = False

        ' An exception, such as a missing column or a failed open, is shown to the user and ends
        ' the pick without the "Nema nareden izvestaj" message.
        Try

            ' Sifra_Za "1" opens a Faktura only when Dolzi is nonzero, and "2" opens a Kalkulacija
            ' only when Pobaruva is nonzero. Any other combination leaves bSprovedeno False and
            ' ends in the no-report message. For example, Sifra_Za "1" with Dolzi 0 ends there.
            If go = "sp_izvzanaplata_ednost" Then
                Dim SifraZa As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_Za").ToString
                Dim SifraOE As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_OE").ToString
                Dim SifraDok As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_Dok").ToString
                Dim BrojDok As String = gTabelata.Rows(TekRedNulaBaziran)("Broj_Dok").ToString
                Dim Dolzi As Decimal = Konv.ObjVoDec(gTabelata.Rows(TekRedNulaBaziran)("Dolzi"))
                Dim Pobaruva As Decimal = Konv.ObjVoDec(gTabelata.Rows(TekRedNulaBaziran)("Pobaruva"))
                If SifraZa = "1" Then
                    If Dolzi <> 0 Then
                        IzvMater.FakturaKalkulacija("E", SifraOE, SifraDok, BrojDok, "", TipObrazec.Faktura, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                        bSprovedeno = True
                        Exit Sub
                    End If
                ElseIf SifraZa = "2" Then
                    If Pobaruva <> 0 Then
                        IzvMater.FakturaKalkulacija("E", SifraOE, SifraDok, BrojDok, "", TipObrazec.Kalkulacija, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                        bSprovedeno = True
                        Exit Sub
                    End If
                End If

            ElseIf go = "sp_amd_brz" Then
                Dim SifraZa As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_Za").ToString
                Dim SifraOE As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_OE").ToString
                Dim SifraDok As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_Dok").ToString
                Dim BrojDok As String = gTabelata.Rows(TekRedNulaBaziran)("Broj_Dok").ToString
                ' The default answer of the choice dialog comes from the def_vlez_vo_dok
                ' parameter: "D" makes it Da, and any other value keeps Ne.
                Dim CelDok As DaNe = DaNe.Ne
                If TekParam.ZemiStr("def_vlez_vo_dok") = "D" Then CelDok = DaNe.Da
                ' The branch is marked as handled before the key check, so a row with an empty
                ' Sifra_OE exits without any message.
                bSprovedeno = True
                If SifraOE = "" Then Exit Sub
                ' A True answer opens the document through the menu action, with "DirNal" put in
                ' front of the unit code. Otherwise the document is printed below.
                If Msg.Norrelor("izberi-opcija", "", CelDok, True, "x-azur", "x-pregled") Then
                    MeniAktSite.MeniAkt("a-matdok", "DirNal" & SifraOE, SifraDok, BrojDok, Me)
                    Exit Sub
                End If
                ' Only Sifra_Za "2" prints a Kalkulacija. Every other value, including an empty
                ' one, prints a Faktura.
                If SifraZa = "2" Then
                    IzvMater.FakturaKalkulacija("E", SifraOE, SifraDok, BrojDok, "", TipObrazec.Kalkulacija, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                Else
                    IzvMater.FakturaKalkulacija("E", SifraOE, SifraDok, BrojDok, "", TipObrazec.Faktura, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                End If
                Exit Sub

            ElseIf go = "sp_otkupnalista" _
            OrElse go = "sp_otkupnalista_isplatna" Then
                Dim SifraOE As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_OE").ToString
                Dim SifraDok As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_Dok").ToString
                Dim BrojDOk As String = gTabelata.Rows(TekRedNulaBaziran)("Broj_Dok").ToString
                bSprovedeno = True
                If SifraOE = "" Then Exit Sub
                ' This is the same choice as in the branch above, but the dialog default is fixed
                ' to Da.
                If Msg.Norrelor("izberi-opcija", "", DaNe.Da, True, "x-azur", "x-pregled") Then
                    MeniAktSite.MeniAkt("a-otkup", "DirNal" & SifraOE, SifraDok, BrojDOk, Me)
                    Exit Sub
                End If
                ' This printout takes integer keys, so the three text values are converted here.
                IzvOtkup.OtkupnaBeleska("E", Konv.ObjVoInt(SifraOE), Konv.ObjVoInt(SifraDok), Konv.ObjVoInt(BrojDOk))

            ElseIf go = "sp_sporedbastastapotv" Then
                Dim SifraOE As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_OE").ToString
                Dim SifraDok As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_Dok").ToString
                Dim BrojDok As String = gTabelata.Rows(TekRedNulaBaziran)("Broj_Dok").ToString
                bSprovedeno = True
                ' All three keys are required, and if any of them is empty the pick ends silently.
                If SifraOE = "" OrElse SifraDok = "" OrElse BrojDok = "" Then Exit Sub
                IzvEdnost.ProvPriemStav("G", SifraOE, SifraDok, BrojDok)

            ElseIf go = "sp_list_vozila" Then
                ' The vehicle code is read from the Sifra_Art column.
                Dim SifraVozilo As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_Art").ToString
                bSprovedeno = True
                If SifraVozilo.Trim = "" Then
                    MsgBox("Nema odbrano vozilo")
                    Exit Sub
                End If
                If Msg.Norrelor("izberi-opcija", "", DaNe.Ne, True, "x-azur", "x-pregled") Then
                    MeniAktSite.MeniAkt("a-vozila", "DirNal" & SifraVozilo, "", Nothing, Me)
                    Exit Sub
                End If
                UnvForsSer.IzborPecati(SifraVozilo)

            ElseIf go = "sp_pregledkrediti" _
            OrElse go = "sp_pregledkrediti_rati" _
            OrElse go = "sp_pregledkrediti_opsiren" _
            OrElse go = "sp_kreditispecifikacija" _
            OrElse go = "sp_krediti_skalanadatumi" Then
                ' All five credit procedures share this branch, so each must return Broj_Kredit
                ' and Sifra_Oe columns.
                Dim brKred As String = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran)("Broj_Kredit"))
                Dim SifOE As String = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran)("Sifra_Oe"))
                bSprovedeno = True
                If brKred.Trim = "" Then
                    MsgBox("Nema odbran kredit")
                    Exit Sub
                End If
                If Msg.Norrelor("izberi-opcija", "", DaNe.Ne, True, "x-azur", "x-pregled") Then
                    ' Unlike the other branches, no owning form is passed here. "I" goes where the
                    ' other branches pass Sifra_Dok.
                    MeniAktSite.MeniAkt("a-kredit", "DirNal" & SifOE, "I", brKred, Nothing)
                    Exit Sub
                End If

                ' The three form names offered for printing come from resource strings, so their
                ' text follows resTek.
                Dim obrazci() As String = {resTek.GetStrRob("dogovor") _
                                           , resTek.GetStrRob("opomena") _
                                           , resTek.GetStrRob("kart-za-kredit")}

                UnvFunkcii.ProbajPecatiDokument(TipObrazec.Dogovor, obrazci, SifOE, "", brKred)

            ElseIf go = "sp_anal_matdok_potipdok" Then
                Dim Vlez_Izlez As String = gTabelata.Rows(TekRedNulaBaziran)("VlIzl").ToString
                Dim SifraOe As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_OE").ToString
                Dim SifraDok As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_Dok").ToString
                Dim BrojDok As String = gTabelata.Rows(TekRedNulaBaziran)("Broj_Dok").ToString
                bSprovedeno = True
                ' VlIzl "V" prints a Kalkulacija, and any other value prints a Faktura.
                If Vlez_Izlez = "V" Then
                    IzvMater.FakturaKalkulacija("E", SifraOe, SifraDok, BrojDok, "", TipObrazec.Kalkulacija, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                Else
                    IzvMater.FakturaKalkulacija("E", SifraOe, SifraDok, BrojDok, "", TipObrazec.Faktura, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                End If
                Exit Sub


            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try

        If bSprovedeno = False Then
            MsgBox("Nema nareden izvestaj")
        End If

    End Sub

    ''' <summary>
    ''' Confirmation does work only for sp_sporedbastastapotvpoart. The name is compared lower-cased
    ''' and trimmed.
    ''' </summary>
    Protected Overrides Sub CistoSprovediPotvrda()
        Dim go As String = sImeStProc.ToLower.Trim
        If go = "sp_sporedbastastapotvpoart" Then
            VnesiStaPotv()
        Else
            MsgBox("Nema sto da se raboti pri potvrda")
        End If
    End Sub

    ''' <summary>
    ''' Collects each grid row with a non-empty Sifra_Art and a nonzero KolicPotv into ArtKol. It
    ''' then replaces the saved quantities of the keyed document, reports the outcome and offers a
    ''' printout.
    ''' </summary>
    Private Sub VnesiStaPotv()
        ' ArtKol starts with 101 slots, indices 0 to 100, and grows by 50 whenever the next index
        ' passes the upper bound. For example, the 102nd kept row, at index 101, raises MaxEl to
        ' 150.
        Dim MaxEl As Integer = 100
        Dim BrMater As Integer = -1
        Dim ArtKol(MaxEl) As ArtKolic

        Dim Zapisi As Integer

        ' The loop stops at Count - 2, so the last row of the table is never read.
        For Zapisi = 0 To gTabelata.Rows.Count - 2
            Dim SifraArt As String = gTabelata.Rows(Zapisi)("Sifra_Art").ToString.Trim
            If SifraArt <> "" Then
                Dim Kolic As Decimal = 0
                ' A KolicPotv that cannot be converted leaves Kolic at 0, so that row is skipped
                ' rather than failing the whole confirmation.
                Try
                    Kolic = Konv.ObjVoDec(gTabelata.Rows(Zapisi)("KolicPotv"))
                Catch
                End Try
                If Kolic <> 0 Then
                    BrMater = BrMater + 1
                    If BrMater > MaxEl Then
                        MaxEl = MaxEl + 50
                        ReDim Preserve ArtKol(MaxEl)
                    End If
                    With ArtKol(BrMater)
                        .Sifra_Art = SifraArt
                        .Kolic = Kolic
                    End With
                End If
            End If
        Next Zapisi

        ' Trims the array to the kept rows. Three kept rows give BrMater 2 and indices 0 to 2,
        ' while no kept rows give BrMater -1 and an empty array.
        MaxEl = BrMater
        ReDim Preserve ArtKol(MaxEl)
        Dim Poraka As String = ""
        Dim PorakaGreska As String = ""

        ' Nothing is written when no row was kept, and the message below then says there is
        ' nothing to enter.
        If BrMater > -1 Then
            Dim tran As SqlTransaction
            tran = cn.BeginTransaction
            ' The delete and the save share one transaction. If either fails, both are rolled
            ' back, and PorakaGreska carries the reason.
            If BazaTenokStaPotv.BrisiCenGlava(gSifraOe, gSifraDok, gBrojDok, tran, PorakaGreska) Then
                If BazaTenokStaPotv.ZacuvajStaPotv(gSifraOe, gSifraDok, gBrojDok, ArtKol, tran, PorakaGreska) Then
                    tran.Commit()
                    ' Poraka is set only after a commit, so below it decides between the success
                    ' path and the failure path.
                    Poraka = "Dokument " & gSifraOe & "-" & gSifraDok & "/" & gBrojDok & vbCr
                Else
                    tran.Rollback()
                End If
                ' The status change runs after both a commit and a rollback of the save, but not
                ' when the delete has already failed.
                BazaTenokStaPotv.SmeniStat(gSifraOe, gSifraDok, gBrojDok, PorakaGreska)
            Else
                tran.Rollback()
            End If
        End If

        ' On failure the collected error text is shown. No error and no commit means no row was
        ' kept.
        If Poraka = "" AndAlso PorakaGreska <> "" Then
            MsgBox("Ne e vneseno (" & PorakaGreska & ")")
        ElseIf Poraka = "" Then
            MsgBox("Nema sto da se vnese")
        Else
            MsgBox(Poraka)
            Dim Kolku As Integer = 1
            Dim Izlez As String = "D"
            Dim Pec As String = "P"
            ' If the user confirms the choice, Izlez "N" switches the printout to "E", and any
            ' other value keeps "P".
            If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", Kolku, "m-def3kade", Izlez) Then
                If Izlez = "N" Then Pec = "E"
                IzvEdnost.ProvPriemStav(Pec, gSifraOe, gSifraDok, gBrojDok)
            End If
            ' Sends an Escape keystroke to whichever window has focus after the message and
            ' printout.
            SendKeys.Send(Chr(27))
        End If
    End Sub

    ' O P E R A T I V A
    Public Sub Opis12(ByVal Opis1 As String, ByVal Opis2 As String)
        ' Parameters are set only for the outputs "E", "P" and "XLS", and for any other output the
        ' call does nothing. The shared pvCollection is cleared before each value, so each
        ' parameter receives only its own value.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pv As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim pv1 As New CrystalDecisions.Shared.ParameterDiscreteValue
            pvCollection.Clear()
            pv.Value = Opis1
            pvCollection.Add(pv)
            oRpt.DataDefinition.ParameterFields("Opis1").ApplyCurrentValues(pvCollection)
            pvCollection.Clear()
            pv1.Value = Opis2
            pvCollection.Add(pv1)
            oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    Public Sub GrpBy(ByVal GrpBy As String)
        ' Uses the same output check and clearing as Opis12, but the value goes into the report's
        ' GrpBy parameter.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pv As New CrystalDecisions.Shared.ParameterDiscreteValue
            pvCollection.Clear()
            pv.Value = GrpBy
            pvCollection.Add(pv)
            oRpt.DataDefinition.ParameterFields("GrpBy").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    Public Sub PreglPrivil()
        Dim resMeni As ResN = ResNasi.ResMeniDaj
        ' Overwrites Opis in every row of the first table of dsTek with the menu resource text
        ' keyed by the trimmed Operacija value.
        For i As Integer = 0 To dsTek.Tables(0).Rows.Count - 1
            dsTek.Tables(0).Rows(i)("Opis") = _
            resMeni.GetStrRob(Konv.ObjVoStr(dsTek.Tables(0).Rows(i)("Operacija")).Trim)
        Next i
    End Sub

    ' O P E R A T I V A
    Public Sub Orient(ByVal sOrient As String)
        ' Follows the same output check and clearing pattern, this time for the Orient parameter.
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim pv As New CrystalDecisions.Shared.ParameterDiscreteValue
            pvCollection.Clear()
            pv.Value = sOrient
            pvCollection.Add(pv)
            oRpt.DataDefinition.ParameterFields("Orient").ApplyCurrentValues(pvCollection)
        End If
    End Sub

End Class
