''' <summary>
''' Drives a weighing dialog for entering items into an editable list. VagaZV moves the list below
''' its last filled row, loads the dialog with article, lot, unit and document data, and shows the
''' dialog modally. frmOdVagaZVStabilizirano takes a positive weight from the same dialog, copies it
''' with the article, lot and status into whichever text boxes are passed, can print a label, and
''' moves the list to a fresh row. Both methods reset the dialog's Tezina to empty and Pak to "1",
''' so a stale weight is not reused. The lot is either locked to a given value or, when setup throws
''' and WHMNov10 is off, generated from the document date.
''' </summary>
Public Class UnvVaga

    Public Shared Sub VagaZV(ByRef lstStavki As NasLstEd, ByVal ImeKolSifArt As String, _
                ByVal wSifArt As String, ByVal wImeArt As String, ByVal wLot As String, ByVal wRok As String, ByVal DatumDok As Date, ByRef frmOdVagaZV As NorrelorOdVagaZV, _
                ByVal wSifOE As String, ByVal wLotoviEvid As String, ByVal wVlIzl As String, ByVal wZnak As Int32, ByVal DaliFiksirajLot As Boolean, ByVal DaliForsProcKalo As Boolean)

        Const DaFiksirajLot As Boolean = True
        ' Places the cursor after the last filled row before the dialog opens, so entry continues
        ' below the existing items.
        OdiNaPrvaPraznaStavka(lstStavki, ImeKolSifArt)
        ' Set to 1 while the dialog is in use. It is set back to 10 on both normal exits: the
        ' missing-lot exit and the end of the method.
        lstStavki.KolkuNaednasPrazni(1)
        Try
            frmOdVagaZV.Odnovo()
            frmOdVagaZV.Sifra_Oe = wSifOE
            frmOdVagaZV.LotoviEvid = wLotoviEvid
            frmOdVagaZV.VlIzl = wVlIzl
            frmOdVagaZV.Znak = wZnak
            frmOdVagaZV.bForsProcKalo = DaliForsProcKalo
            frmOdVagaZV.SifraArt = wSifArt
            frmOdVagaZV.ImeArt = wImeArt
            frmOdVagaZV.Lot = wLot
            If TekParam.WHMNov10 Then frmOdVagaZV.Rok = wRok
            ' A fixed lot must not be blank. If it is set, the dialog's lot is locked to it;
            ' otherwise the user may edit the lot.
            If DaliFiksirajLot = DaFiksirajLot Then
                If wLot.Trim = "" Then
                    Msg.Por("nema-lot-vaga")
                    lstStavki.KolkuNaednasPrazni(10)
                    Exit Sub
                Else
                    frmOdVagaZV.Lot = wLot
                    frmOdVagaZV.SetLotReadOnly(True)
                    frmOdVagaZV.SetFixLot(wLot)
                End If
            Else
                frmOdVagaZV.SetLotReadOnly(False)
            End If
        Catch ex As Exception
            ' If any setup step throws, a lot is generated from the document date, unless WHMNov10
            ' is on.
            Dim daGenLot As Boolean = True
            If TekParam.WHMNov10 Then daGenLot = False
            If daGenLot Then frmOdVagaZV.Lot = BazaMagStavr.GenerirajLot(DatumDok, "")
        End Try

        frmOdVagaZV.DatumDok = DatumDok
        frmOdVagaZV.Pak = "1"
        frmOdVagaZV.ShowDialog()
        ' Cleared once the modal dialog returns. frmOdVagaZVStabilizirano acts only on a positive
        ' weight, so a later call ignores this one.
        frmOdVagaZV.Tezina = ""

        lstStavki.KolkuNaednasPrazni(10)

    End Sub

    ''' <summary>
    ''' Finds the last row whose article column is non-blank, adding a row if that is the final row,
    ''' then moves to the next row. Blank rows before it are skipped. Example: of 5 rows, if 1 and 3
    ''' are filled the cursor goes to row 4. If all 5 are filled, row 6 is added and selected.
    ''' </summary>
    Private Shared Sub OdiNaPrvaPraznaStavka(ByRef lstStavki As NasLstEd, ByVal ImeKolSifArt As String)
        Dim brRedici As Int32 = lstStavki.BrojNaRedici
        Dim NajdenaPraznaStavka As Int32 = -1

        For I As Integer = 1 To brRedici
            If lstStavki.Pole(ImeKolSifArt, I).Trim <> "" Then NajdenaPraznaStavka = I
        Next
        ' If no row is filled, the cursor stays where it was.
        If NajdenaPraznaStavka > 0 Then
            If NajdenaPraznaStavka = lstStavki.BrojNaRedici Then lstStavki.DodajRedica()
            lstStavki.OdiNaRedicaKolona(NajdenaPraznaStavka + 1, ImeKolSifArt)
        End If
    End Sub

    Public Shared Sub frmOdVagaZVStabilizirano(ByRef frmOdVagaZV As NorrelorOdVagaZV, ByRef txtSifArt As TugaSifra, _
                    ByRef txtImeArt As OpstTextBox, ByRef txtKolic As NumTextBox, ByRef txtPakuv As NumTextBox, _
                    ByRef txtLot As OpstTextBox, ByRef txtRokRed As OpstTextBox, _
                    ByRef txtSts As TugaSifra, ByVal KojSts As String, txtLokac As OpstTextBox, ByVal PecEtik As Boolean, _
                    ByRef lstStavki As NasLstEd, ByVal ImeKolSifArt As String)

        ' A blank or zero weight skips copying, printing and the row advance. Only the reset at
        ' the end runs.
        If Konv.TxtVoDec(frmOdVagaZV.Tezina) > 0 Then

            If Not txtSifArt Is Nothing Then txtSifArt.Text = frmOdVagaZV.SifraArt
            If Not txtImeArt Is Nothing Then txtImeArt.Text = frmOdVagaZV.ImeArt
            If Not txtKolic Is Nothing Then txtKolic.Text = frmOdVagaZV.Tezina
            If Not txtPakuv Is Nothing Then txtPakuv.Text = frmOdVagaZV.Pak
            If Not txtLot Is Nothing Then txtLot.Text = frmOdVagaZV.Lot
            If Not txtSts Is Nothing Then txtSts.Text = KojSts
            If TekParam.WHMNov10 Then
                If Not txtRokRed Is Nothing Then txtRokRed.Text = frmOdVagaZV.Rok
                If Not txtLokac Is Nothing Then txtLokac.Text = frmOdVagaZV.Lokacija
                ' Under WHMNov10, a non-blank KatStatus from the dialog replaces KojSts.
                If frmOdVagaZV.KatStatus.Trim <> "" Then
                    If Not txtSts Is Nothing Then txtSts.Text = frmOdVagaZV.KatStatus
                End If
            End If

            ' Writes the trimmed box value back, so the label lookups below use the lot as
            ' displayed.
            If Not txtLot Is Nothing Then frmOdVagaZV.Lot = txtLot.Text.Trim

            If PecEtik Then
                If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then
                    Dim wDrzava As String = ""
                    Dim wRodVo As String = "" : Dim wOdglVo As String = "" : Dim wZaklVo As String = "" : Dim wDatKol As Date : Dim wRasekVo As String = "" : Dim wImeRasek As String = "" : Dim wUvoznik As String = "" : Dim wDatRag As Date : Dim wDatRasek As Date : Dim wRasa As String = ""
                    Dim wBrMarkMajka As String = "" : Dim wBrSert As String = ""

                    Dim bpz As BazaPodZStoka
                    Dim vgg As Greski

                    Dim wPatPrefPosMaska As String = modPrv.PatekaExe & "Etiketi\GS1\"
                    Dim wEtik As String = "GS128"
                    Dim wDeklaracijaArt As String = ""
                    Dim wTipEtiketa As String = ""

                    Dim frmA As New BazaArtikl
                    ' The label file name gets the article's TipEtiketa as a suffix. Example: type
                    ' "A" gives Etiketi\GS1\GS128A.xml. If the lookup fails or the type is empty,
                    ' GS128.xml is used.
                    If frmA.Podigni(frmOdVagaZV.SifraArt, PodigniOpcii.Postoecki, vgg) Then
                        wTipEtiketa = frmA.TipEtiketa
                        wDeklaracijaArt = frmA.DeklArt
                        If wTipEtiketa <> "" Then
                            bpz = New BazaPodZStoka
                            With bpz
                                ' If no record exists for the lot, the strings stay empty and the
                                ' dates keep their default Date value.
                                If .Podigni(frmOdVagaZV.Lot, PodigniOpcii.Postoecki, vgg) Then
                                    wRodVo = .RodenoVo
                                    wOdglVo = .OdgledanoVo
                                    wZaklVo = .ZaklanoVo
                                    wDatKol = .DatumKol
                                    wRasekVo = .RasecenoVo
                                    wDatRasek = .Dat_Rasekuv
                                    wUvoznik = .Uvoznik
                                    wDatRag = .DatumRagj
                                    wRasa = .Rasa.Trim

                                    wBrMarkMajka = .BrMarkMajka.Trim
                                    wBrSert = .BrSertifZdr.Trim
                                End If
                            End With
                            wEtik = wEtik & wTipEtiketa
                        End If
                    End If

                    ' This GS1 call passes 0, 0 and True; the other label branch passes 1, 1 and
                    ' False.
                    Dim wSpecOzn As String = BazaMagStavr.OdLotVoSpecOzn(frmOdVagaZV.Lot, frmOdVagaZV.SifraArt, Konv.TxtVoDec(frmOdVagaZV.Tezina), 0, 0, "", frmOdVagaZV.Rok, True)

                    If wTipEtiketa <> "" Then
                        Dim pecEt As New PecEtikGS1(Nothing, frmOdVagaZV.SifraArt, frmOdVagaZV.ImeArt, wSpecOzn, frmOdVagaZV.Lot, frmOdVagaZV.Rok, 1, Konv.TxtVoDec(frmOdVagaZV.Tezina), wPatPrefPosMaska & wEtik & ".xml", _
                            wRodVo, wOdglVo, wZaklVo, wDatKol, wDrzava, wRasekVo, wDatRasek, wUvoznik, wImeRasek, wDeklaracijaArt, wDatRag, wRasa, wBrMarkMajka, wBrSert)
                    Else
                        Dim pecEt As New PecEtikGS1(Nothing, frmOdVagaZV.SifraArt, frmOdVagaZV.ImeArt, wSpecOzn, frmOdVagaZV.Lot, frmOdVagaZV.Rok, 1, Konv.TxtVoDec(frmOdVagaZV.Tezina), wPatPrefPosMaska & wEtik & ".xml")
                    End If
                Else
                    Dim wDekOzn As String = BazaMagStavr.OdLotVoSpecOzn(frmOdVagaZV.Lot, frmOdVagaZV.SifraArt, Konv.TxtVoDec(frmOdVagaZV.Tezina), 1, 1, "", frmOdVagaZV.Rok, False)
                    Dim pecEt As New PecEtik(Nothing, frmOdVagaZV.SifraArt, wDekOzn, frmOdVagaZV.Lot.Trim(), 1)
                End If
            End If

            ' Adds a row after moving forward, so there is always an empty row to edit next.
            lstStavki.OdiVoNarednaRedica()
            lstStavki.DodajRedica()
            ' Reads the article code from the now-current row. Any error is ignored and SifraArt
            ' keeps its value.
            Try
                If ImeKolSifArt <> "" Then frmOdVagaZV.SifraArt = lstStavki.Pole(ImeKolSifArt, lstStavki.TekRed)
            Catch ex As Exception

            End Try
        End If
        ' Runs whether or not a weight was taken.
        frmOdVagaZV.Pak = "1"
        frmOdVagaZV.Tezina = ""

    End Sub

End Class
