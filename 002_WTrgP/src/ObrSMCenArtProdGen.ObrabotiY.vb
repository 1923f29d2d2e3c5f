' Manages a list of reduced per-article prices that belong to one grouped price list with a
' validity period. cmdYOdberiAkcCen_Click fills the header from the list the user picks and loads
' its stored rows into the lstPerCenCeni grid. Obraboti_Y then rejects duplicate codes and calls
' CistaObrab_Y, which collects the grid through ProveriStavki_Y, validates it with
' ProverkiPredAz_Y, and deletes, updates or inserts each row inside one SQL transaction.
' ProvDatNabC keeps purchase-price dates near the validity period, and PresmProcenti_Y derives the
' reduction percent and margin shown for each article. Most date checks compare against
' bDenesNaServerot or the server date rather than the local clock.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports WTrgP.Tips
Imports WTrgP.BazaTenokSMCenArtProd

Partial Public Class ObrSMCenArtProdGen
    Inherits WTrgP.ObrOpst

#Region "<Deklaracii_Akc_Ceni>"
#Region "<Akciski_Ceni>"

#End Region

#Region "<Deklaracii_CenGrid>"

#End Region
#End Region


    ''' <summary>
    ''' Runs when the purchase-date box is entered. It pulls the date back inside the allowed window
    ''' and records the result in bBeseYDatumNabC. It always returns True, so entry is never
    ''' blocked.
    ''' </summary>
    Private Function txtYDatumNabC_Vlez() As Boolean
        Dim wKoregiranDat As Date
        ProvDatNabC(txtYDatumNabC.DatumBox.Value, txtYVaziOd.Value, txtYVaziDo.Value, wKoregiranDat)
        If wKoregiranDat <> txtYDatumNabC.DatumBox.Value Then
            txtYDatumNabC.DatumBox.Value = wKoregiranDat
        End If
        bBeseYDatumNabC = txtYDatumNabC.DatumBox.Value
        Return True
    End Function
#Region "<Akciska_Cena>"

    ''' <summary>
    ''' Entry point for saving. It needs a header id above zero and no duplicate article codes in
    ''' the grid. The button is disabled while CistaObrab_Y runs. The form is reset only after a
    ''' successful save, so a failed save leaves the user's edits in place for correction.
    ''' </summary>
    Private Sub Obraboti_Y()
        If Konv.ObjVoInt(lbltxtYIdAkcCen.Text) <= 0 Then
            Msg.Kazi("ne-e-vnesen-id")
            Exit Sub
        End If
        If Not ProvDuplArt_Y() Then Exit Sub

        cmdObrabotka.Enabled = False
        Dim mUspeal As Boolean = CistaObrab_Y()
        cmdObrabotka.Enabled = True
        If Not mUspeal Then Exit Sub
        Odnovo_Y(True)

    End Sub
    ''' <summary>
    ''' Clears the header and leaves the grid with a single blank row, set read-only, until a list
    ''' is picked. The header is always reset with OdnovoYGlava(True), and wDaliFocus has no effect
    ''' on the outcome.
    ''' </summary>
    Private Sub Odnovo_Y(ByVal wDaliFocus As Boolean)
        OdnovoYGlava(True)
        With lstPerCenCeni
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
        GridY_ReadOnlyStavi(True)
        If wDaliFocus Then
        End If
    End Sub
    ''' <summary>
    ''' With wDaliKluc True, the id and name are cleared, all three dates are set to the server's
    ''' today and the picker button is enabled; with False, only the picker is disabled. In both
    ''' cases the three date boxes end up disabled.
    ''' </summary>
    Private Sub OdnovoYGlava(ByVal wDaliKluc As Boolean)
        If wDaliKluc Then
            lbltxtYIdAkcCen.Text = ""
            lbltxtYImeAkcCen.Text = ""
            txtYVaziOd.Value = bDenesNaServerot
            txtYVaziDo.Value = bDenesNaServerot
            txtYDefDatNabC.Value = bDenesNaServerot
            cmdYOdberiAkcCen.Enabled = True
        Else
            cmdYOdberiAkcCen.Enabled = False
        End If
        txtYVaziOd.Enabled = False
        txtYVaziDo.Enabled = False
        txtYDefDatNabC.Enabled = False
    End Sub
    ''' <summary>
    ''' Clamps a start date earlier than the server's today up to today. It does not check the start
    ''' against the end date; ProverkiPredAz_Y does that at save time.
    ''' </summary>
    Private Sub txtYVaziOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtYVaziOd.Validated
        If txtYVaziOd.Value < bDenesNaServerot Then
            Dim wDat As Date = bDenesNaServerot
            txtYVaziOd.Value = wDat
        End If
    End Sub
    Private Sub txtYVaziDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtYVaziDo.Validated
        If txtYVaziDo.Value < bDenesNaServerot Then
            Dim wDat As Date = bDenesNaServerot
            txtYVaziDo.Value = wDat
        End If
    End Sub
    ''' <summary>
    ''' Applies the same window rule as the per-row date to the default purchase date, so new rows
    ''' seeded from it start inside the window.
    ''' </summary>
    Private Sub txtYDefDatNabC_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtYDefDatNabC.Validated
        Dim wKoregiranDat As Date
        ProvDatNabC(txtYDefDatNabC.Value, txtYVaziOd.Value, txtYVaziDo.Value, wKoregiranDat)
        If wKoregiranDat <> txtYDefDatNabC.Value Then
            txtYDefDatNabC.Value = wKoregiranDat
        End If
    End Sub
    ''' <summary>
    ''' Checks whether an entered date falls inside a window that opens wBroj days before wVaziOd
    ''' and closes wBrojP days after wVaziDo. Zero settings become 30 days each way, and negative
    ''' settings become 0. Example: a period from day D to D+10 with zero settings gives the window
    ''' D-30 to D+40. A date at D-45 is replaced with wVaziOd minus wBrojDef days, which is D-2 when
    ''' wBrojDef is 0.
    ''' </summary>
    Private Sub ProvDatNabC(ByVal wVnesenDat As Date, ByVal wVaziOd As Date, ByVal wVaziDo As Date, ByRef wKoregiranDat As Date)
        Dim wBroj As Integer
        wBroj = DenAkcNabPred
        If wBroj < 0 Then
            wBroj = 0
        ElseIf wBroj = 0 Then
            wBroj = 30
        End If
        Dim wBrojP As Integer
        wBrojP = DenAkcNabPo
        If wBrojP < 0 Then
            wBrojP = 0
        ElseIf wBrojP = 0 Then
            wBrojP = 30
        End If
        Dim wBrojDef As Integer
        wBrojDef = DenAkcNabPredDef
        ' Only the exact value -111 gives a zero-day offset. Any other negative value passes
        ' through, which places the corrected date after wVaziOd.
        If wBrojDef = -111 Then
            wBrojDef = 0
        ElseIf wBrojDef = 0 Then
            wBrojDef = 2
        End If
        If wVnesenDat < wVaziOd.AddDays(-wBroj) OrElse wVnesenDat > wVaziDo.AddDays(wBrojP) Then
            wKoregiranDat = wVaziOd.AddDays(-wBrojDef)
        Else
            wKoregiranDat = wVnesenDat
        End If
    End Sub
    ''' <summary>
    ''' Returns the start date plus half the whole days in the period, rounded down. A 7-day span
    ''' gives start+3 and a 10-day span gives start+5.
    ''' </summary>
    Private Function DajDatumNaSredinaOdPeriod(ByVal wVaziOd As Date, ByVal wVaziDo As Date) As Date
        Dim wBr As Integer = Konv.ObjVoInt(Math.Floor((wVaziDo.Subtract(wVaziOd).Days) / 2))
        DajDatumNaSredinaOdPeriod = wVaziOd.AddDays(wBr)
    End Function
    ''' <summary>
    ''' Returns True only if every database call succeeded and the transaction was committed.
    ''' mUspeal starts as False, so if the loop makes no call, the transaction is rolled back and
    ''' the method reports failure.
    ''' </summary>
    Private Function CistaObrab_Y() As Boolean
        Dim cGlavaDok As BazaTenokSMCenArtProd.SMCenArtProdGlava
        ' Starts as an empty array; ProveriStavki_Y replaces it with the rows it collects.
        Dim acAkcCeni(-1) As AkcCeni
        Dim mTrans As SqlTransaction
        Dim mUspeal As Boolean
        'opfati: ako nema nieden selektiran ne kreiram nov
        If Not ProveriStavki_Y(acAkcCeni) Then
            Return False
        End If
        Dim i As Integer
        i = acAkcCeni.Length

        If i <= 0 Then
            MsgBox("Nije unet nijedan artikl sa cenom")
            Return False
        End If
        ' All of these header fields are shared by every row saved below. Each pass overwrites
        ' only the code, price, id and purchase date.
        cGlavaDok.SMCenArtProdGrupenId = Konv.TxtVoInt(lbltxtYIdAkcCen.Text)
        cGlavaDok.OpisCenArtProd = lbltxtYImeAkcCen.Text
        cGlavaDok.SmCenArtProdId = 0
        cGlavaDok.Vazi_Od = txtYVaziOd.Value
        cGlavaDok.Vazi_Do = txtYVaziDo.Value

        cGlavaDok.Sifra_Art = ""
        cGlavaDok.SmCenArtProd_Ime = ""
        cGlavaDok.TipRedAkc = "A"
        cGlavaDok.Aktiven = "D"
        cGlavaDok.CenaProd = 0
        cGlavaDok.DatumNabC = txtYDefDatNabC.Value

        If Not ProverkiPredAz_Y(cGlavaDok, acAkcCeni) Then Return False
        Dim mStrMsg As String = ""

        Try
            mTrans = cn.BeginTransaction
            'artikli
            Dim j As Integer
            j = acAkcCeni.Length
            For i = 0 To j - 1
                'PROMENET DELOT SO CISTENJE
                If acAkcCeni(i).IdCen1 <> 0 AndAlso acAkcCeni(i).Sifra_Art_Orig.Trim <> "" Then
                    If acAkcCeni(i).AkcCena <= 0 OrElse acAkcCeni(i).Sifra_Art.Trim <> acAkcCeni(i).Sifra_Art_Orig.Trim OrElse acAkcCeni(i).Sifra_Art.Trim = "" Then
                        Dim wSifArt1 As String = acAkcCeni(i).Sifra_Art_Orig
                        mUspeal = BazaTenokSMCenArtProd.BrisiCenGlava(wSifArt1, acAkcCeni(i).IdCen1, mTrans, mStrMsg)
                        If Not mUspeal Then Exit For
                    End If
                End If
                ' A row with a changed code is inserted as a new entry with id 0. A row with an
                ' unchanged code reuses its stored id and is updated. A row with no stored id is
                ' inserted.
                If acAkcCeni(i).Sifra_Art.Trim <> "" AndAlso acAkcCeni(i).AkcCena > 0 Then
                    cGlavaDok.Sifra_Art = acAkcCeni(i).Sifra_Art
                    cGlavaDok.CenaProd = acAkcCeni(i).AkcCena
                    If acAkcCeni(i).Sifra_Art.Trim <> acAkcCeni(i).Sifra_Art_Orig.Trim AndAlso acAkcCeni(i).Sifra_Art_Orig.Trim <> "" Then 'dodavanje nov
                        cGlavaDok.SmCenArtProdId = 0
                    Else
                        cGlavaDok.SmCenArtProdId = acAkcCeni(i).IdCen1
                    End If
                    cGlavaDok.DatumNabC = acAkcCeni(i).DatumNabC
                    If cGlavaDok.SmCenArtProdId > 0 Then
                        mUspeal = BazaTenokSMCenArtProd.IzmeniCenGlava(cGlavaDok, mTrans, mStrMsg)
                    Else
                        mUspeal = BazaTenokSMCenArtProd.ZacuvajCenGlava(cGlavaDok, mTrans, mStrMsg)
                    End If
                    ' The first failed call stops the loop, so later rows are not attempted and
                    ' everything already written is rolled back.
                    If Not mUspeal Then Exit For
                End If
            Next
            If Not mUspeal Then
                mTrans.Rollback()
                If mStrMsg <> "" Then
                    MsgBox(mStrMsg)
                End If
            Else
                mTrans.Commit()
            End If
        Catch ex As Exception
            mUspeal = False
            Try
                mTrans.Rollback()
            Catch exR As Exception
            End Try
            If mStrMsg <> "" Then
                MsgBox(mStrMsg)
            End If
            MsgBox(ex.Message)
        End Try
        CistaObrab_Y = mUspeal
    End Function
    ''' <summary>
    ''' When a new grid row starts with the code box still empty, its purchase date is seeded from
    ''' the default purchase date.
    ''' </summary>
    Private Sub lstPerCenCeni_VoNovaRedica(ByVal Kojaredica As Integer) Handles lstPerCenCeni.VoNovaRedica
        If txtYSifArt.Text.Trim = "" Then
            txtYDatumNabC.DatumBox.Value = txtYDefDatNabC.Value
        End If
    End Sub
    ''' <summary>
    ''' Reads grid rows, which are numbered from 1, into a zero-based array. A row is kept if it has
    ''' a code and a price above zero, or if it carries a stored id and an original code, so that
    ''' deletions are seen. The array is first sized to the row count plus one and then trimmed to
    ''' the kept count; with none kept it ends up empty. The method always returns True.
    ''' </summary>
    Private Function ProveriStavki_Y(ByRef acAkcCeni() As AkcCeni) As Boolean
        Dim i, j As Integer
        ReDim acAkcCeni(-1)
        j = lstPerCenCeni.BrojNaRedici
        If j > 0 Then
            ReDim acAkcCeni(j)
            Dim wSifArt As String
            Dim wOrigArt As String
            Dim wCena As Decimal
            Dim wIdCen1 As Integer
            Dim wDatumNabC As Date
            Dim iArtCena As Integer = -1
            For i = 0 To j - 1
                wSifArt = lstPerCenCeni.Pole("art", i + 1).Trim
                wCena = Konv.TxtVoDec(lstPerCenCeni.Pole("cena", i + 1))
                wIdCen1 = Konv.TxtVoInt(lstPerCenCeni.Pole("id1", i + 1))
                wOrigArt = lstPerCenCeni.Pole("origart", i + 1).Trim
                If (wSifArt <> "" AndAlso wCena > 0) OrElse ((wIdCen1 > 0) And wOrigArt <> "") Then
                    iArtCena += 1
                    Try
                        ' A purchase date that cannot be read from the grid falls back to the
                        ' local machine's today.
                        wDatumNabC = lstPerCenCeni.PoleDatum("datumnabc", i + 1)
                    Catch ex As Exception
                        wDatumNabC = Date.Today
                    End Try

                    acAkcCeni(iArtCena).Sifra_Art = wSifArt
                    acAkcCeni(iArtCena).AkcCena = wCena
                    acAkcCeni(iArtCena).IdCen1 = wIdCen1
                    acAkcCeni(iArtCena).Sifra_Art_Orig = wOrigArt
                    acAkcCeni(iArtCena).DatumNabC = wDatumNabC
                End If
            Next
            ReDim Preserve acAkcCeni(iArtCena)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Refuses the save when the end date is before the start date, or when the end date is before
    ''' the server's today. It also refuses when any priced row overlaps another list. Changes go
    ''' into a local copy of the header.
    ''' </summary>
    Private Shared Function ProverkiPredAz_Y(ByVal cGlavaDok As BazaTenokSMCenArtProd.SMCenArtProdGlava, ByVal acAkcCeni() As AkcCeni) As Boolean
        Dim indx1 As Integer
        Dim wDatumDanes As Date
        If cGlavaDok.Vazi_Do < cGlavaDok.Vazi_Od Then
            Msg.Kazi("vaznost-od-do-opseg")
            Return False
        End If
        wDatumDanes = (DatVre.DatumNaServerot(True))
        If Not (cGlavaDok.Vazi_Do >= wDatumDanes) Then
            'ja konsultiram baza ...zosto deka nekoja prodavnica imala razlicen od sedishte
            Msg.Kazi("nema-vns-star-datum")
            Return False
        End If

        Dim j As Integer = acAkcCeni.Length

        For indx1 = 0 To j - 1
            Dim wTipPred As Integer = 0
            Dim wIzbrPredmet As Integer = 0
            cGlavaDok.Sifra_Art = acAkcCeni(indx1).Sifra_Art
            cGlavaDok.CenaProd = acAkcCeni(indx1).AkcCena
            ' Every collected row must have a price above zero, or the whole save is refused with
            ' a message naming the article; a stored row with a cleared price passes to be deleted.
            If cGlavaDok.CenaProd <= 0 AndAlso Not (acAkcCeni(indx1).IdCen1 > 0 AndAlso acAkcCeni(indx1).Sifra_Art_Orig.Trim <> "") Then
                Msg.Kazi("art-nema-prod-cena", ".Art:" + cGlavaDok.Sifra_Art)
                Return False
            End If
            cGlavaDok.SmCenArtProdId = acAkcCeni(indx1).IdCen1
            cGlavaDok.SifrA_Art_Orig = acAkcCeni(indx1).Sifra_Art_Orig
            If cGlavaDok.Sifra_Art <> "" AndAlso cGlavaDok.CenaProd <> 0 Then
                ' Only a positive wTipPred refuses the save, and the message shows it as the
                ' conflicting id. A False result that leaves wTipPred at 0 lets the row pass.
                If (BazaTenokSMCenArtProd.ImaPreklopuvanje(cGlavaDok, wTipPred, wIzbrPredmet)) = False OrElse (wTipPred > 0) Then
                    'ja konsultiram baza ...zosto deka nekoja prodavnica imala razlicen od sedishte
                    If wTipPred > 0 Then
                        Msg.Kazi("preklop-so-cenovnik", ".Art:" + cGlavaDok.Sifra_Art + " Id:" + wTipPred.ToString)
                        Return False
                    End If
                End If
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Looks for an untrimmed exact match of the code on any other row. It returns True together
    ''' with the first such row number in KadeDupla; an empty code never counts as a duplicate.
    ''' </summary>
    Private Function ProvIstiArt_Y(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
        If wSifArt = "" Then Return False
        Dim iTek As Integer
        Dim wtek As String
        With Me.lstPerCenCeni
            For iTek = 1 To lstPerCenCeni.BrojNaRedici
                wtek = .Pole("art", iTek)
                If wtek = wSifArt AndAlso iTek <> NaKojaRedica Then
                    KadeDupla = iTek
                    Return True
                End If
            Next
        End With
        Return False
    End Function
    ''' <summary>
    ''' Compares each non-empty trimmed code with every later row. It reports the row number of the
    ''' later copy and stops at the first duplicate found.
    ''' </summary>
    Private Function ProvDuplArt_Y() As Boolean
        Dim iTek As Integer
        Dim wSif As String
        Dim iTser As Integer
        With lstPerCenCeni
            For iTek = 1 To lstPerCenCeni.BrojNaRedici
                wSif = .Pole("art", iTek).Trim
                If wSif <> "" Then
                    For iTser = iTek + 1 To lstPerCenCeni.BrojNaRedici
                        If wSif = .Pole("art", iTser).Trim Then
                            Msg.Kazi("art-poveke-stv", "." + wSif + ": Linija " + iTser.ToString)
                            Return False
                        End If
                    Next
                End If
            Next
        End With
        Return True
    End Function
    ''' <summary>
    ''' Applies the same read-only state to every existing grid row, one row at a time.
    ''' </summary>
    Private Sub GridY_ReadOnlyStavi(ByVal wDaliReadOnly As Boolean)
        Dim i As Integer
        With lstPerCenCeni
            For i = 1 To .BrojNaRedici
                .ReadOnlyStavi(i, wDaliReadOnly)
            Next i
        End With
    End Sub
    ''' <summary>
    ''' Opens a chooser over the lists returned for "A". On a valid pick it fills the header and
    ''' then rebuilds the grid from that list's stored rows. If nothing is picked, the form is reset
    ''' and left empty.
    ''' </summary>
    Private Sub cmdYOdberiAkcCen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdYOdberiAkcCen.Click
        cmdYOdberiAkcCen.Enabled = False
        Dim wTabAkciiCen As New DataSet
        Dim mStrMsg As String
        Dim SoPodatoci As Boolean = False
        If BazaTenokSmCenProdGrupen.PodigniIdniCenProdGrupen("A", wTabAkciiCen, mStrMsg) Then
            If wTabAkciiCen.Tables(0).Rows.Count >= 1 Then
                Dim wOpisZbog As String
                Dim frmSelektAkcCen1 As New frmSelektAkcCen(wTabAkciiCen.Tables(0))
                frmSelektAkcCen1.ShowDialog()
                wOpisZbog = frmSelektAkcCen1.OdbranCenId
                frmSelektAkcCen1.Dispose()
                Dim wSelektCenaId As Integer = Konv.ObjVoInt(wOpisZbog)
                If wSelektCenaId > 0 Then
                    Dim wGlavaAkcCen As New BazaTenokSmCenProdGrupen.SMCenProdGrupen
                    If BazaTenokSmCenProdGrupen.PodigniCenProdGrupenGlava(wSelektCenaId, wGlavaAkcCen, mStrMsg) Then
                        Napolni_Y(wGlavaAkcCen)
                        SoPodatoci = True
                    End If
                End If
            Else
                Msg.Kazi("nema-akciski-cenovnici")
            End If
        End If
        If Konv.TxtVoInt(lbltxtYIdAkcCen.Text) > 0 Then
            bTekOperac_Y = TekOperac.Izmena
        Else
            Odnovo_Y(True)
        End If
        Dim wSifren As String = lbltxtYIdAkcCen.Text.Trim
        If Konv.TxtVoInt(wSifren) <= 0 Then
            Odnovo_Y(False)
            Exit Sub
        End If
        Dim wDaliDatNab As Boolean = False
        Dim oSMCenArtProdGlava() As BazaTenokSMCenArtProd.SMCenArtProdGlava
        Dim iTek, iMax As Integer
        With Me.lstPerCenCeni
            .PocniCrtanje()
            .BrisiLista()

            Dim wSifArt As String
            Dim wNabCena As Decimal

            Dim wimeart As String
            Dim wdatumnab As String
            Dim wprodcena As Decimal
            Dim wakccena As Decimal
            Dim wakcpro As Decimal
            Dim wakcproStr As String
            Dim wakccenaStr As String
            Dim wVaziOdPois As String
            Dim wSmCenArtProdId As String
            Dim wOriginArt As String
            Dim wProcOsn As String

            Dim wArtRedica() As String

            Dim wNabCabRec As BazaTenokSMCenArtNab.NabCeniStru
            Dim wSMArtPodat As UnvSM.SMArtPodat

            mStrMsg = ""
            Dim wPostoi As Boolean = False

            If BazaTenokSMCenArtProd.PodigniCenGrupenID(Konv.TxtVoInt(wSifren), oSMCenArtProdGlava, mStrMsg) Then
                If oSMCenArtProdGlava IsNot Nothing Then
                    iMax = oSMCenArtProdGlava.Length - 1
                    For iTek = 0 To iMax
                        With oSMCenArtProdGlava(iTek)
                            ' The first stored row's purchase date becomes the default purchase
                            ' date for the whole list.
                            If iTek = 0 Then
                                txtYDefDatNabC.Value = oSMCenArtProdGlava(iTek).DatumNabC
                                wDaliDatNab = True
                            End If

                            wSifArt = oSMCenArtProdGlava(iTek).Sifra_Art
                            Dim wNCena1 As Decimal = 0
                            ' A purchase price found by article and stored date replaces the
                            ' article's current net purchase price, but only when it is above
                            ' zero.
                            If (BazaTenokSMCenArtNab.DajNabCenaDat(wSifArt, oSMCenArtProdGlava(iTek).DatumNabC, wNabCabRec)) Then
                                wNCena1 = wNabCabRec.NetoNabavna
                            End If

                            ' Resetting the record means an article that cannot be found still
                            ' produces a row. With a zero regular price, the reduction percent
                            ' shows 0.
                            wSMArtPodat = Nothing
                            wimeart = ""
                            wprodcena = 0
                            wProcOsn = ""
                            wNabCena = 0
                            If UnvSM.NajdiArtPodatEf(wSifArt, wSMArtPodat) Then
                                wimeart = wSMArtPodat.ImeArt
                                wprodcena = wSMArtPodat.ProdCenaBruto
                                wProcOsn = wSMArtPodat.ProcOsn.ToString
                                wNabCena = wSMArtPodat.NabCenaNeto
                                If wNCena1 > 0 Then
                                    wNabCena = wNCena1
                                    wSMArtPodat.NabCenaNeto = wNabCena
                                End If
                            End If
                            wSMArtPodat.AkcCenaBruto = oSMCenArtProdGlava(iTek).CenaProd
                            PresmProcenti_Y(wSMArtPodat, wakcpro, wakccena)

                            wakcproStr = wakcpro.ToString("0.00")
                            wVaziOdPois = oSMCenArtProdGlava(iTek).CenaProd.ToString("0.##")
                            wakccenaStr = wakccena.ToString("0.00")

                            wSmCenArtProdId = oSMCenArtProdGlava(iTek).SmCenArtProdId.ToString("0")
                            wOriginArt = oSMCenArtProdGlava(iTek).Sifra_Art
                            wdatumnab = oSMCenArtProdGlava(iTek).DatumNabC.ToShortDateString
                            ' Eleven values in grid column order. The stored id and the code as
                            ' loaded travel with the row beside the editable code, which lets a
                            ' later save tell edits from new entries.
                            wArtRedica = New String() {wSifArt, wimeart, wdatumnab, wakcproStr, wprodcena.ToString("0.##"), wVaziOdPois, wNabCena.ToString("0.00##"), wakccenaStr, wSmCenArtProdId, wOriginArt, wProcOsn}
                            lstPerCenCeni.DodajRedica(wArtRedica)
                        End With
                    Next
                End If
            End If
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
        ' A list whose end date has passed is shown read-only. Otherwise the dates stay locked
        ' while the default purchase date and the grid can be edited.
        If txtYVaziDo.Value < bDenesNaServerot Then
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
    ''' mPrec starts at 1. The chooser result 0 cancels, and 1 requires a loaded list id and reports
    ''' on it. 3 and 4 pass "N" and "S", and any other value passes "A" with id 0. If OpciiGrp
    ''' returns False, the zero check is skipped and the current mPrec still selects the report.
    ''' </summary>
    Private Sub IzvrsiPrikaz_Y()
        Dim mPrec As Integer
        Dim wOpis(3) As String
        wOpis(0) = resTek.GetStrRob("izbran-cen")
        wOpis(1) = resTek.GetStrRob("akt-akcii")
        wOpis(2) = resTek.GetStrRob("izminati-akcii")
        wOpis(3) = resTek.GetStrRob("site-akcii")
        mPrec = 1
        If Izbor.OpciiGrp("p-pecati", wOpis, mPrec) Then
            If mPrec = 0 Then
                Exit Sub
            End If
        End If
        If mPrec = 4 Then
            IzvSMR.SMCenProdGrupenDetalen("G", "S", 0)
        ElseIf mPrec = 3 Then
            IzvSMR.SMCenProdGrupenDetalen("G", "N", 0)
        ElseIf mPrec = 1 Then
            Dim mSift As Integer
            mSift = Konv.ObjVoInt(lbltxtYIdAkcCen.Text)
            If mSift <= 0 Then
                Msg.Kazi("ne-e-vnesen-id")
                Exit Sub
            End If
            IzvSMR.SMCenProdGrupenDetalen("G", "A", mSift)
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
    ''' Applies the typed reduction to the current price. For example, 200 with 15 gives 170,
    ''' rounded to TekParam.SmProdCZaokr decimals. The percent is then recomputed from the rounded
    ''' price, so the shown percent can differ slightly from what was typed.
    ''' </summary>
    Private Sub Presm_Akc_Cena_Y()
        Dim wPer As Decimal = Konv.TxtVoDec(txtYNamalProc.Text)
        Dim wTekCena As Decimal = Konv.TxtVoDec(txtYTekCena.Text)
        Dim wNovaCen As Decimal = Math.Round(wTekCena * (1 - wPer / 100), TekParam.SmProdCZaokr)
        txtYNovaCena.Text = wNovaCen.ToString("0.##")
        PresmProcenti_Txt_Y()
    End Sub

    ''' <summary>
    ''' The reduction percent is (1 - reduced / regular) × 100; for example, 170 against 200 gives
    ''' 15. A zero regular price gives 0 rather than dividing by zero. The margin is calculated from
    ''' the reduced price.
    ''' </summary>
    Private Sub PresmProcenti_Y(ByVal cArtPodat As UnvSM.SMArtPodat, ByRef wProcNamal As Decimal, ByRef wAkcMarza As Decimal)
        wProcNamal = 0
        If cArtPodat.ProdCenaBruto <> 0 Then
            wProcNamal = (1 - (cArtPodat.AkcCenaBruto / cArtPodat.ProdCenaBruto)) * 100
        End If
        PresmProdMarza(cArtPodat.NabCenaNeto, cArtPodat.AkcCenaBruto, cArtPodat.ProcOsn, wAkcMarza)
    End Sub
    ''' <summary>
    ''' Rebuilds the figures from the text boxes alone, so it reflects whatever the user has typed
    ''' rather than stored article data.
    ''' </summary>
    Private Sub PresmProcenti_Txt_Y()
        Dim cArtPodat As UnvSM.SMArtPodat
        cArtPodat.ProdCenaBruto = Konv.TxtVoDec(txtYTekCena.Text)
        cArtPodat.AkcCenaBruto = Konv.TxtVoDec(txtYNovaCena.Text)
        cArtPodat.NabCenaNeto = Konv.TxtVoDec(txtYTekNabCena.Text)
        cArtPodat.ProcOsn = Konv.TxtVoDec(txtProcOsnY.Text)

        Dim wProcNamal As Decimal
        Dim wMarzaSoAkc As Decimal
        PresmProcenti_Y(cArtPodat, wProcNamal, wMarzaSoAkc)

        txtYNamalProc.Text = wProcNamal.ToString("0.00")
        txtYMarzaSoAkc.Text = wMarzaSoAkc.ToString("0.00")
    End Sub
    ''' <summary>
    ''' Reorders the arguments for CistoPresmProcMarza, which takes the selling price first, then
    ''' ProcOsn, then the net purchase price.
    ''' </summary>
    Private Shared Sub PresmProdMarza(ByVal wNabCenaNeto As Decimal, ByVal wProdCenaBruto As Decimal, ByVal wProcOsn As Decimal, ByRef wProdMarza As Decimal)
        wProdMarza = CistoPresmProcMarza(wProdCenaBruto, wProcOsn, wNabCenaNeto)
    End Sub
    ''' <summary>
    ''' Fills the edit boxes for the code entered. An article with no reduced price starts with its
    ''' regular price, so the reduction shows 0.00. A dated purchase price above zero overrides the
    ''' master value, and wNabCena here receives the margin shown in txtYMarzaSoAkc.
    ''' </summary>
    Private Sub Napolni_Od_Art_Y()
        Dim wSifArt As String
        wSifArt = txtYSifArt.Text.Trim
        If wSifArt = "" Then
            Exit Sub
        End If
        Dim wNCena1 As Decimal = 0
        Dim wNabCabRec As BazaTenokSMCenArtNab.NabCeniStru

        If (BazaTenokSMCenArtNab.DajNabCenaDat(wSifArt, txtYDatumNabC.DatumBox.Value, wNabCabRec)) Then
            wNCena1 = wNabCabRec.NetoNabavna
        End If
        Dim wSMArtPodat As UnvSM.SMArtPodat
        Dim wImeArt As String
        Dim wNabCena As Decimal
        Dim wProcNamal As Decimal
        If UnvSM.NajdiArtPodatEf(wSifArt, wSMArtPodat) Then
            wImeArt = wSMArtPodat.ImeArt
            If wSMArtPodat.AkcCenaBruto = 0 Then wSMArtPodat.AkcCenaBruto = wSMArtPodat.ProdCenaBruto
            Dim wProdCena As Decimal = wSMArtPodat.ProdCenaBruto
            Dim wAkcCena As Decimal = wSMArtPodat.AkcCenaBruto
            Dim wProcOsn As Decimal = wSMArtPodat.ProcOsn
            Dim wNetoNab As Decimal = wSMArtPodat.NabCenaNeto
            If wNCena1 > 0 Then
                wNetoNab = wNCena1
                wSMArtPodat.NabCenaNeto = wNetoNab
            End If
            PresmProcenti_Y(wSMArtPodat, wProcNamal, wNabCena)
            txtProcOsnY.Text = wSMArtPodat.ProcOsn.ToString("0.##")
            txtYNovaCena.Text = wAkcCena.ToString("0.##")
            txtYTekCena.Text = wProdCena.ToString("0.##")
            txtYTekNabCena.Text = wNetoNab.ToString("0.00##")
            txtYNamalProc.Text = wProcNamal.ToString("0.00")
            txtYMarzaSoAkc.Text = wNabCena.ToString("0.00")
        End If
    End Sub
    ''' <summary>
    ''' Always allows moving to a new row.
    ''' </summary>
    Private Function OdiVoNovRedX(ByVal OdRed As Integer) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' The button only forwards to CistoPredloziX.
    ''' </summary>
    Private Sub cmdPrik2X_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrik2X.Click
        CistoPredloziX()
    End Sub
#End Region

End Class
