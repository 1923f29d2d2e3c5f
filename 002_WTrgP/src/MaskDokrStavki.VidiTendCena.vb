' Fills document line items with prices and discounts from tender, contract and price-list
' lookups, and also shows article info, swaps in alternative codes and builds a proposed item list
' from a stored procedure. VidiTendCena makes the central decision, and both StaviTendCeni (the
' document's Stavki array) and StaviTendCeniGrid (the MojList grid rows) call it once per item. It
' reads its settings from bVoForma and TekParam and always starts from the current document
' bVoForma.MojDokr. Through its ByRef flags wNajdeTend and wNajdeTendRabat it tells the caller
' whether the price and the discount may be written back. VidiTendCena and its helpers also
' recolor the shared lblTenderska label, so the label ends up reflecting the last item processed.
Imports System.Drawing.Printing
Imports System.Data.SqlClient

Partial Public Class MaskDokrStavki
    Inherits MaskBase

    ''' <summary>
    ''' Shows the article's Rok_Tra date in lblNekojInfo1 and, when the article has a non-blank Kto,
    ''' the ImeKup of that komint in lblNekojInfo2. A blank code or a failed Podigni clears both
    ''' labels.
    ''' </summary>
    Private Sub PrikTrajn(ByVal wSifArt As String)

        If wSifArt = "" Then
            BlanNekojInfo()
            Exit Sub
        End If

        Dim wPoraka As Greski
        Dim wArtikl As New BazaArtikl
        Dim wPorakaKomint As Greski
        With wArtikl
            If .Podigni(wSifArt, PodigniOpcii.Postoecki, wPoraka) Then
                lblNekojInfo1.Text = .Rok_Tra.ToShortDateString
                ' The second label is cleared first, so a name from the previous article does not
                ' remain when Kto is blank or the komint lookup fails.
                lblNekojInfo2.Text = ""
                If .Kto.Trim <> "" Then
                    With New BazaKomint
                        If .Podigni(wArtikl.Kto, PodigniOpcii.Postoecki, wPorakaKomint) Then
                            lblNekojInfo2.Text = .ImeKup
                        End If
                    End With
                End If
            Else
                BlanNekojInfo()
            End If
        End With

    End Sub

    Private Sub BlanNekojInfo()
        lblNekojInfo1.Text = ""
        lblNekojInfo2.Text = ""
    End Sub

    ''' <summary>
    ''' Replaces each item's STSifra_Art in place with the article's trimmed AltSifra, padded by
    ''' SrediSifra to TekParam.ArtSir, loading through the given connection. Items whose article
    ''' fails to load or has a blank AltSifra keep their code, and so does every item when
    ''' AlfaKatart is "D". The caller sees the changes because the array elements themselves are
    ''' modified.
    ''' </summary>
    Public Sub NapolniSoAltSifra(ByVal acStavki() As WTrgP.Stavr, ByVal cnNekoja As SqlConnection)

        If acStavki Is Nothing Then Exit Sub

        Dim wLimit As Integer = acStavki.Length
        Dim wAkt As Integer
        Dim wAltSifra As String
        For wAkt = 0 To wLimit - 1
            Dim wSifArt As String = acStavki(wAkt).STSifra_Art
            With New BazaArtikl
                Dim wPoraka As Greski
                If .Podigni(wSifArt, PodigniOpcii.Postoecki, wPoraka, cnNekoja) Then
                    wAltSifra = .AltSifra.Trim
                    If wAltSifra <> "" AndAlso TekParam.AlfaKatart <> "D" Then
                        wAltSifra = TekProm.SrediSifra(wAltSifra, TekParam.ArtSir)
                        acStavki(wAkt).STSifra_Art = wAltSifra
                    End If
                End If
            End With
        Next wAkt

    End Sub

    ''' <summary>
    ''' Replaces the caller's Stavki, which is passed ByRef, with one item per row of
    ''' SP_PredlogTreb, taking Sifra_Art as the code and Predlog as the quantity. The giving and
    ''' receiving units come from the current document.
    ''' </summary>
    Public Sub ZemiPoOptZal(ByRef Stavki() As Stavr)
        Dim selectCMD As New SqlCommand
        Dim rsPredlogTreb As SqlDataReader

        Dim wSifArt As String

        Dim wKolic As Decimal

        Dim w As Integer
        Dim wBrojRedici As Integer

        Dim wBroj As Integer = -1

        ' The array starts with 51 slots (0..50) and grows 50 at a time. The 51st row (wBroj = 50)
        ' still fits, and the 52nd (wBroj = 51) grows the array to 0..100.
        WBrojRedici = 50
        ReDim Stavki(WBrojRedici)

        Try
            With selectCMD
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_PredlogTreb"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe_Dava", bVoForma.MojDokr.Sifra_oe))
                .Parameters.Add(New SqlParameter("@Sifra_Oe_Prima", bVoForma.MojDokr.Sifra_prim))
                .Parameters.Add(New SqlParameter("@MinMaxOptPod", "M"))
                .Parameters.Add(New SqlParameter("@MinMaxOptDo", "X"))
                rsPredlogTreb = .ExecuteReader
            End With
            With rsPredlogTreb
                While .Read
                    wKolic = Convert.ToDecimal(.Item("Predlog"))
                    wSifArt = Convert.ToString(.Item("Sifra_Art"))

                    wBroj += 1
                    If wBroj > WBrojRedici Then
                        WBrojRedici += 50
                        ReDim Preserve Stavki(WBrojRedici)
                    End If
                    w = wBroj
                    Stavki(w).STSifra_Art = wSifArt
                    Stavki(w).STKolic = wKolic
                End While
                .Close()
            End With
            ' Trims the array to exactly the rows read. With no rows wBroj stays -1, so the result
            ' is an empty array.
            ReDim Preserve Stavki(wBroj)

        Catch vErrGlav As Exception
            ' On any failure the reader is closed if possible, and the inner Try ignores a close
            ' that fails because the reader was never opened. The caller then gets an empty array
            ' and the message is shown.
            Try
                rsPredlogTreb.Close()
            Catch
            End Try
            ReDim Stavki(-1)
            MsgBox(vErrGlav.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Applies VidiTendCena to every item of the current document that has a code. The price is
    ''' written only when it was found and is positive. The discount goes to STUcesOsn when
    ''' RabatiPovekeIma is true and to STUces otherwise.
    ''' </summary>
    Public Sub StaviTendCeni() 'Nadvor od Stavkite
        If bVoForma.MojDokr.Stavki Is Nothing Then Exit Sub
        Dim selectCMD As New SqlCommand

        Dim i As Integer
        Dim wSifArt As String
        Dim wTend, wTendRabat As Decimal
        Dim wNajdeTend As Boolean
        Dim wNajdeTendRabat As Boolean
        Dim wSifVal As String

        For i = 0 To UBound(bVoForma.MojDokr.Stavki)
            With bVoForma.MojDokr.Stavki(i)
                wSifArt = .STSifra_Art
                If wSifArt = "" Then Continue For
                ' The outputs are reset per item because VidiTendCena can return early without
                ' assigning them, which would otherwise carry the previous item's result forward.
                wTend = 0
                wNajdeTend = False
                wNajdeTendRabat = False
                wTendRabat = 0
                VidiTendCena(wTend, wSifArt, selectCMD, wNajdeTend, wNajdeTendRabat, wTendRabat, wSifVal, False)
                ' Both tests are needed, because several branches set wNajdeTend with a zero
                ' price, and a zero must not overwrite the item's existing price.
                If wTend > 0 Then
                    If wNajdeTend Then
                        .STDokCena = wTend
                    End If
                End If
                If wNajdeTendRabat Then
                    If RabatiPovekeIma() Then
                        .STUcesOsn = wTendRabat
                    Else
                        .STUces = wTendRabat
                    End If
                End If
                ' When both form settings match and DajRabatZaAkcija returns True, STUces is set
                ' from wTendRabat as it stands after that call, overriding the discount written
                ' just above.
                If bVoForma.PovRabatiVoGrid = "2" AndAlso bVoForma.AkciiPodelKup = "1" AndAlso UnvMater.DajRabatZaAkcija(wSifArt, bVoForma.SegaKomintKDrugo1, bVoForma.txtDatum_dok.Value, wTendRabat, bVoForma.MojDokr.Sifra_Kup) Then
                    .STUces = wTendRabat
                End If
            End With
        Next i
    End Sub

    ''' <summary>
    ''' Does the same as StaviTendCeni but on grid rows 1..BrojNaRedici, writing "cena" and "rabat"
    ''' as text. The discount always goes to the single "rabat" column, and the grid is refreshed
    ''' once after all rows.
    ''' </summary>
    Public Sub StaviTendCeniGrid()
        Dim i As Integer
        Dim wSifArt As String
        Dim wTend, wTendRabat As Decimal
        Dim wNajdeTend As Boolean
        Dim wNajdeTendRabat As Boolean
        Dim wSifVal As String = ""

        Dim selectCMD As New SqlCommand

        With MojList
            For i = 1 To MojList.BrojNaRedici
                wSifArt = .Pole("sifra_art", i).trim
                If wSifArt = "" Then Continue For
                wTend = 0
                wNajdeTend = False
                wNajdeTendRabat = False
                wTendRabat = 0
                VidiTendCena(wTend, wSifArt, selectCMD, wNajdeTend, wNajdeTendRabat, wTendRabat, wSifVal, False)
                If wTend > 0 Then
                    If wNajdeTend Then
                        .Stavi("cena", i, wTend.ToString)
                    End If
                End If
                If wNajdeTendRabat Then
                    .Stavi("rabat", i, wTendRabat.ToString)
                End If
            Next i
            .OsveziOdLista()
        End With
    End Sub

    ''' <summary>
    ''' Cena is both input and output: several paths leave it untouched, and the "S" paths fall back
    ''' to the caller's value. The flags are cleared only inside this method's later steps or inside
    ''' VidiTendCenaDog, so callers must reset them before each call. wSamoPrik is only passed
    ''' through to VidiTendCenaDog.
    ''' </summary>
    Private Sub VidiTendCena(ByRef Cena As Decimal, ByVal wSifArt As String, ByVal selCmd As SqlCommand, ByRef wNajdeTend As Boolean, ByRef wNajdeTendRabat As Boolean, ByRef wTendRabat As Decimal, ByRef wSifVal As String, ByVal wSamoPrik As Boolean)
        Dim wTendCena As Decimal

        ' Contract prices are tried first. A positive contract price wins and ends the search. A
        ' zero price also ends it unless FirmaSoMagR is set, in which case the tender logic below
        ' runs as well.
        If TekParam.CenDog = "D" Then
            Dim wTendCena1 As Decimal = 0
            VidiTendCenaDog(wTendCena1, wSifArt, selCmd, wNajdeTend, wNajdeTendRabat, wTendRabat, wSifVal, wSamoPrik)
            If wTendCena1 > 0 Then
                Cena = wTendCena1
            End If
            If (Not TekParam.FirmaSoMagR) OrElse wTendCena1 > 0 Then
                Exit Sub
            End If
        End If

        ' Decides whether the document qualifies for tender prices. wTendKomint is set for an
        ' outgoing document (VlIzl "I") whose type is listed in acTendCeniTipd, for type "1" with
        ' DaliAvic "D", or for a listed incoming type when TendCeniMat is "2".
        Dim wJaNajdovKomint As Boolean
        Dim wTendKupIlKomint As String
        Dim wTendKomint As Boolean = False
        If bVoForma.TendCeniMat = "I" OrElse bVoForma.TendCeniMat = "2" Then
            If bVoForma.TendCeniTipd <> "" AndAlso bVoForma.MojDokr.VlIzl = "I" AndAlso Array.IndexOf(bVoForma.acTendCeniTipd, bVoForma.MojDokr.Sifra_dok) >= 0 Then
                wTendKomint = True
            End If
        End If
        ' The empty branch keeps wTendKomint already set by the check above, so the later
        ' alternatives are not tested.
        If wTendKomint Then
        ElseIf bVoForma.TendCeniMat = "I" AndAlso bVoForma.MojDokr.Sifra_dok = "1" AndAlso TekParam.DaliAvic = "D" Then
            wTendKomint = True
        ElseIf bVoForma.TendCeniMat = "2" AndAlso bVoForma.TendCeniTipdVlez <> "" AndAlso bVoForma.MojDokr.VlIzl = "V" AndAlso Array.IndexOf(bVoForma.acTendCeniTipdVlez, bVoForma.MojDokr.Sifra_dok) >= 0 Then  '20120626
            wTendKomint = True
        ElseIf bVoForma.SegaCeniKomintTend OrElse (((bVoForma.TendProbajPren = "D") OrElse (bVoForma.TendProbajPren = "F")) AndAlso (bVoForma.MojDokr.Sifra_Za = "3" AndAlso PredvidenaCena = 1 AndAlso TekParam.CeniFixKolku > 0)) Then
        Else
            ' Any other setup leaves without touching Cena or the flags. Flags set by the contract
            ' step therefore stay as they were.
            If bVoForma.SegaCeniGenerTend Then
                lblTenderska.text = ""
                lblTenderska.BackColor = System.Drawing.Color.WhiteSmoke
            Else
            End If
            Exit Sub
        End If
        ' Only the nine-argument lookup in the final Else fills JaNajdovKomint, and the
        ' SpecGrpCenKom "S" test further down reads it.
        Dim JaNajdovKomint As Boolean = False
        If bVoForma.TendProbajPren = "F" AndAlso bVoForma.MojDokr.Sifra_Za = "3" Then
            wTendCena = 0  'zatoa sto kupuvam mat a baram naplatna cena na polufabrikat 'samoprik=true
        ElseIf bVoForma.TendCeniMat = "M" Then
            Dim WSifraKup As String = "900006"
            wTendCena = UnvMater.CenaTendNajdi(wSifArt, WSifraKup, bVoForma.MojDokr.Datum_dok, wTendRabat, wJaNajdovKomint, wTendKupIlKomint, wSifVal)
        ElseIf bVoForma.TendCeniMat = "G" AndAlso bVoForma.KomintTipKup = "6" Then
            Dim WSifraKup As String = "900006"
            If bVoForma.OsnCenKom <> "" Then
                WSifraKup = bVoForma.OsnCenKom
            End If
            wTendCena = UnvMater.CenaTendNajdi(wSifArt, WSifraKup, bVoForma.MojDokr.Datum_dok, wTendRabat, wJaNajdovKomint, wTendKupIlKomint, wSifVal)
        Else
            ' The default case uses the document's own customer and lets AdjTendRabat replace the
            ' discount with the returned popust for listed document types.
            Dim wPopustTend As Decimal = 0
            wTendCena = UnvMater.CenaTendNajdi(wSifArt, bVoForma.MojDokr.Sifra_Kup, bVoForma.MojDokr.Datum_dok, wTendRabat, wJaNajdovKomint, wTendKupIlKomint, wSifVal, wPopustTend, JaNajdovKomint)
            AdjTendRabat(wTendRabat, wPopustTend)
            ' When no price is found and OsnCenKomBazen is set, the lookup is retried with a code
            ' built by NapraviSifKupCenovnik. A blank SegaKojaCenKom yields "", which skips the
            ' retry.
            If wTendCena = 0 AndAlso bVoForma.OsnCenKomBazen <> "" Then
                Dim wSifKup As String = NapraviSifKupCenovnik(bVoForma.OsnCenKomBazen, bVoForma.SegaKojaCenKom)
                If wSifKup <> "" Then
                    wTendCena = UnvMater.CenaTendNajdi(wSifArt, wSifKup, bVoForma.MojDokr.Datum_dok, wTendRabat, wJaNajdovKomint, wTendKupIlKomint, wSifVal, wPopustTend, JaNajdovKomint)
                    AdjTendRabat(wTendRabat, wPopustTend)
                End If
            End If
        End If
        ' Reset here because the contract step may have raised the flags before falling through.
        wNajdeTend = False
        wNajdeTendRabat = False
        ' Accepts the result on a positive price, on a qualifying document, on a positive discount
        ' in mode "2", or when mode "S" matched a komint record.
        If wTendCena > 0 OrElse wTendKomint OrElse (bVoForma.SpecGrpCenKom = "2" AndAlso wTendRabat > 0) OrElse (bVoForma.SpecGrpCenKom = "S" AndAlso JaNajdovKomint <> False) Then
            AdjCenaTend1(selCmd, wTendCena)
            ' A fresh zero Decimal is passed as the discount, so the discount already found
            ' survives the group or base price lookup.
            If wTendCena <= 0 AndAlso bVoForma.SpecGrpCenKom = "2" AndAlso wTendRabat > 0 Then 'za da vazi i da se proba no bez cena
                ProbajCenaGrupaIliOsnCen(selCmd, wSifArt, wTendCena, New Decimal)
            ElseIf wTendCena <= 0 AndAlso bVoForma.SpecGrpCenKom = "S" Then
                wTendCena = Cena
            End If
            ' A listed incoming document with no price returns with both flags False, so the
            ' caller keeps its price and discount.
            If wTendCena <= 0 AndAlso bVoForma.TendCeniMat = "2" AndAlso bVoForma.TendCeniTipdVlez <> "" AndAlso bVoForma.MojDokr.VlIzl = "V" AndAlso Array.IndexOf(bVoForma.acTendCeniTipdVlez, bVoForma.MojDokr.Sifra_dok) >= 0 Then  '20120626
                Exit Sub
            Else
                ' Otherwise the price is accepted even when it is zero; only the label
                ' distinguishes a real tender price.
                Cena = wTendCena
                wNajdeTend = True
                If wTendCena > 0 Then
                    lblTenderska.text = "tend"
                    lblTenderska.BackColor = System.Drawing.Color.Pink
                Else
                    lblTenderska.text = ""
                    lblTenderska.BackColor = System.Drawing.Color.WhiteSmoke
                End If
                ' The discount flag is raised for a positive discount with CenKomRabatTend "D",
                ' and unconditionally for CenKomRabatTend "2" or SpecGrpCenKom "S", even when the
                ' discount is zero.
                If wTendRabat > 0 AndAlso bVoForma.CenKomRabatTend = "D" Then
                    wNajdeTendRabat = True
                ElseIf bVoForma.CenKomRabatTend = "2" OrElse bVoForma.SpecGrpCenKom = "S" Then
                    wNajdeTendRabat = True
                End If
            End If
        ElseIf wTendRabat > 0 AndAlso bVoForma.CenKomRabatTend = "D" Then
            wNajdeTendRabat = True
            lblTenderska.text = "tend"
            lblTenderska.BackColor = System.Drawing.Color.Pink
        ElseIf TrebaSpecGrpCenKom() Then
            Dim wSifKup As String = OdrSpcKom()
            If wSifKup <> "" Then
                wTendCena = UnvMater.CenaTendNajdi(wSifArt, wSifKup, bVoForma.MojDokr.Datum_dok, wTendRabat, wJaNajdovKomint, wTendKupIlKomint, "")
            End If
            If wTendCena > 0 Then
                AdjCenaTend1(selCmd, wTendCena)
                Cena = wTendCena
                wNajdeTend = True
                lblTenderska.text = "tend"
                lblTenderska.BackColor = System.Drawing.Color.Pink
            End If
        ElseIf bVoForma.SpecGrpCenKom = "2" OrElse bVoForma.SpecGrpCenKom = "5" Then
            ProbajCenaGrupaIliOsnCen(selCmd, wSifArt, wTendCena, wTendRabat)
            If wTendCena > 0 Then
                lblTenderska.text = "tend"
                lblTenderska.BackColor = System.Drawing.Color.Pink
            Else
                lblTenderska.text = ""
                lblTenderska.BackColor = System.Drawing.Color.WhiteSmoke
            End If
            Cena = wTendCena
            wNajdeTend = True
            If bVoForma.SpecGrpCenRabat = "N" Then
                wNajdeTendRabat = False
            Else
                wNajdeTendRabat = True
            End If
        ElseIf bVoForma.SpecGrpCenKom = "S" Then
            ProbajCenaGrupaStandardFors(selCmd, wSifArt, Cena, wTendRabat)
            lblTenderska.Text = "tend"
            lblTenderska.BackColor = System.Drawing.Color.Pink
            wNajdeTend = True
            wNajdeTendRabat = True

        ElseIf bVoForma.SpecGrpCenKom = "P" Then
            Dim wCenaSoDDV As String
            If bVoForma.chkSoDanok.Checked Then
                wCenaSoDDV = "D"
            Else
                wCenaSoDDV = "N"
            End If
            UnvMater.NajdiPoslProdCenaZaKup(bVoForma.txtSifra_kup.Text, "", wSifArt, Cena, wCenaSoDDV, "I", wTendRabat)
            lblTenderska.text = "posl"
            lblTenderska.BackColor = System.Drawing.Color.Beige
            wNajdeTend = True
            If wTendRabat > 0 Then
                wNajdeTendRabat = True
            End If
        Else
            lblTenderska.Text = ""
            lblTenderska.BackColor = System.Drawing.Color.WhiteSmoke
        End If
    End Sub

    ''' <summary>
    ''' Clears wSifVal, then returns with the other outputs untouched when the form has no contract
    ''' prices. Otherwise it shows the contract and realized quantities with up to three decimals,
    ''' so 12.5 shows as "12.5" and 3 as "3". A positive price is converted for tax and raises both
    ''' flags, while a discount alone raises only the discount flag.
    ''' </summary>
    Private Sub VidiTendCenaDog(ByRef Cena As Decimal, ByVal wSifArt As String, ByVal selCmd As SqlCommand, ByRef wNajdeTend As Boolean, ByRef wNajdeTendRabat As Boolean, ByRef wTendRabat As Decimal, ByRef wSifVal As String, ByVal wSamoPrik As Boolean)

        Dim wTendCena As Decimal
        Dim DanCena As String
        Dim wTL As String
        Dim wVid As Boolean = False
        wSifVal = ""

        If Not bVoForma.CenDogIma Then
            lblTenderska.Text = ""
            lblTenderska.BackColor = System.Drawing.Color.WhiteSmoke
            lblDogKolic.Text = ""
            lblRealKolic.Text = ""
            Exit Sub
        End If

        Dim wDogKolic As Decimal
        Dim wPodelba As String
        Dim wRealKolic As Decimal
        Dim wProcDanok As Decimal
        Dim wJaNajdovKomint As Boolean = False

        wTendCena = BazaCenovnikDog.CenaTendDogNajdi(wSifArt, bVoForma.MojDokr.Sifra_Kup, bVoForma.MojDokr.DogBr, bVoForma.MojDokr.Datum_dok, wTendRabat _
                , DanCena, wDogKolic, wPodelba, wTL, wProcDanok, wJaNajdovKomint, bVoForma.CenDogProvKolic, wRealKolic)
        lblDogKolic.Text = wDogKolic.ToString("0.###")
        lblRealKolic.Text = wRealKolic.ToString("0.###")
        wNajdeTend = False
        wNajdeTendRabat = False
        If wTendCena > 0 Then
            AdjCenaTendDog(selCmd, wTendCena, DanCena, wProcDanok)
            Cena = wTendCena
            wNajdeTend = True
            wNajdeTendRabat = True
            If wTendCena > 0 Then
                lblTenderska.Text = "tend"
                lblTenderska.BackColor = System.Drawing.Color.Pink
            Else
                lblTenderska.Text = ""
                lblTenderska.BackColor = System.Drawing.Color.WhiteSmoke
            End If
        ElseIf wTendRabat > 0 Then
            wNajdeTendRabat = True
            lblTenderska.Text = "tend"
            lblTenderska.BackColor = System.Drawing.Color.Pink
        Else
            lblTenderska.Text = ""
            lblTenderska.BackColor = System.Drawing.Color.WhiteSmoke
        End If
    End Sub

    ''' <summary>
    ''' True only for mode "R", except when SpecGrpCenKomSamoPren is "D" and the document's Sifra_Za
    ''' is not "3".
    ''' </summary>
    Private Function TrebaSpecGrpCenKom() As Boolean
        If bVoForma.SpecGrpCenKom = "R" Then
            If bVoForma.SpecGrpCenKomSamoPren = "D" AndAlso bVoForma.MojDokr.Sifra_Za <> "3" Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Adds the integer values of both texts and pads the sum with SrediSifra to width 6. A blank
    ''' wKojaCenaGlava returns "" so callers skip the lookup.
    ''' </summary>
    Private Shared Function NapraviSifKupCenovnik(ByVal wOsnCenKomBazen As String, ByVal wKojaCenaGlava As String) As String
        If wKojaCenaGlava.Trim = "" Then Return ""
        Return TekProm.SrediSifra((Konv.TxtVoInt(wOsnCenKomBazen) + Konv.TxtVoInt(wKojaCenaGlava)).ToString, 6)
    End Function

    ''' <summary>
    ''' Converts a positive contract price to match the form's tax mode. For example, a price of 100
    ''' stored without tax (DanCena "N") at 18% becomes 118 when chkSoDanok is checked, and 118
    ''' stored with tax becomes 100 when it is unchecked. Zero or negative prices are left
    ''' unchanged.
    ''' </summary>
    Private Sub AdjCenaTendDog(ByVal selCmd As SqlCommand, ByRef Cena1 As Decimal, ByVal DanCena As String, ByVal ProcDanok As Decimal)

        If Cena1 > 0 Then
            If DanCena = "N" Then
                If bVoForma.chkSoDanok.Checked Then
                    Cena1 *= (1 + ProcDanok / 100)
                End If
            Else
                If Not bVoForma.chkSoDanok.Checked Then
                    Cena1 /= (1 + ProcDanok / 100)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Modes "2", "S" and "5" use the trimmed OsnCenKom, or "000001" when it is blank. Other modes
    ''' pick a code from the checked price button, and with none checked the result is "", which
    ''' makes callers skip the lookup.
    ''' </summary>
    Private Function OdrSpcKom() As String
        Dim wSifKup As String = ""
        If bVoForma.SpecGrpCenKom = "2" OrElse bVoForma.SpecGrpCenKom = "S" OrElse bVoForma.SpecGrpCenKom = "5" Then
            If bVoForma.OsnCenKom.Trim <> "" Then
                wSifKup = bVoForma.OsnCenKom.Trim
            Else
                wSifKup = "000001"
            End If
        Else
            If btnCena1.Checked Then
                If bVoForma.OsnCenKom <> "" Then
                    wSifKup = bVoForma.OsnCenKom
                Else
                    wSifKup = "900001"
                End If
            ElseIf btnCena2.Checked Then
                wSifKup = "900002"
            ElseIf btnCena3.Checked Then
                wSifKup = "900003"
            ElseIf btnSpeCena.Checked Then
                wSifKup = "900004"
            End If
        End If
        Return wSifKup
    End Function

    Private Sub ProbajCenaGrupaIliOsnCen(ByVal selCmd As SqlCommand, ByVal wSifArt As String, ByRef Cena1 As Decimal, ByRef wTendRabat As Decimal)
        'First Test If Article is selected in Group

        Dim wSifKup As String
        ' Mode "5" looks up the SegaKomintKDrugo1 code padded to width 6, or nothing when it is
        ' blank. Other modes use KomintTipKup.
        If bVoForma.SpecGrpCenKom = "5" Then
            If bVoForma.SegaKomintKDrugo1.Trim = "" Then
                wSifKup = ""
            Else
                wSifKup = TekProm.SrediSifra(bVoForma.SegaKomintKDrugo1, 6)
            End If
        Else
            wSifKup = bVoForma.KomintTipKup
        End If
        Dim wJaNajdovKomint As Boolean
        Dim wTendKupIlKomint As String
        If wSifKup <> "" Then
            Dim wSifVal As String = ""
            Cena1 = UnvMater.CenaTendNajdi(wSifArt, wSifKup, bVoForma.MojDokr.Datum_dok, wTendRabat, wJaNajdovKomint, wTendKupIlKomint, wSifVal)
            AdjCenaTend1(selCmd, Cena1)
            If Cena1 > 0 Then
                Exit Sub
            End If
        End If

        ' The second lookup overwrites Cena1 even with zero. Its discount is kept apart and used
        ' only when the first lookup gave no positive discount.
        wSifKup = OdrSpcKom()
        If wSifKup <> "" Then
            Dim wSifVal As String = ""
            Dim wTendRabatBaz As Decimal
            Cena1 = UnvMater.CenaTendNajdi(wSifArt, wSifKup, bVoForma.MojDokr.Datum_dok, wTendRabatBaz, wJaNajdovKomint, wTendKupIlKomint, wSifVal)
            AdjCenaTend1(selCmd, Cena1)
            If wTendRabat <= 0 Then
                wTendRabat = wTendRabatBaz  '20100923
            End If
        End If
    End Sub

    ''' <summary>
    ''' Success here is judged by the lookup's found flag rather than by the price. A found record
    ''' ends the search after the discount adjustment even at zero price, and Cena changes only when
    ''' the found price is positive. A miss falls back to the OdrSpcKom code.
    ''' </summary>
    Private Sub ProbajCenaGrupaStandardFors(ByVal selCmd As SqlCommand, ByVal wSifArt As String, ByRef Cena As Decimal, ByRef wTendRabat As Decimal)

        Dim wJaNajdovKomint As Boolean
        Dim wTendKupIlKomint As String
        Dim wSifKup As String = bVoForma.KomintTipKup
        Dim wPopust As Decimal = 0
        Dim wJaNajdov As Boolean = False

        If wSifKup <> "" Then
            Dim wSifVal As String = ""
            Dim Cena1 As Decimal = UnvMater.CenaTendNajdi(wSifArt, wSifKup, bVoForma.MojDokr.Datum_dok, wTendRabat, wJaNajdovKomint, wTendKupIlKomint, wSifVal, wPopust, wJaNajdov)
            AdjCenaTend1(selCmd, Cena1)
            If wJaNajdov Then
                AdjTendRabat(wTendRabat, wPopust)
                If Cena1 > 0 Then
                    Cena = Cena1
                End If
                Exit Sub
            End If
        End If

        wSifKup = OdrSpcKom()
        If wSifKup <> "" Then
            Dim wSifVal As String = ""
            Dim Cena1 As Decimal = UnvMater.CenaTendNajdi(wSifArt, wSifKup, bVoForma.MojDokr.Datum_dok, wTendRabat, wJaNajdovKomint, wTendKupIlKomint, wSifVal, wPopust, wJaNajdov)
            AdjCenaTend1(selCmd, Cena1)
            If wJaNajdov Then
                If Cena1 > 0 Then
                    Cena = Cena1
                End If
                AdjTendRabat(wTendRabat, wPopust)
            End If
        End If
    End Sub

    ''' <summary>
    ''' For document types listed in acTipdGotovTend, the discount is replaced by the popust
    ''' returned by the lookup. Otherwise it is left unchanged.
    ''' </summary>
    Private Sub AdjTendRabat(ByRef wTendRabat As Decimal, ByVal wPopustGot As Decimal)
        If bVoForma.TipdGotovTend <> "" AndAlso Array.IndexOf(bVoForma.acTipdGotovTend, bVoForma.MojDokr.Sifra_dok) >= 0 Then
            wTendRabat = wPopustGot
        End If
    End Sub

End Class
