' Handles a choice on a row of a project review grid, letting the user open, copy or print that
' row's document. For the two project procedures the override reads the row's document keys from
' gTabelata, asks for an option through Izbor.OpciiGrpRes, and then either launches the external
' wTrgAux5.exe through VikniNadvRutina, copies the document to another project through a dialog
' and KopirajDok, or prints a form through IzvMater. ZatvGridKogaIzbraNesto tells the grid whether
' to close afterwards: it is reset to False first and set True only after a launch or a completed
' copy. VikniNadvRutina builds its command line from ParamBaza and ParamDok.
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports WpfTrg

Public Class IzvPreglProekt

    Sub New(ByVal ImeReport As String, ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String)
        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor)
    End Sub

    Public gSifraOe As String = ""
    Public gGrupaOe As String = ""
    Public gFiltTab As IzvPreglOpst.FilterTabela = Nothing
    Public sSifNal As String
    Public sBrNal As String
    Public sDatNal As String
    Public dDatDokOd As DateTime
    Public dDatDokDo As DateTime
    ''' <summary>
    ''' Acts only for sp_proekt_pregl_art and sp_proekt_pregl_dok. Any other procedure leaves
    ''' fPostoi False and ends in the "Nema nareden izvestaj" message. An exception shows its own
    ''' message instead.
    ''' </summary>
    Protected Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)
        Dim fPostoi As Boolean
        Dim sNazPoleStProc As String
        Dim sNazPole As String

        sNazPoleStProc = Me.sImeStProc.ToLower.Trim
        sNazPole = ImeNaPoleto.ToLower.Trim
        fPostoi = False
        ' dDatDokDo is reset to today on every call, before the procedure name is checked, so a
        ' value set by a caller does not survive a choice.
        Me.dDatDokDo = Today

        Try
            Dim wSifOE As String, wSifDok As String, wBrDok As String, wFraNar As String, wSifProekt As String, wSifKup As String
            Dim wPlakOpis As String, wSifKupProekt As String, wVlIzl As String, wPodTipNar As String, wPrik As String
            Dim wPrikD As DaNe, wPrikK As DaNe, wPrikOst As DaNe

            If sNazPoleStProc = "sp_proekt_pregl_art" Or sNazPoleStProc = "sp_proekt_pregl_dok" Then

                ' Each column is read through Konv.ObjVoStr; the row must contain every one of
                ' these columns, or DataRow.Item throws and the catch below shows that message.
                wSifOE = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OE"))
                wSifDok = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Dok"))
                wBrDok = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Dok"))
                wFraNar = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran).Item("FraNar"))
                wSifKup = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Kup"))
                wSifProekt = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Proekt"))
                wVlIzl = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran).Item("VlIzl"))
                wPrik = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran).Item("Obrazec"))
                wPodTipNar = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran).Item("PodTipNar")) 'Ova e vistinski tipot na proektot (tip narabotka) pa ne treba da se zema od wFraNar
                wSifKupProekt = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Kup_Proekt"))
                ' A row without its own project customer falls back to the document's customer; if
                ' both are empty, ParamDok leaves DKup out.
                If wSifKupProekt = "" Then wSifKupProekt = wSifKup
                wPlakOpis = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran).Item("PlakOpis"))
                wPrikD = DaNe.Ne : wPrikK = DaNe.Ne : wPrikOst = DaNe.Ne

                Dim Tekst(2) As String
                Tekst(0) = "x-vlezi-vo-dok"
                Tekst(1) = "x-pregled-dok"
                Tekst(2) = "x-kopiraj-dok"
                Dim i As Integer
                ' i starts at 2 and goes to Izbor.OpciiGrpRes with the three option texts; the
                ' Select below acts on whatever i holds after that call.
                i = 2
                Call Izbor.OpciiGrpRes("izberi-opcija", Tekst, i)
                ZatvGridKogaIzbraNesto = False
                ' Case 0 does nothing, 1 launches the editor, 3 runs the copy dialog, and every
                ' other value, 2 included, prints the document.
                Select Case i
                    Case 0
                    Case 1
                        ' wPodTipNar is passed as the document kind and True as the all-dates
                        ' flag, so the editor receives DDatumDo=SITE and Today is not used.
                        Call VikniNadvRutina("EditDok", wSifOE, wSifDok, wBrDok, wFraNar, wSifProekt, wSifKupProekt, wPodTipNar, Today, True)
                        ZatvGridKogaIzbraNesto = True
                    Case 3
                        Dim wef As New NorrelorProektPodatoci("a-qwe", "", "1", resTek.GetStrRob("copy-vo-nov-dok"))
                        wef.ShowDialog()
                        Dim wSifKupNovo As String = BazaProekt.Sifra_Kup_Daj(wSifProekt)
                        If wef.Izbra Then
                            Dim wDokNar As BazaTenokGrDok.GrDokStru = wef.DokNarIzbran
                            Dim wSifDokNovo As String = "1"
                            Dim wTipNarNovo As String = "N"
                            ' Without a chosen document the copy stops with "Nepoznata opcija"; if
                            ' the dialog closes without a choice nothing happens and the grid
                            ' stays open.
                            If wDokNar.ImaPodatok Then
                                wSifDokNovo = wDokNar.Sifra_DokNar.ToString
                                ' A source marked "D" becomes type "F" in the copy and anything
                                ' else becomes "N"; e.g. Dok_Ili_Nar "D" with Sifra_DokNar 7 gives
                                ' wSifDokNovo "7" and wTipNarNovo "F".
                                If wDokNar.Dok_Ili_Nar = "D" Then
                                    wTipNarNovo = "F"
                                Else
                                    wTipNarNovo = "N"
                                End If
                                Dim wSifProektNovo As String = wef.txtProekt.Text.Trim
                                Dim wSifKupNovoP As String = BazaProekt.Sifra_Kup_Daj(wSifProektNovo)
                                Dim wSifOENovo As String = wef.txtSifOe.Text.Trim
                                ' An empty OE box keeps the row's own OE for the copy.
                                If wSifOENovo = "" Then wSifOENovo = wSifOE
                                Dim wDatumDokNovo As DateTime = Today
                                ' Exit Select leaves the grid open, but execution continues after
                                ' End Select, so fPostoi is still set True and no second message
                                ' appears.
                                If wSifProektNovo = "" Then
                                    MsgBox("Ne e vnesen PROEKT")
                                    Exit Select
                                End If
                                Call KopirajDok(wSifOE, wSifDok, wBrDok, wFraNar, wSifOENovo, wSifDokNovo, wTipNarNovo, wSifProektNovo, wSifKupNovoP, _
                                                                                                               wDatumDokNovo, wPodTipNar, True, True)
                                ZatvGridKogaIzbraNesto = True
                            Else
                                MsgBox("Nepoznata opcija")
                            End If
                        End If
                    Case Else
                        ' When ProektPoz is "D", PodTipNar "S" prints through PecSituacija by
                        ' project; any other kind prints through PecProekt by document.
                        If TekParam.ProektPoz = "D" Then
                            If wPodTipNar = "S" Then
                                IzvMater.PecSituacija("E", wSifProekt, wPlakOpis)
                            Else
                                IzvMater.PecProekt("E", wSifOE, wSifDok, wBrDok, False)
                            End If
                        Else
                            ' Otherwise the form follows FraNar, then VlIzl: "N" uses Ponuda, "F"
                            ' uses FakturaPonuda, VlIzl "V" uses FakturaKalkulacija with
                            ' Kalkulacija, and any other row FakturaKalkulacija with Faktura.
                            If wFraNar = "N" Then
                                ' Obrazec makes exactly one of the three show flags Da: "C" sets
                                ' wPrikD, "K" wPrikK, anything else wPrikOst; e.g. "K" passes Ne,
                                ' Ne, Ne, Da, Ne as the last five arguments.
                                If wPrik = "C" Then
                                    wPrikD = DaNe.Da
                                ElseIf wPrik = "K" Then
                                    wPrikK = DaNe.Da
                                Else
                                    wPrikOst = DaNe.Da
                                End If
                                IzvMater.Ponuda("E", wSifOE, wSifDok, wBrDok, False, "", wPrikD, DaNe.Ne, DaNe.Ne, wPrikK, wPrikOst)

                            ElseIf wFraNar = "F" Then ' Faktura
                                ' Obrazec "K" selects PonudaKolic, "C" selects PonudaCena, and any
                                ' other value keeps plain Ponuda.
                                Dim wTipPonuda As TipObrazec = TipObrazec.Ponuda
                                If wPrik = "K" Then
                                    wTipPonuda = TipObrazec.PonudaKolic
                                ElseIf wPrik = "C" Then
                                    wTipPonuda = TipObrazec.PonudaCena
                                End If
                                Call IzvMater.FakturaPonuda("E", wSifOE, wSifDok, wBrDok, wTipPonuda, False, 1, DaNe.Ne, DaNe.Da)

                            ElseIf wVlIzl = "V" Then
                                IzvMater.FakturaKalkulacija("E", wSifOE, wSifDok, wBrDok, "", TipObrazec.Kalkulacija, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)

                            Else
                                IzvMater.FakturaKalkulacija("E", wSifOE, wSifDok, wBrDok, "", TipObrazec.Faktura, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)

                            End If
                        End If
                End Select
                fPostoi = True
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try

        If Not fPostoi Then MsgBox("Nema nareden izvestaj")
    End Sub
    ''' <summary>
    ''' Starts wTrgAux5.exe from the folder in the aux5_path setting, with that folder as working
    ''' directory, and returns at once without waiting for the program to end. The command line is
    ''' ParamBaza, then KodOper, then ParamDok; an error from Start, such as a missing program, is
    ''' shown as a message and not passed on.
    ''' </summary>
    Public Shared Sub VikniNadvRutina(ByVal wKodOper As String, ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrDok As String, ByVal wFraNar As String, ByVal wSifProekt As String, ByVal wSifKup As String, ByVal wVidDok As String, ByVal wDatumDo As DateTime, ByVal wSiteDat As Boolean)
        Dim path As String = TekParam.ZemiStr("aux5_path").Trim
        Dim tekExe As String = path & "\" & "wTrgAux5.exe"
        Dim tekArgumenti As String
        tekArgumenti = ParamBaza() & " KodOper=" & wKodOper & " " & ParamDok(wSifOe, wSifDok, wBrDok, wFraNar, wSifProekt, wSifKup, wVidDok, wDatumDo, wSiteDat)

        Try
            Dim procForm As New System.Diagnostics.Process
            procForm.StartInfo.FileName = tekExe
            procForm.StartInfo.WorkingDirectory = path
            procForm.StartInfo.Arguments = tekArgumenti
            procForm.Start()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Server and database names come from shared values outside this class; the result begins with
    ''' a space so it can be placed first on the command line.
    ''' </summary>
    Private Shared Function ParamBaza() As String
        ParamBaza = " S=" & ImeNaSQLServerot & " B=" & ImeNaBazata
    End Function
    ''' <summary>
    ''' DFraNar is always written, DOrg and DTip only when not empty, and DBroj, DProekt and DKup
    ''' only when neither empty nor "0". Example: FraNar "N", OE "1", Dok "5", Broj "0", Proekt
    ''' "12", Kup "", VidDok "S", SiteDat True gives " DFraNar=N DOrg=1 DTip=5 DProekt=12 DVidDok=S
    ''' DPoz=D DDatumDo=SITE".
    ''' </summary>
    Private Shared Function ParamDok(ByVal wSifOe As String, _
                                    ByVal wSifDok As String, ByVal wBrDok As String, ByVal wFraNar As String, ByVal wSifProekt As String, _
                                    ByVal wSifKup As String, ByVal wVidDok As String, ByVal wDatumDo As DateTime, ByVal wSiteDat As Boolean) As String
        ParamDok = " DFraNar=" & wFraNar
        If wSifOe <> "" Then ParamDok &= " DOrg=" & wSifOe
        If wSifDok <> "" Then ParamDok &= " DTip=" & wSifDok
        If wBrDok <> "" AndAlso wBrDok <> "0" Then ParamDok &= " DBroj=" & wBrDok
        If wSifProekt <> "" AndAlso wSifProekt <> "0" Then ParamDok &= " DProekt=" & wSifProekt
        If wSifKup <> "" AndAlso wSifKup <> "0" Then ParamDok &= " DKup=" & wSifKup
        If wVidDok <> "" Then
            ParamDok &= " DVidDok=" & wVidDok
            If wVidDok = "S" OrElse wVidDok = "G" OrElse wVidDok = "P" OrElse wVidDok = "Q" OrElse wVidDok = "D" OrElse wVidDok = "E" OrElse wVidDok = "A" Then
                ParamDok &= " DPoz=D" 'Proektni situacii vo rma tabela, pa treba da se snimaat vo atributivnata
            End If
        End If
        ' DDatumDo is always written: "SITE" when all dates are wanted, which ignores wDatumDo,
        ' and otherwise the date as formatted by DatVreString_dd_MM_yyyy.
        If wSiteDat Then
            ParamDok &= " DDatumDo=SITE"
        Else
            ParamDok &= " DDatumDo=" & DatVreString_dd_MM_yyyy(wDatumDo)
        End If
    End Function
End Class
