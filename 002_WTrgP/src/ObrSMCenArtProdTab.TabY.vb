' Maintains promotional price lists for articles, through the Y-named controls and the
' lstPerCenCeni grid, and searches articles through the X-named controls. cmdYOdberiAkcCen_Click
' loads a chosen promotional group into the header fields via Napolni_Y and fills the grid from
' the saved rows. CistaObrab_Y reads the grid through ProveriStavki_Y and checks it with
' ProverkiPredAz_Y. It then deletes, updates or inserts each row through BazaTenokSMCenArtProd
' inside one transaction on the shared connection cn. Discount percent and margin always come from
' PresmProcenti_Y and PresmProdMarza, whether the inputs are grid data or text boxes. The X part
' fills lstCenGrOrgX from a stored procedure, and Obraboti_X hands saving to CistaObrab_X.
Imports TugaDB.Daten
Imports TugaDB.FunkcUpdate
Partial Public Class ObrSMCenArtProdTab
    Inherits WTrgP.ObrOpst

    ''' <summary>
    ''' The end date may not lie before bDenesNaServerot; an earlier entry is replaced by that date
    ''' rather than rejected.
    ''' </summary>
    Private Sub txtYVaziDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtYVaziDo.Validated
        If txtYVaziDo.Value < bDenesNaServerot Then
            Dim wDatum As Date = bDenesNaServerot
            txtYVaziDo.Value = wDatum
        End If
    End Sub
    ''' <summary>
    ''' Re-checks the default purchase-price date against the current validity range, and writes
    ''' back only when ProvDatNabC changed it, so an unchanged value is not reassigned.
    ''' </summary>
    Private Sub txtYDefDatNabC_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtYDefDatNabC.Validated
        Dim wDatNov As Date
        ProvDatNabC(txtYDefDatNabC.Value, txtYVaziOd.Value, txtYVaziDo.Value, wDatNov)
        If Not (wDatNov = txtYDefDatNabC.Value) Then
            txtYDefDatNabC.Value = wDatNov
        End If
    End Sub
    ''' <summary>
    ''' Returns the entered date unchanged when it lies within a tolerance window around the
    ''' validity range, otherwise a fallback date before the start. For example, with all three
    ''' settings at 0 and validity from day 100 to day 110, the window is day 70 to day 140, and a
    ''' date of day 60 becomes day 98.
    ''' </summary>
    Private Sub ProvDatNabC(ByVal wVnesenDat As Date, ByVal wVaziOd As Date, ByVal wVaziDo As Date, ByRef wKoregiranDat As Date)
        Dim wDenPred As Integer = DenAkcNabPred
        Dim wDenPo As Integer = DenAkcNabPo
        Dim wDenPredDef As Integer = DenAkcNabPredDef

        ' A negative setting means no tolerance, while 0 stands for the default of 30 days; any
        ' positive value is used as given.
        If wDenPred < 0 Then
            wDenPred = 0
        ElseIf wDenPred = 0 Then
            wDenPred = 30
        End If

        If wDenPo < 0 Then
            wDenPo = 0
        ElseIf wDenPo = 0 Then
            wDenPo = 30
        End If

        ' Only -111 gives a fallback of zero days; 0 gives 2 days, and every other value,
        ' including other negatives, is used unchanged.
        If wDenPredDef = -111 Then
            wDenPredDef = 0
        ElseIf wDenPredDef = 0 Then
            wDenPredDef = 2
        End If

        ' The bounds are inclusive, so a date exactly on either window edge is kept.
        If wVnesenDat < wVaziOd.AddDays(-wDenPred) OrElse _
            wVnesenDat > wVaziDo.AddDays(wDenPo) Then
            wKoregiranDat = wVaziOd.AddDays(-wDenPredDef)
            Exit Sub
        End If

        wKoregiranDat = wVnesenDat

    End Sub
    Private Function DajDatumNaSredinaOdPeriod(ByVal wVaziOd As Date, ByVal wVaziDo As Date) As Date

        ' TimeSpan.Days counts whole days and Floor rounds down. A 9-day range gives 4.5, then 4,
        ' so the result is start plus 4 days; a reversed range of -3 days gives -2.
        Dim wDenaPomegu As Integer = Konv.ObjVoInt(Math.Floor(wVaziDo.Subtract(wVaziOd).Days / 2))
        Return wVaziOd.AddDays(wDenaPomegu)

    End Function

    ''' <summary>
    ''' Saves the grid as rows of the selected promotional group and returns True only after a
    ''' commit. On any failure it rolls back, shows the stored or exception message, and returns
    ''' False.
    ''' </summary>
    Private Function CistaObrab_Y() As Boolean
        Dim aAkcCeni(-1) As AkcCeni
        If Not ProveriStavki_Y(aAkcCeni) Then
            Return False
        End If
        Dim brstavki As Integer = aAkcCeni.Length
        If brstavki <= 0 Then
            MsgBox("Nije unet nijedan artikl sa cenom")
            Return False
        End If

        ' One header value serves as a template: group id, name, validity and flags are set once,
        ' while article, price, id and purchase date are overwritten for each row in the loop.
        Dim cGlavaCen As BazaTenokSMCenArtProd.SMCenArtProdGlava
        cGlavaCen.SMCenArtProdGrupenId = Konv.TxtVoInt(lbltxtYIdAkcCen.Text)
        cGlavaCen.OpisCenArtProd = lbltxtYImeAkcCen.Text
        cGlavaCen.SmCenArtProdId = 0
        cGlavaCen.Vazi_Od = txtYVaziOd.Value
        cGlavaCen.Vazi_Do = txtYVaziDo.Value
        cGlavaCen.Sifra_Art = ""
        cGlavaCen.SmCenArtProd_Ime = ""
        cGlavaCen.TipRedAkc = "A"
        cGlavaCen.Aktiven = "D"
        cGlavaCen.CenaProd = 0
        cGlavaCen.DatumNabC = txtYDefDatNabC.Value

        Dim wSqlTran As SqlClient.SqlTransaction
        Dim wporaka As String = ""
        If Not ProverkiPredAz_Y(cGlavaCen, aAkcCeni) Then
            Return False

        End If
        Try
            wSqlTran = cn.BeginTransaction
            Dim i As Integer
            Dim wSifArt As String
            Dim wOk As Boolean
            ' The loop stops at the first failed database call, and wOk holds the result of the
            ' last call made.
            For i = 0 To brstavki - 1
                If aAkcCeni(i).IdCen1 <> 0 Then
                    ' A row that had a saved record is deleted under its original article code
                    ' when its price dropped to zero or below, when its code was cleared, or when
                    ' the code was changed to another article.
                    If aAkcCeni(i).Sifra_Art_Orig.Trim <> "" AndAlso (aAkcCeni(i).AkcCena <= 0 OrElse aAkcCeni(i).Sifra_Art.Trim <> aAkcCeni(i).Sifra_Art_Orig.Trim OrElse aAkcCeni(i).Sifra_Art.Trim = "") Then
                        wSifArt = aAkcCeni(i).Sifra_Art_Orig
                        wOk = BazaTenokSMCenArtProd.BrisiCenGlava(wSifArt, aAkcCeni(i).IdCen1, wSqlTran, wporaka)
                        If Not wOk Then
                            Exit For
                        End If
                    End If
                End If
                If aAkcCeni(i).Sifra_Art.Trim <> "" AndAlso aAkcCeni(i).AkcCena > 0 Then

                    cGlavaCen.Sifra_Art = aAkcCeni(i).Sifra_Art
                    cGlavaCen.CenaProd = aAkcCeni(i).AkcCena
                    ' When the article code was changed, the old record was deleted above, so id 0
                    ' makes the save insert a new record; otherwise the row's id decides between
                    ' update and insert.
                    If aAkcCeni(i).Sifra_Art.Trim <> aAkcCeni(i).Sifra_Art_Orig.Trim AndAlso aAkcCeni(i).Sifra_Art_Orig.Trim <> "" Then
                        cGlavaCen.SmCenArtProdId = 0
                    Else
                        cGlavaCen.SmCenArtProdId = aAkcCeni(i).IdCen1
                    End If
                    ' Each row keeps its own purchase-price date; the header default from
                    ' txtYDefDatNabC is only the starting value.
                    cGlavaCen.DatumNabC = aAkcCeni(i).DatumNabC
                    If cGlavaCen.SmCenArtProdId > 0 Then
                        wOk = BazaTenokSMCenArtProd.IzmeniCenGlava(cGlavaCen, wSqlTran, wporaka)
                    Else
                        wOk = BazaTenokSMCenArtProd.ZacuvajCenGlava(cGlavaCen, wSqlTran, wporaka)
                    End If
                    If Not wOk Then
                        Exit For
                    End If
                End If
            Next
            If Not wOk Then
                wSqlTran.Rollback()
                If wporaka <> "" Then
                    MsgBox(wporaka)
                End If
                Return False
            End If

            wSqlTran.Commit()

        Catch ex As Exception
            Dim wOk As Boolean = False
            Try
                wSqlTran.Rollback()
            Catch ex1 As Exception
            End Try
            If wporaka <> "" Then
                MsgBox(wporaka)
            End If
            MsgBox(ex.Message)
            Return wOk
        End Try

        Return True

    End Function
    ''' <summary>
    ''' A new, still empty row starts with the header's default purchase-price date.
    ''' </summary>
    Private Sub lstPerCenCeni_VoNovaRedica(ByVal Kojaredica As Integer) Handles lstPerCenCeni.VoNovaRedica
        If txtYSifArt.Text.Trim = "" Then
            txtYDatumNabC.DatumBox.Value = txtYDefDatNabC.Value
        End If
    End Sub
    ''' <summary>
    ''' Copies the meaningful grid rows into acAkcCeni and always returns True. The grid is 1-based
    ''' and the array is 0-based, so row i+1 lands at index redmax.
    ''' </summary>
    Private Function ProveriStavki_Y(ByRef acAkcCeni() As AkcCeni) As Boolean
        Dim brstavki As Integer
        ReDim acAkcCeni(-1)
        brstavki = lstPerCenCeni.BrojNaRedici
        If brstavki <= 0 Then
            Return True
        End If
        ' The array is over-allocated to brstavki+1 slots and trimmed to redmax at the end; with
        ' no kept rows, redmax stays -1 and the result is an empty array.
        ReDim acAkcCeni(brstavki)
        Dim redmax As Integer = -1
        Dim i As Integer
        Dim wSifArt, wSifOrig As String
        Dim wAkcCena As Decimal
        Dim wIdCen1 As Integer
        Dim wDatNabCen As Date
        For i = 0 To brstavki - 1
            wSifArt = lstPerCenCeni.Pole("art", i + 1).Trim
            wAkcCena = Konv.TxtVoDec(lstPerCenCeni.Pole("cena", i + 1))
            wIdCen1 = Konv.TxtVoInt(lstPerCenCeni.Pole("id1", i + 1))
            wSifOrig = lstPerCenCeni.Pole("origart", i + 1).Trim
            ' A row is kept if it has an article with a positive price, or if it has a saved id
            ' and an original article code, so that the save step can delete it.
            If Not ((wSifArt <> "" AndAlso wAkcCena > 0) OrElse (wIdCen1 > 0 And Not wSifOrig = "")) Then
                Continue For
            End If
            redmax = redmax + 1
            ' An unreadable purchase date falls back to the local Date.Today, not to the server
            ' date.
            Try
                wDatNabCen = lstPerCenCeni.PoleDatum("datumnabc", i + 1)
            Catch ex As Exception
                wDatNabCen = Date.Today
            End Try
            acAkcCeni(redmax).Sifra_Art = wSifArt
            acAkcCeni(redmax).AkcCena = wAkcCena
            acAkcCeni(redmax).IdCen1 = wIdCen1
            acAkcCeni(redmax).Sifra_Art_Orig = wSifOrig
            acAkcCeni(redmax).DatumNabC = wDatNabCen
        Next
        ReDim Preserve acAkcCeni(redmax)

        Return True
    End Function
    ''' <summary>
    ''' Runs the checks before saving and returns False after showing the first message. The range
    ''' must not be reversed, the end must not lie before the server date, and every row needs
    ''' either a positive price or a saved id.
    ''' </summary>
    Private Shared Function ProverkiPredAz_Y(ByVal cGlavaDok As BazaTenokSMCenArtProd.SMCenArtProdGlava, _
       ByVal acAkcCeni() As AkcCeni) As Boolean
        If cGlavaDok.Vazi_Do < cGlavaDok.Vazi_Od Then
            Msg.Kazi("vaznost-od-do-opseg")
            Return False
        End If

        Dim DatumServer As Date = DatVre.DatumNaServerot(True)
        If cGlavaDok.Vazi_Do < DatumServer Then
            Msg.Kazi("nema-vns-star-datum")
            Return False
        End If

        Dim brstavki As Integer = acAkcCeni.Length
        Dim i As Integer
        Dim rw As Integer = 0
        Dim rwGl As Integer = 0
        For i = 0 To brstavki - 1
            rw = 0
            rwGl = 0
            cGlavaDok.Sifra_Art = acAkcCeni(i).Sifra_Art
            cGlavaDok.CenaProd = acAkcCeni(i).AkcCena

            If cGlavaDok.CenaProd <= 0 AndAlso acAkcCeni(i).IdCen1 <= 0 Then
                Msg.Kazi("art-nema-prod-cena", ".Art:" & cGlavaDok.Sifra_Art)
                Return False
            End If

            cGlavaDok.SmCenArtProdId = acAkcCeni(i).IdCen1
            cGlavaDok.SifrA_Art_Orig = acAkcCeni(i).Sifra_Art_Orig

            ' The overlap check runs only for rows with an article code and a nonzero price. A row
            ' is rejected exactly when rw comes back above zero; the Boolean result of
            ' ImaPreklopuvanje alone never rejects it.
            If cGlavaDok.Sifra_Art <> "" AndAlso cGlavaDok.CenaProd <> 0 Then
                If Not BazaTenokSMCenArtProd.ImaPreklopuvanje(cGlavaDok, rw, rwGl) OrElse rw > 0 Then
                    If rw > 0 Then
                        Msg.Kazi("preklop-so-cenovnik", ".Art:" & cGlavaDok.Sifra_Art & " Id:" & rw.ToString)
                        Return False
                    End If
                End If
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Looks for another grid row with exactly the same article code, comparing without trimming.
    ''' It returns True and sets KadeDupla to that 1-based row; KadeDupla is left untouched when
    ''' nothing is found or the code is blank.
    ''' </summary>
    Private Function ProvIstiArt_Y(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, _
       ByRef KadeDupla As Integer) As Boolean

        If wSifArt = "" Then
            Return False
        End If
        Dim i As Integer
        Dim wArt As String
        With lstPerCenCeni

            For i = 1 To lstPerCenCeni.BrojNaRedici
                wArt = .Pole("art", i)
                If wArt = wSifArt Then
                    If Not i = NaKojaRedica Then
                        KadeDupla = i
                        Return True
                    End If
                End If
            Next
        End With
        Return False

    End Function

    ''' <summary>
    ''' Compares every pair of non-blank trimmed article codes, n squared over n rows. It reports
    ''' the later row of the first duplicate pair found.
    ''' </summary>
    Private Function ProvDuplArt_Y() As Boolean
        Dim i, j As Integer
        Dim wSifMerka, wSifMerkaJ As String
        With lstPerCenCeni

            For i = 1 To lstPerCenCeni.BrojNaRedici

                wSifMerka = .Pole("art", i).Trim
                If wSifMerka = "" Then
                    Continue For
                End If
                For j = i + 1 To lstPerCenCeni.BrojNaRedici

                    wSifMerkaJ = .Pole("art", j).Trim
                    If wSifMerka = wSifMerkaJ Then

                        Msg.Kazi("art-poveke-stv", "." & wSifMerka & ": Linija " & j.ToString)
                        Return False
                    End If
                Next
            Next
        End With

        Return True
    End Function
    Private Sub GridY_ReadOnlyStavi(ByVal wDaliReadOnly As Boolean)
        Dim i As Integer

        For i = 1 To lstPerCenCeni.BrojNaRedici

            lstPerCenCeni.ReadOnlyStavi(i, wDaliReadOnly)
        Next

    End Sub
    ''' <summary>
    ''' Lets the user pick a promotional group of type "A", then rebuilds the grid from its saved
    ''' rows. If the dialog is cancelled, the id already in lbltxtYIdAkcCen is reloaded, and when
    ''' there is no id the tab is reset.
    ''' </summary>
    Private Sub cmdYOdberiAkcCen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdYOdberiAkcCen.Click
        cmdYOdberiAkcCen.Enabled = False
        Dim rst As DataSet = New DataSet

        Dim wRedovi As Integer
        Dim wIzlezenId As String
        Dim wIdCenGr As Integer
        Dim wporaka As String

        Dim cGlavaCen As BazaTenokSmCenProdGrupen.SMCenProdGrupen
        Dim wDaliIma As Boolean = False

        If BazaTenokSmCenProdGrupen.PodigniIdniCenProdGrupen("A", rst, wporaka) Then
            wRedovi = rst.Tables(0).Rows.Count
            If wRedovi >= 1 Then
                Dim fInfo As New frmSelektAkcCen(rst.Tables(0))
                fInfo.ShowDialog()
                wIzlezenId = fInfo.OdbranCenId
                fInfo.Dispose()
                wIdCenGr = Konv.ObjVoInt(wIzlezenId)

                If wIdCenGr > 0 Then
                    If BazaTenokSmCenProdGrupen.PodigniCenProdGrupenGlava(wIdCenGr, cGlavaCen, wporaka) Then
                        Napolni_Y(cGlavaCen)
                        wDaliIma = True
                    End If
                End If
            Else
                Msg.Kazi("nema-akciski-cenovnici")
            End If
        End If
        ' Odnovo_Y(True) runs for a missing id, and Odnovo_Y(False) follows just below for the
        ' same case.
        If Konv.TxtVoInt(lbltxtYIdAkcCen.Text) > 0 Then
            bTekOperac_Y = TekOperac.Izmena
        Else
            Odnovo_Y(True)
        End If
        Dim sifra As String = lbltxtYIdAkcCen.Text.Trim
        If Konv.TxtVoInt(sifra) <= 0 Then
            Odnovo_Y(False)
            Exit Sub
        End If
        Dim wDaliImaGl As Boolean = False
        Dim rstSMCenArtProdGlava() As BazaTenokSMCenArtProd.SMCenArtProdGlava
        Dim red As Integer
        Dim maxred As Integer
        Dim aR() As String
        Dim wImeArt, wSifArt As String
        Dim wProcOsn As String
        Dim wNabCen, wNabCenaNeto As Decimal
        Dim wOpstaAkcCena, wOpstaAkcProcent As Decimal
        Dim wProd_Cena As Decimal
        Dim wDatumString As String
        Dim rstUnvSMArtEf As UnvSM.SMArtPodat

        With lstPerCenCeni

            .PocniCrtanje()
            .BrisiLista()
            wporaka = ""
            Dim wProcAkcSoNulaCen As Boolean = False

            If BazaTenokSMCenArtProd.PodigniCenGrupenID(Konv.TxtVoInt(sifra), rstSMCenArtProdGlava, wporaka) Then
                If Not rstSMCenArtProdGlava Is Nothing Then
                    maxred = rstSMCenArtProdGlava.Length - 1

                    For red = 0 To maxred

                        ' The first saved row supplies the header's default purchase-price date,
                        ' and its presence marks the group as having rows.
                        If red = 0 Then
                            txtYDefDatNabC.Value = rstSMCenArtProdGlava(red).DatumNabC
                            wDaliImaGl = True
                        End If
                        wSifArt = rstSMCenArtProdGlava(red).Sifra_Art

                        Dim cNabCen As BazaTenokSMCenArtNab.NabCeniStru
                        wNabCenaNeto = 0
                        ' A purchase price found for the row's own date replaces the article's
                        ' stored net purchase price, but only when it is positive.
                        If BazaTenokSMCenArtNab.DajNabCenaDat(wSifArt, rstSMCenArtProdGlava(red).DatumNabC, cNabCen) Then
                            wNabCenaNeto = cNabCen.NetoNabavna
                        End If
                        If UnvSM.NajdiArtPodatEf(wSifArt, rstUnvSMArtEf) Then

                            wImeArt = rstUnvSMArtEf.ImeArt
                            wProd_Cena = rstUnvSMArtEf.ProdCenaBruto
                            wProcOsn = rstUnvSMArtEf.ProcOsn.ToString
                            wNabCen = rstUnvSMArtEf.NabCenaNeto
                            If wNabCenaNeto > 0 Then
                                wNabCen = wNabCenaNeto
                                rstUnvSMArtEf.NabCenaNeto = wNabCen
                            End If
                        Else
                            rstUnvSMArtEf = New UnvSM.SMArtPodat
                            wImeArt = ""
                            wProd_Cena = 0
                            wProcOsn = rstUnvSMArtEf.ProcOsn.ToString
                            wNabCen = wNabCenaNeto
                            rstUnvSMArtEf.NabCenaNeto = wNabCen
                        End If
                        ' The saved promotional price is placed in AkcCenaBruto so that
                        ' PresmProcenti_Y computes percent and margin against it.
                        rstUnvSMArtEf.AkcCenaBruto = rstSMCenArtProdGlava(red).CenaProd
                        PresmProcenti_Y(rstUnvSMArtEf, wOpstaAkcProcent, wOpstaAkcCena)


                        Dim wProcNamal_txt As String = wOpstaAkcProcent.ToString("0.00")
                        ' Despite its name, wDatumString holds the formatted promotional price.
                        wDatumString = rstSMCenArtProdGlava(red).CenaProd.ToString("0.##")
                        Dim wAkcMarza_txt As String = wOpstaAkcCena.ToString("0.00")
                        Dim wGlID_txt As String = rstSMCenArtProdGlava(red).SmCenArtProdId.ToString("0")
                        Dim Pdnevie_txt As String = rstSMCenArtProdGlava(red).Sifra_Art
                        Dim wnekvdatum_txt As String = rstSMCenArtProdGlava(red).DatumNabC.ToShortDateString

                        ' The column order must match the names read by ProveriStavki_Y. The
                        ' article code is written twice: as the first column and again as the
                        ' tenth.
                        aR = {wSifArt, wImeArt, wnekvdatum_txt, wProcNamal_txt, _
                            wProd_Cena.ToString("0.##"), wDatumString, wNabCen.ToString("0.00##"), _
                           wAkcMarza_txt, wGlID_txt, Pdnevie_txt, wProcOsn}

                        lstPerCenCeni.DodajRedica(aR)

                    Next

                End If
            End If

            ' An empty trailing row is always added so a new article can be entered.
            .DodajRedica()

            .ZavrsiCrtanjeBezFokus()

            .PocniBezFokus()

        End With

        ' A group without rows leaves the grid read-only, and an expired group is shown read-only
        ' with every date box disabled. Otherwise the validity dates stay locked while the default
        ' date and the grid remain editable.
        If Not wDaliImaGl Then
            OdnovoYGlava(False)
            GridY_ReadOnlyStavi(True)

        ElseIf txtYVaziDo.Value < bDenesNaServerot Then

            Msg.Kazi("nema-izm-star-datum")
            Msg.Kazi("nema-da-moze-potv")
            txtYVaziOd.Enabled = False
            txtYVaziDo.Enabled = False
            txtYDefDatNabC.Enabled = False
            GridY_ReadOnlyStavi(True)

        ElseIf txtYVaziOd.Value < bDenesNaServerot Then
            txtYVaziOd.Enabled = False
            txtYVaziDo.Enabled = False
            txtYDefDatNabC.Enabled = True
            GridY_ReadOnlyStavi(False)
        Else
            txtYVaziOd.Enabled = False
            txtYVaziDo.Enabled = False
            txtYDefDatNabC.Enabled = True
            GridY_ReadOnlyStavi(False)
        End If

    End Sub

    ''' <summary>
    ''' Asks which report to print and calls IzvSMR.SMCenProdGrupenDetalen. A selection of 0 from a
    ''' confirmed dialog cancels, and a value of 1 requires a loaded group id.
    ''' </summary>
    Private Sub IzvrsiPrikaz_Y()
        Dim wOpciiPrik() As String
        Dim redica As Integer = 1
        ReDim wOpciiPrik(3)
        wOpciiPrik(0) = resTek.GetStrRob("izbran-cen")
        wOpciiPrik(1) = resTek.GetStrRob("akt-akcii")
        wOpciiPrik(2) = resTek.GetStrRob("izminati-akcii")
        wOpciiPrik(3) = resTek.GetStrRob("site-akcii")

        If Izbor.OpciiGrp("p-pecati", wOpciiPrik, redica) Then
            If redica = 0 Then
                Exit Sub
            End If
        End If
        Dim wAkcIdent As Integer

        ' A value of 4 passes "S", 3 passes "N", 1 passes the current group id with "A", and any
        ' other value passes "A" with id 0.
        If redica = 4 Then
            IzvSMR.SMCenProdGrupenDetalen("G", "S", 0)
        ElseIf redica = 3 Then
            IzvSMR.SMCenProdGrupenDetalen("G", "N", 0)
        ElseIf redica = 1 Then
            wAkcIdent = Konv.ObjVoInt(lbltxtYIdAkcCen.Text)
            If wAkcIdent <= 0 Then
                Msg.Kazi("ne-e-vnesen-id")
                Exit Sub
            End If
            IzvSMR.SMCenProdGrupenDetalen("G", "A", wAkcIdent)
        Else
            IzvSMR.SMCenProdGrupenDetalen("G", "A", 0)
        End If

    End Sub

    Private Sub Napolni_Y(ByVal cGlavaCen As BazaTenokSmCenProdGrupen.SMCenProdGrupen)

        lbltxtYIdAkcCen.Text = cGlavaCen.SmCenArtProdGrupenId.ToString
        lbltxtYImeAkcCen.Text = cGlavaCen.SmCenProdAkc_Ime
        txtYVaziOd.Value = cGlavaCen.Vazi_Od
        txtYVaziDo.Value = cGlavaCen.Vazi_Do

    End Sub
    ''' <summary>
    ''' Rounds the discounted price to whole units. Decimal Math.Round rounds halves to even. For
    ''' example, 199 at 15 percent gives 169.15, which becomes 169.
    ''' </summary>
    Private Sub Presm_Akc_Cena_Y()
        'Na tekovna glavna cena se odzema procent od popust ili ...
        Dim wNetoDiskont As Decimal
        Dim wOpstaAkcProcent As Decimal
        Dim wOpstaAkcCena As Decimal
        wOpstaAkcProcent = Konv.TxtVoDec(txtYNamalProc.Text)

        wOpstaAkcCena = Konv.TxtVoDec(txtYTekCena.Text)
        wNetoDiskont = Math.Round(wOpstaAkcCena * (1 - wOpstaAkcProcent / 100), 0)

        txtYNovaCena.Text = wNetoDiskont.ToString("0.##")
        ' The percent is then recomputed from the rounded price, so 169 against 199 is shown as
        ' 15.08 rather than 15.
        PresmProcenti_Txt_Y()

    End Sub
    ''' <summary>
    ''' Percent = (1 - promo / regular) * 100, left at 0 when the regular price is 0; a regular
    ''' price of 120 and a promo price of 90 give 25.00. The margin is taken on the promotional
    ''' price.
    ''' </summary>
    Private Sub PresmProcenti_Y(ByVal cArtPodat As UnvSM.SMArtPodat, ByRef wProcNamal As Decimal, ByRef wAkcMarza As Decimal)
        wProcNamal = 0
        If cArtPodat.ProdCenaBruto <> 0 Then
            wProcNamal = (1 - cArtPodat.AkcCenaBruto / cArtPodat.ProdCenaBruto) * 100
        End If
        PresmProdMarza(cArtPodat.NabCenaNeto, cArtPodat.AkcCenaBruto, cArtPodat.ProcOsn, wAkcMarza)

    End Sub
    ''' <summary>
    ''' Recomputes percent and margin from the four text boxes after a manual edit; unparsable text
    ''' is handled by Konv.TxtVoDec.
    ''' </summary>
    Private Sub PresmProcenti_Txt_Y()
        Dim cArtPodat As UnvSM.SMArtPodat
        cArtPodat.ProdCenaBruto = Konv.TxtVoDec(txtYTekCena.Text)
        cArtPodat.AkcCenaBruto = Konv.TxtVoDec(txtYNovaCena.Text)
        cArtPodat.NabCenaNeto = Konv.TxtVoDec(txtYTekNabCena.Text)
        cArtPodat.ProcOsn = Konv.TxtVoDec(txtProcOsnY.Text)

        Dim wProcMarza As Decimal
        Dim wProcNamal As Decimal
        PresmProcenti_Y(cArtPodat, wProcNamal, wProcMarza)
        txtYNamalProc.Text = wProcNamal.ToString("0.00")
        txtYMarzaSoAkc.Text = wProcMarza.ToString("0.00")

    End Sub

    ''' <summary>
    ''' Strips the ProcOsn percent from the gross price, subtracts the net purchase price, and
    ''' divides by the gross price. For example, 120 with ProcOsn 20 and purchase 80 gives (100 -
    ''' 80) / 120 = 16.67.
    ''' </summary>
    Private Shared Sub PresmProdMarza(ByVal wNabCenaNeto As Decimal, ByVal wProdCenaBruto As Decimal, ByVal wProcOsn As Decimal, ByRef wProdMarza As Decimal)
        If wProdCenaBruto = 0 Then
            wProdMarza = 0
        Else
            wProdMarza = (((wProdCenaBruto / (1 + wProcOsn / 100)) - wNabCenaNeto) / wProdCenaBruto) * 100
        End If
    End Sub
    ''' <summary>
    ''' Fills the article detail boxes for the code in txtYSifArt, using the purchase price valid on
    ''' the row's date. If the article is not found, the boxes keep their previous values.
    ''' </summary>
    Private Sub Napolni_Od_Art_Y()
        Dim wImeArt As String
        Dim rstUnvSMArtEf As UnvSM.SMArtPodat
        Dim wAkcMarza As Decimal
        Dim wSifArt As String = txtYSifArt.Text.Trim
        If wSifArt = "" Then
            Exit Sub
        End If

        Dim wNabCenaNeto As Decimal
        Dim cNabCen As BazaTenokSMCenArtNab.NabCeniStru

        wNabCenaNeto = 0
        If BazaTenokSMCenArtNab.DajNabCenaDat(wSifArt, txtYDatumNabC.DatumBox.Value, cNabCen) Then
            wNabCenaNeto = cNabCen.NetoNabavna
        End If


        If UnvSM.NajdiArtPodatEf(wSifArt, rstUnvSMArtEf) Then

            wImeArt = rstUnvSMArtEf.ImeArt

            ' With no promotional price set yet, the regular price is offered, which yields a 0
            ' percent discount.
            If rstUnvSMArtEf.AkcCenaBruto = 0 Then
                rstUnvSMArtEf.AkcCenaBruto = rstUnvSMArtEf.ProdCenaBruto
            End If
            Dim wStaraProdCena As Decimal
            Dim wOpstaAkcProcent, wNovaProdCena As Decimal
            Dim wOpstaAkcCena As Decimal
            wStaraProdCena = rstUnvSMArtEf.ProdCenaBruto
            wNovaProdCena = rstUnvSMArtEf.AkcCenaBruto
            wOpstaAkcCena = rstUnvSMArtEf.ProcOsn
            Dim wNabCenaNeto_Txt As Decimal = rstUnvSMArtEf.NabCenaNeto
            If wNabCenaNeto > 0 Then
                wNabCenaNeto_Txt = wNabCenaNeto
                rstUnvSMArtEf.NabCenaNeto = wNabCenaNeto_Txt
            End If

            PresmProcenti_Y(rstUnvSMArtEf, wOpstaAkcProcent, wAkcMarza)
            txtProcOsnY.Text = rstUnvSMArtEf.ProcOsn.ToString("0.##")
            txtYNovaCena.Text = wNovaProdCena.ToString("0.##")
            txtYTekCena.Text = wStaraProdCena.ToString("0.##")
            txtYTekNabCena.Text = wNabCenaNeto_Txt.ToString("0.00##")
            txtYNamalProc.Text = wOpstaAkcProcent.ToString("0.00")
            txtYMarzaSoAkc.Text = wAkcMarza.ToString("0.00")
        End If

    End Sub


    ''' <summary>
    ''' Always returns True, so moving to a new row is never blocked.
    ''' </summary>
    Private Function OdiVoNovRedX(ByVal OdRed As Integer) As Boolean
        '*** Vo nova redica, po pritisnuvanje na Enter ili Tab
        Return True
    End Function

#Region "Delot za Najdi"

    Private Sub cmdPrik2X_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrik2X.Click
        CistoPredloziX()
    End Sub
    ''' <summary>
    ''' Refuses to search while lstCenGrOrgX still holds an article in its first row, and requires
    ''' at least one filter. It then fills the grid with one row per article from
    ''' sp_SM_PodigniProd_Filter.
    ''' </summary>
    Private Sub CistoPredloziX()
        If lstCenGrOrgX.Pole("art", 1).Trim <> "" Then
            MsgBox("Prvo potvrdi ili otkazi tekovna lista")
            Exit Sub
        End If
        If txtSifArtTocenX.Text.Trim = "" AndAlso lstSifPodgX.SelektiranaSifra.Trim = "" AndAlso _
            txtSifra_LayOutX.Text.Trim = "" Then

            MsgBox("Mora da se odbere kriterium del od ime i/ili sifra")
            Exit Sub
        End If
        cmdPrik2X.Enabled = False
        lstCenGrOrgX.PocniCrtanje()
        lstCenGrOrgX.BrisiLista()
        Dim rs As SqlClient.SqlDataReader
        Dim wSql As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim red As Integer
        Dim aR() As String
        Dim wOpstaAkcProcent, wOpstaAkcCena, wMarza, wZaliha As Decimal
        Dim NetoNabCena As Decimal
        Dim cArtPodat As UnvSM.SMArtPodat


        Try
            With wSql
                .Connection = cn

                .CommandTimeout = 300


                ' Only non-blank filters are sent as parameters, so the procedure sees omitted
                ' ones as not passed.
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_PodigniProd_Filter"
                .Parameters.Clear()
                If txtSifArtTocenX.Text.Trim <> "" Then

                    .Parameters.Add(New SqlClient.SqlParameter("@SifArtTocen", txtSifArtTocenX.Text.Trim))
                End If
                If txtSifra_LayOutX.Text.Trim <> "" Then

                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_LayOut", txtSifra_LayOutX.Text.Trim))
                End If
                If lstSifPodgX.SelektiranaSifra.Trim <> "" Then

                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", lstSifPodgX.SelektiranaSifra.Trim))
                End If
                rs = .ExecuteReader()


            End With

            With rs
                Do While .Read()
                    red = red + 1
                    wZaliha = Konv.ObjVoDec(rs("zaliha"))
                    NetoNabCena = Konv.ObjVoDec(rs("nabcena"))
                    wOpstaAkcCena = Konv.ObjVoDec(rs("prodcena"))
                    wOpstaAkcProcent = Konv.ObjVoDec(rs("procosn"))
                    cArtPodat.ProdCenaBruto = wOpstaAkcCena
                    cArtPodat.ProcOsn = wOpstaAkcProcent
                    cArtPodat.NabCenaNeto = NetoNabCena
                    PresmProcenti_X(cArtPodat, wMarza)
                    ' Purchase price, margin and price each appear twice in the row, and column
                    ' five is left blank.
                    aR = {Konv.ObjVoStr(rs("Sifra_art")).Trim, Konv.ObjVoStr(rs("ImeArt")).Trim, wZaliha.ToString("0.###"), _
                        NetoNabCena.ToString("0.###"), "", _
                        NetoNabCena.ToString("0.###"), _
                        wMarza.ToString("0.00"), wOpstaAkcCena.ToString("0.##"), _
                        wMarza.ToString("0.00"), wOpstaAkcCena.ToString("0.##"), wOpstaAkcProcent.ToString}


                    lstCenGrOrgX.DodajRedica(aR)
                Loop
                .Close()
            End With

        Catch ex2 As Exception
            Try
                rs.Close()
            Catch ex1 As Exception
            End Try

            MsgBox(ex2.Message)
        End Try

        With lstCenGrOrgX
            .DodajRedica()

            .ZavrsiCrtanjeBezFokus()

            .PocniBezFokus()

        End With
        txtSifArtX.Focus()
        cmdPrik2X.Enabled = True
    End Sub

#End Region

    ''' <summary>
    ''' The button stays disabled while CistaObrab_X runs; the X tab is reset only after a
    ''' successful save.
    ''' </summary>
    Private Sub Obraboti_X()
        cmdObrabotka.Enabled = False
        Dim ok As Boolean
        ok = CistaObrab_X()

        cmdObrabotka.Enabled = True
        If ok Then
            Odnovo_X(True)
        End If

    End Sub

End Class
