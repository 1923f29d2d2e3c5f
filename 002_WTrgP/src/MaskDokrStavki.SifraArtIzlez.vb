' Validates the article code of a document line when the user leaves that field, and works out the
' line's derived prices and amounts. txtSifraArt_Izlez runs the permission checks
' (ProvDozvolenArt, ProvPozLista) and then loads the article's extra fields, discount, colour,
' size and weighed quantity. It then warns about duplicate lines, customer/article and firm
' mismatches, and sets the quantity from package barcodes. The remaining routines read txtCena,
' txtRabat, lblProcOsn, txtPCena and the document's Kasa, and write the selling price, tax per
' unit, line total and the difference and margin percentages. Most of them share one tax factor.
' It is 1 when the document and warehouse tax checkboxes agree, a division by (1 + rate) when
' document prices include tax, and a multiplication otherwise.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class MaskDokrStavki
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Fills the supplier from the given list row only when the row index is positive and the
    ''' form's suggestion mode is "R". The supplier box must also not already convert to a positive
    ''' number, so a supplier the user entered is never overwritten.
    ''' </summary>
    Private Sub PredlDobavFlex(ByVal KojaRedica As Integer)
        If KojaRedica > 0 Then
            If bVoForma.PredlDobavKako = "R" Then
                If Konv.TxtVoInt(txtDobav.Text) <= 0 Then
                    txtDobav.Text = MojList.Pole("dobav", KojaRedica)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the colour and size codes captured from the barcode only into boxes that are still
    ''' empty, and only when DaliPelveLin is "D". Values already typed stay as they are.
    ''' </summary>
    Private Sub DajBojaGol_Od_BarKod()
        If TekParam.DaliPelveLin = "D" Then
            If txtSifBoja.Text = "" Then
                If txtSifraArt.Sifra_Boja <> "" Then
                    txtSifBoja.Text = txtSifraArt.Sifra_Boja
                End If
            End If
            If txtSifVel.Text = "" Then
                If txtSifraArt.Sifra_Gol <> "" Then
                    txtSifVel.Text = txtSifraArt.Sifra_Gol
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the weighed quantity with up to three decimals, so 1.25 becomes "1.25" and 2 becomes
    ''' "2". It then resets MerenaKolic to 0, so further calls do nothing until a new scale barcode
    ''' sets it again.
    ''' </summary>
    Private Sub DajKolic_Od_BarKod()
        If TekParam.BarVagaKonfig.BarKonfigAktiven = True AndAlso TekParam.BarVagaKonfig.BarMatDokAktiven = True Then
            If txtSifraArt.MerenaKolic <> 0 Then
                txtKolic.Text = txtSifraArt.MerenaKolic.ToString("0.###")
                txtSifraArt.MerenaKolic = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on the provisional-value event and loads the same fields as the exit path, but passes
    ''' True to NajdiDodPolinja. It skips the permission checks, the discount lookup and the weighed
    ''' quantity.
    ''' </summary>
    Private Sub txtSifraArt_ImamVrednost() Handles txtSifraArt.ImamPrivrVrednost
        NajdiDodPolinja(txtSifraArt.Text, txtSifraArt.ImaPromena, True)
        NajdiPrimaPolinja(txtSifraArt.Text)
        PrikDodPolinja()
        FcePresm()
        DajBojaGol_Od_BarKod()
    End Sub
	
	''' <summary>
	''' Returns False as soon as a blocking check fails and True otherwise. The article fields are
	''' loaded only after the two permission checks have passed.
	''' </summary>
	Private Function txtSifraArt_Izlez() As Boolean
        Dim wPom As String
        Dim wDozvArt As Boolean
        Dim wBrLiniIstArt As Integer
        Dim wIstArtZaPrajDrPor As Boolean

        Dim wNemaKom As Boolean
        Dim wDodeliGol As Boolean
        Dim wDodeliBoja As Boolean

        Dim wBegunitArt As String
        Dim wGreska As Boolean

        Dim k As Integer
        Dim bPom As Boolean
        Dim wDozArt As Boolean

        Dim wOdBarKod As Boolean
        Dim wKolicVoPak As Decimal
        Dim wMerenaKolic As Boolean

        ' An empty code skips the permission checks, but every later step still runs with the
        ' empty code.
        If txtSifraArt.Text.Trim <> "" Then
            If ProvDozvolenArt() = False Then
                Return False
            End If

            ' The positive-list check applies only when FixMarzaFond is above 1.
            If bVoForma.FixMarzaFond > 1 Then 'pozitivna lista
                If ProvPozLista() = False Then
                    Return False
                End If
            End If
        End If

        ' Here NajdiDodPolinja gets False as its third argument, where the value-changed handler
        ' passes True.
        NajdiDodPolinja(txtSifraArt.Text, txtSifraArt.ImaPromena, False)
        NajdiPrimaPolinja(txtSifraArt.Text)
        NajdiRabat()
        PrikDodPolinja()
        FcePresm()

        DajBojaGol_Od_BarKod()
        ' This flag must be taken before DajKolic_Od_BarKod, because that call resets MerenaKolic
        ' to 0. The flag is used at the end to stop a weighed quantity from being replaced by "1".
        wMerenaKolic = TekParam.BarVagaKonfig.BarKonfigAktiven = True AndAlso TekParam.BarVagaKonfig.BarMatDokAktiven = True AndAlso txtSifraArt.MerenaKolic <> 0
        DajKolic_Od_BarKod()

        ' The duplicate-article warning runs for settings "D" and "2". It is switched off for
        ' document kind "6" when KonvZelezo is "D".
        If TekParam.DvaIstiArtJavi = "D" OrElse TekParam.DvaIstiArtJavi = "2" Then
            wDozArt = True
            If TekParam.KonvZelezo = "D" Then
                If bVoForma.MojDokr.Sifra_dok = "6" Then
                    wDozArt = False
                End If
            End If
            If wDozArt Then
                ' A duplicate never blocks the exit. When ProvIstiArt returns True, the message
                ' shows wBrLiniIstArt, and bImaDaOdisNaLin keeps that line number only if the user
                ' confirms the jump.
                wDozvArt = ProvIstiArt(txtSifraArt.Text.Trim, MojList.TekovnaRedica, wBrLiniIstArt)
                If wDozvArt Then
                    If Msg.Norrelor("art-poveke-stv", txtSifraArt.Text + ": Linija " + wBrLiniIstArt.ToString, DaNe.Ne, True, "odi-na-stavkata", "") Then
                        bImaDaOdisNaLin = wBrLiniIstArt
                    End If
                End If
            End If
        End If

        ' Applies only to documents with a positive sign whose Sifra_Za is not "3". The exit is
        ' refused only when MozeArtKom fails, wNemaKom is set and the user declines. A failure
        ' without wNemaKom passes silently.
        If bVoForma.SegaKomintDozvArt AndAlso bVoForma.AltSifriKomSeDozv = "D" AndAlso bVoForma.MojDokr.Znak > 0 AndAlso bVoForma.MojDokr.Sifra_Za <> "3" Then
            wNemaKom = False
            If UnvKomArt.MozeArtKom(bVoForma.MojDokr.Sifra_Kup, txtSifraArt.Text, wNemaKom) = False Then
                If wNemaKom Then
                    If Msg.Norrelor("ne-dog-art-kom", DaNe.Ne, True) = False Then
                        Return False
                    End If
                End If
            End If
        End If

        'provera firma na komintent vo vlez/izlez
        If bVoForma.FirDrugo5 = "D" AndAlso txtSifraArt.Text.Trim <> "" AndAlso bVoForma.MojDokr.SifKupOrg = "" Then
            ' Sifra_Prev must convert to a positive number that equals bTekDrugo5. For example,
            ' "12" against 7 prompts the user. In both the missing and the mismatched case the
            ' user can confirm and continue.
            Dim wdrugoOd5 As Integer
            wdrugoOd5 = Konv.TxtVoInt(bVoForma.MojDokr.Sifra_Prev)
            If wdrugoOd5 <= 0 Then      '    mora da ima podatok o firmata
                If Msg.Norrelor("nevnes-firma", DaNe.Ne, True) = False Then
                    Return False
                End If
            Else        'treba da izbere firma koja e istata so firmata vo prethodniot vlez 
                If wdrugoOd5 <> bTekDrugo5 Then
                    If Msg.Norrelor("art-firma-neodg", DaNe.Ne, True) = False Then
                        Return False
                    End If
                End If
            End If
        End If

        ' Reached by every article that passed the earlier checks, so the packaging grid is
        ' refreshed before the restaurant and barcode steps.
        VidiFlexPakuvMaska(True)

        ' The restaurant article-type check runs only for Sifra_Za "2", and a False result from
        ' MaskSostav rejects the article.
        If bVoForma.RestoranPaziVidArt = "D" AndAlso bVoForma.MojDokr.Sifra_Za = "2" Then
            bPom = True
            bPom = MaskSostav.ProvVidArtPriem(txtSifraArt.Text.Trim, bVoForma.RestoranPaziVidArt)
            If bPom = False Then
                Return False
            End If
        End If

        ' For example, a barcode for a package of 6 writes 6 in bKolicFormat. A single-unit code
        ' writes "1", while a scale code that already set 1.25 keeps 1.25.
        If bVoForma.BarKodNovRed = "D" AndAlso txtSifraArt.OdBarKodDali = True Then
            wOdBarKod = BarKod.KolicVoBarPak(txtSifraArt.Text.Trim, txtSifraArt.OdBarKodPamti, wKolicVoPak)
            ' Any barcode other than a package of more than one sets the quantity to 1,
            ' unless a weighed quantity was set above.
            If wOdBarKod AndAlso wKolicVoPak > 1 Then
                txtKolic.Text = wKolicVoPak.ToString(bKolicFormat)
            ElseIf wMerenaKolic = False Then
                txtKolic.Text = "1"
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Checks only when UnvMater sets wNemaLokac. Location "P" requires the document's Spremil to
    ''' be "D", and any other location requires it not to be "D". A mismatch shows a message and
    ''' rejects the article. Without the flag the article passes.
    ''' </summary>
    Private Function ProvPozLista() As Boolean
        Dim wLokacArt As String
        Dim wNemaLokac As Boolean

        wLokacArt = UnvMater.NajdiLokacZaArt(txtSifraArt.Text.Trim, wNemaLokac).Trim
        If wNemaLokac = True Then
            If wLokacArt = "P" AndAlso bVoForma.MojDokr.Spremil.Trim <> "D" Then
                Msg.Por("artpozlstdokfond")
                Return False
            End If
            If wLokacArt <> "P" AndAlso bVoForma.MojDokr.Spremil.Trim = "D" Then
                Msg.Por("artnepozlstdokfond")
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns True for an empty code. The check runs only when ProvOptDozv is "Z" and the document
    ''' is either an entry with sign 1 or of Sifra_Za "3", since AndAlso binds tighter than OrElse.
    ''' </summary>
    Private Function ProvDozvolenArt() As Boolean
        Dim wsifArt As String
        Dim gCmd As New SqlCommand
        Dim wOk As Boolean
        Dim wOptDozvoleno As String
        Dim wSifVrab As String
        Dim wOptMozeDaOtvara As Decimal = 0
        Dim wSifOe_Par As String

        wsifArt = txtSifraArt.Text.Trim
        If wsifArt = "" Then
            Return True
        End If

        If TekParam.ProvOptDozv = "Z" Then
            If Me.bVoForma.MojDokr.VlIzl = "V" AndAlso Me.bVoForma.MojDokr.Znak = 1 OrElse Me.bVoForma.MojDokr.Sifra_Za = "3" Then
                ' The organisational unit comes from the header's unit box, or from the
                ' receiving-unit box for Sifra_Za "3".
                wSifOe_Par = bVoForma.txtSifra_oe.Text
                If bVoForma.MojDokr.Sifra_Za = "3" Then
                    wSifOe_Par = bVoForma.txtSifra_prim.Text
                End If
                Try
                    wOk = True
                    With gCmd
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "SP_OptZal_Dozv"
                        .Connection = cn
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe_Par))
                        .Parameters.Add(New SqlParameter("@Sifra_Art", wsifArt))
                        ' The stored procedure returns its permission flag as a one-character
                        ' output parameter and its status as the return value.
                        .Parameters.Add(New SqlParameter("@OptDozvoleno", SqlDbType.Char, 1))
                        .Parameters("@OptDozvoleno").Direction = ParameterDirection.Output
                        .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                        .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                        .ExecuteNonQuery()
                        ' The flag is read only when the return value is 0. Only "N" rejects the
                        ' article, so a non-zero status, any other flag or an exception all fall
                        ' through to Return True.
                        If System.Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                            wOk = True
                        Else
                            wOk = False
                        End If

                        If wOk = True Then
                            wOptDozvoleno = Konv.ObjVoStr(gCmd.Parameters("@OptDozvoleno").Value)
                            If wOptDozvoleno = "N" Then
                                Msg.Por("art-opt-nedozv", "Art:" + wsifArt + "-" + txtImeArt.Text.Trim)
                                Return False
                            End If
                        End If
                    End With
                Catch ex As Exception
                    wOk = False
                    MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
                End Try
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' True only when wSifOe is an element of acTxDodOrgPredlNabc, compared as an exact string. A
    ''' Nothing array gives False.
    ''' </summary>
    Private Function OrgDaliPredlNabc(ByVal wSifOe As String) As Boolean
        If bVoForma.acTxDodOrgPredlNabc Is Nothing Then Return False
        If Array.IndexOf(bVoForma.acTxDodOrgPredlNabc, wSifOe) >= 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same exact-match membership test against the array passed in, with Nothing giving False.
    ''' </summary>
    Private Function OrgDaliGrupaPredlC(ByVal wSifOe As String, ByVal acGrupaOrg As String()) As Boolean
        If acGrupaOrg Is Nothing Then Return False
        If Array.IndexOf(acGrupaOrg, wSifOe) >= 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Clearing the article clears the discount. Otherwise the header discount is copied in only
    ''' when the target field needs a value, and then forced to 0 by the subgroup, document-type and
    ''' article rules.
    ''' </summary>
    Private Sub NajdiRabat()
        Dim wIma As Boolean

        wIma = RabatiPovekeIma()

        If txtSifraArt.Text.Trim = "" Then
            txtRabat.Text = ""
        Else
            ' AndAlso binds tighter than OrElse, so each line is a separate case. The third line's
            ' trailing test makes an empty price enough on its own. For example, with one
            ' discount, txtRabat "5" and quantity "0", nothing is refilled unless the price is
            ' empty.
            If wIma = False AndAlso txtRabat.Text.Trim = "" OrElse
               wIma = True AndAlso KolicRabatRasprDali() = False AndAlso txtPloviUcesOsn.Text.Trim = "" OrElse
               wIma = True AndAlso KolicRabatRasprDali() = True AndAlso txtRabat.Text.Trim = "" OrElse txtCena.Text.Trim = "" OrElse
               wIma = False AndAlso Konv.TxtVoDec(txtRabat.Text) = 0 AndAlso Konv.TxtVoDec(txtKolic.Text) = 0 OrElse
               wIma = True AndAlso KolicRabatRasprDali() = False AndAlso Konv.TxtVoDec(txtPloviUcesOsn.Text) = 0 AndAlso Konv.TxtVoDec(txtKolic.Text) = 0 OrElse
               wIma = True AndAlso KolicRabatRasprDali() = True AndAlso Konv.TxtVoDec(txtRabat.Text) = 0 AndAlso Konv.TxtVoDec(txtKolic.Text) = 0 Then
                Dim wRabatTxt As NumTextBox

                ' With several discounts that are not spread by quantity, the base discount goes
                ' to txtPloviUcesOsn. Otherwise it goes to txtRabat.
                If RabatiPovekeIma() = True AndAlso KolicRabatRasprDali() = False Then
                    wRabatTxt = txtPloviUcesOsn
                Else
                    wRabatTxt = txtRabat
                End If

                ' The later rules run in order and can only lower the value to 0. They cover an
                ' excluded subgroup on Sifra_Za "1" and an excluded document type, which also
                ' clears txtRabat when several discounts exist. The article flag zeroes the
                ' discount in mode "D" unless the article is marked "D", and in mode "A" only when
                ' it is marked "N".
                If bVoForma.SpecGrpCenKom <> "S" Then
                    wRabatTxt.Text = bVoForma.txtUces.Text
                End If

                If bVoForma.RabatOgrPodgrIma Then
                    If bVoForma.MojDokr.Sifra_Za = "1" Then
                        If Array.IndexOf(bVoForma.acRabatNePodgr, bTekPgr) >= 0 Then
                            wRabatTxt.Text = "0"
                        End If
                    End If
                End If

                If bVoForma.IsklRabatTipDok() = True Then
                    wRabatTxt.Text = "0"
                    If RabatiPovekeIma() = True Then
                        txtRabat.Text = "0"
                    End If
                End If

                If TekParam.RabatArtDali = "D" OrElse TekParam.RabatArtDali = "A" Then
                    If bVoForma.MojDokr.Sifra_Za = "1" Then
                        If TekParam.RabatArtDali = "D" Then
                            If bTekRabatDali <> "D" Then
                                wRabatTxt.Text = "0"
                            End If
                        ElseIf TekParam.RabatArtDali = "A" Then
                            If bTekRabatDali = "N" Then
                                wRabatTxt.Text = "0"
                            End If
                        End If
                    End If
                End If
            End If
            ' Even when nothing was refilled, a single discount already present is zeroed for an
            ' excluded subgroup on Sifra_Za "1".
            If wIma = False AndAlso txtRabat.Text.Trim <> "" AndAlso bVoForma.RabatOgrPodgrIma Then
                If bVoForma.MojDokr.Sifra_Za = "1" Then
                    If Array.IndexOf(bVoForma.acRabatNePodgr, bTekPgr) >= 0 Then
                        txtRabat.Text = "0"
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Leaves txtPCena untouched when TrebaPredlNab is True. The tax rate and price must be empty
    ''' or numeric text, because Convert.ToDecimal is used on them.
    ''' </summary>
    Private Sub PresmProdCena()
        Dim wCena As Decimal
        Dim wProcPresm As Decimal
        Dim wPomodDDV As Decimal
        Dim wPCena As Decimal
        Dim wProcOsn As Decimal

        'WDOD-115
        If TrebaPredlNab(bVoForma.MojDokr) Then
            Exit Sub
        End If

        If lblProcOsn.Text.Trim = "" Then
            wProcOsn = 0
        Else
            wProcOsn = System.Convert.ToDecimal(lblProcOsn.Text)
        End If

        ' For example, at 18% with the document price including tax and the warehouse price
        ' without it, the factor is 1/1.18, so 118 becomes 100 before the margin is applied.
        If bVoForma.chkSoDanok.CheckState = bVoForma.chkMagSoDanok.CheckState Then
            wPomodDDV = 1
        ElseIf bVoForma.chkSoDanok.CheckState = System.Windows.Forms.CheckState.Checked Then
            wPomodDDV = 1 / (1 + wProcOsn / 100)
        Else
            wPomodDDV = 1 + wProcOsn / 100
        End If

        ' With this setting the discount and cash discount are also taken off. A 10% discount
        ' turns a factor of 1 into 0.9, so 100 with a 20% margin gives 108 instead of 120.
        If TekParam.OdzemiRabatPaDodajMarza = "D" Then
            wPomodDDV = wPomodDDV * ((1 - Konv.TxtVoDec(txtRabat.Text) / 100) * (1 - bVoForma.MojDokr.Kasa / 100))
        End If

        If txtCena.Text.Trim = "" Then
            wCena = 0
        Else
            wCena = System.Convert.ToDecimal(txtCena.Text)
        End If

        'WDOD-115
        If wCena > 0 Then
            ' The price is written only when it is positive and at least one of these conditions
            ' holds. The header margin takes precedence over the line margin whenever it is filled
            ' in. Results are rounded to bZaokrPCena decimals.
            If bVoForma.MojDokr.Sifra_Za = "2" _
            OrElse bVoForma.MojDokr.VleciPlanskaC <> "D" OrElse bTekSmatUsl <> "U" Then
                If bVoForma.txtProcMarza.Text <> "" Then
                    wPCena = System.Math.Round(wCena * wPomodDDV * (1 + Konv.TxtVoDec(bVoForma.txtProcMarza.Text) / 100), bZaokrPCena)
                Else 'негативна маржа игнорира ГО
                    ' Here the purchase price is copied unrounded and without the tax factor.
                    If bVoForma.MojDokr.Znak < 0 Then
                        wPCena = wCena
                    Else
                        wPCena = System.Math.Round(wCena * wPomodDDV * (1 + (Konv.TxtVoDec(txtMarza.Text) / 100)), bZaokrPCena)
                    End If
                End If
                txtPCena.Text = wPCena.ToString(bPCenaFormat)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Net purchase price after discount and cash discount, times the tax factor, with no margin
    ''' and no rounding except by bPCenaFormat. For example, 100 with a 10% discount, 2% cash
    ''' discount and factor 1 gives 88.2.
    ''' </summary>
    Private Sub NabCenaVoProdCena()
        Dim wCena As Decimal
        Dim wProcPresm As Decimal
        Dim wPomodDDV As Decimal
        Dim wPCena As Decimal
        Dim wProcOsn As Decimal
        Dim wrabat As Decimal
        Dim wkasa As Decimal

        If lblProcOsn.Text.Trim = "" Then
            wProcOsn = 0
        Else
            wProcOsn = System.Convert.ToDecimal(lblProcOsn.Text)
        End If

        If bVoForma.chkSoDanok.CheckState = bVoForma.chkMagSoDanok.CheckState Then
            wPomodDDV = 1
        ElseIf bVoForma.chkSoDanok.CheckState = System.Windows.Forms.CheckState.Checked Then
            wPomodDDV = 1 / (1 + wProcOsn / 100)
        Else
            wPomodDDV = 1 + wProcOsn / 100
        End If

        If txtCena.Text.Trim = "" Then
            wCena = 0
        Else
            wCena = System.Convert.ToDecimal(txtCena.Text)
        End If

        wrabat = Konv.TxtVoDec(txtRabat.Text)
        wkasa = bVoForma.MojDokr.Kasa

        wPCena = wCena * (1 - wrabat / 100) * (1 - wkasa / 100) * wPomodDDV

        txtPCena.Text = wPCena.ToString(bPCenaFormat)

    End Sub

    ''' <summary>
    ''' Applies only the tax factor and ignores discounts. For example, 100 at 5% on a document
    ''' without tax for a warehouse with tax gives 105.
    ''' </summary>
    Private Sub CenaVoProdCena()
        Dim wCena As Decimal
        Dim wProcPresm As Decimal
        Dim wPomodDDV As Decimal
        Dim wPCena As Decimal
        Dim wProcOsn As Decimal

        If lblProcOsn.Text.Trim = "" Then
            wProcOsn = 0
        Else
            wProcOsn = System.Convert.ToDecimal(lblProcOsn.Text)
        End If

        If bVoForma.chkSoDanok.CheckState = bVoForma.chkMagSoDanok.CheckState Then
            wPomodDDV = 1
        ElseIf bVoForma.chkSoDanok.CheckState = System.Windows.Forms.CheckState.Checked Then
            wPomodDDV = 1 / (1 + wProcOsn / 100)
        Else
            wPomodDDV = 1 + wProcOsn / 100
        End If

        If txtCena.Text.Trim = "" Then
            wCena = 0
        Else
            wCena = System.Convert.ToDecimal(txtCena.Text)
        End If

        wPCena = wCena * wPomodDDV

        txtPCena.Text = wPCena.ToString(bPCenaFormat)

    End Sub

    ''' <summary>
    ''' Tax per unit is rounded to 3 decimals and the line total to 2. When tax is not paid, both
    ''' the tax and the factor are neutral. For example, at 18% with 2 units: 118 including tax
    ''' gives tax 18 and total 236, and 100 without tax also gives 18 and 236.
    ''' </summary>
    Private Sub PresmDanEdIVkupno()
        Dim wCena As Decimal
        Dim wProcPresm As Decimal
        Dim wKolic As Decimal
        Dim wProcOsn As Decimal
        Dim wProcRabat As Decimal
        Dim wProcKasa As Decimal
        Dim wDanEd As Decimal
        Dim wPomodDDV As Decimal
        Dim wVkupno As Decimal

        If txtCena.Text.Trim = "" Then
            wCena = 0
        Else
            wCena = System.Convert.ToDecimal(txtCena.Text)
        End If

        wKolic = Konv.TxtVoDec(txtKolic.Text)

        If lblProcOsn.Text.Trim = "" Then
            wProcOsn = 0
        Else
            wProcOsn = System.Convert.ToDecimal(lblProcOsn.Text)
        End If

        If txtRabat.Text.Trim = "" Then
            wProcRabat = 0
        Else
            wProcRabat = System.Convert.ToDecimal(txtRabat.Text)
        End If

        wProcKasa = bVoForma.MojDokr.Kasa

        If bVoForma.chkPlatenDDV.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            wDanEd = 0
            wPomodDDV = 1
        ElseIf bVoForma.chkSoDanok.CheckState = System.Windows.Forms.CheckState.Checked Then
            wDanEd = System.Math.Round(wCena / (1 + wProcOsn / 100) * (1 - wProcRabat / 100) * (1 - wProcKasa / 100) * wProcOsn / 100, 3)
            wPomodDDV = 1
        Else
            wDanEd = System.Math.Round(wCena * (1 - wProcRabat / 100) * (1 - wProcKasa / 100) * wProcOsn / 100, 3)
            wPomodDDV = 1 + wProcOsn / 100
        End If
        wVkupno = System.Math.Round(wKolic * wCena * (1 - wProcRabat / 100) * (1 - wProcKasa / 100) * wPomodDDV, 2)

        ' When PrikTezStavka is "D" the labels are left alone, because lblIznosStavka then shows
        ' the weight written by PrikTezStavkaEdna.
        If bVoForma.PrikTezStavka <> "D" Then
            lblIznosStavka.Text = wVkupno.ToString
            lblDanEd.Text = wDanEd.ToString
        End If

    End Sub

    'Samo ja smesta tezinata za prikaz (WDOD-145)
    Private Sub PrikTezStavkaEdna()
        ' Always shown with two decimals.
        lblIznosStavka.Text = BazaArtikl.PresmTezinaZaPrikaz(bTekTezina).ToString("0.00")
    End Sub

    ''' <summary>
    ''' Takes the discount and cash discount off the document price, then removes the tax when
    ''' wDanDokCena is "D". For example, 100 with a 10% discount and 18% tax gives 90/1.18, about
    ''' 76.27.
    ''' </summary>
    Private Function PresmNabCenaNeto(ByVal wDokCena As Decimal,
                                      ByVal wProcRabat As Decimal,
                                      ByVal wDanDokCena As String,
                                      ByVal wPosnPren As Decimal,
                                      ByVal wProcKasa As Decimal) As Decimal

        Dim wNabCenaNeto As Decimal

        wNabCenaNeto = wDokCena * (1 - wProcRabat / 100) * (1 - wProcKasa / 100)
        If wDanDokCena = "D" Then
            wNabCenaNeto = wNabCenaNeto / (1 + wPosnPren / 100)
        End If

        Return wNabCenaNeto

    End Function

    ''' <summary>
    ''' The percentage by which the selling price exceeds the discounted purchase price, with tax
    ''' added unless document prices already include it. For example, price 100 with no discounts,
    ''' 18% tax and selling price 130 gives 130/118 − 1, which is 10.17.
    ''' </summary>
    Private Sub PresmRazlCena()
        Dim wCena As Decimal
        Dim wRabat As Decimal
        Dim wKasa As Decimal
        Dim wPOsn As Decimal
        Dim wPCena As Decimal
        Dim wrazlStr As Decimal

        If txtCena.Text.Trim = "" Then
            wCena = 0
        Else
            wCena = System.Convert.ToDecimal(txtCena.Text)
        End If

        If txtRabat.Text.Trim = "" Then
            wRabat = 0
        Else
            wRabat = System.Convert.ToDecimal(txtRabat.Text)
        End If

        wKasa = bVoForma.MojDokr.Kasa

        If lblProcOsn.Text.Trim = "" Then
            wPOsn = 0
        Else
            wPOsn = System.Convert.ToDecimal(lblProcOsn.Text)
        End If

        If txtPCena.Text.Trim = "" Then
            wPCena = 0
        Else
            wPCena = System.Convert.ToDecimal(txtPCena.Text)
        End If

        ' A 100% discount or cash discount makes the divisor zero, so the difference is left blank.
        If wRabat = 100 OrElse wKasa = 100 Then
            lblRazlCena.Text = ""
        ElseIf wCena > 0 Then
            ' The first and last branches use the same formula, so the result changes only when
            ' tax is paid and prices include it.
            If bVoForma.chkPlatenDDV.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                wrazlStr = System.Math.Round(((wPCena / (wCena * (1 + wPOsn / 100) * (1 - wRabat / 100) * (1 - wKasa / 100))) - 1) * 100, 2)
            ElseIf bVoForma.chkSoDanok.CheckState = System.Windows.Forms.CheckState.Checked Then
                wrazlStr = System.Math.Round(((wPCena / (wCena * (1 - wRabat / 100) * (1 - wKasa / 100))) - 1) * 100, 2)
            Else
                wrazlStr = System.Math.Round(((wPCena / (wCena * (1 + wPOsn / 100) * (1 - wRabat / 100) * (1 - wKasa / 100))) - 1) * 100, 2)
            End If
            lblRazlCena.Text = wrazlStr.ToString("0.00")
        Else
            lblRazlCena.Text = ""
        End If

        ' The line field mirrors the label, formatted with at most two decimals.
        If TekParam.PrikRazlMatDokMaska Then
            txtRazlRed.Text = Konv.TxtVoDec(lblRazlCena.Text).ToString("0.##")
        End If

    End Sub

    ''' <summary>
    ''' Uses the same formulas as PresmRazlCena but takes its inputs as arguments and returns the
    ''' text through wRazlStr. A 100% discount or a non-positive price gives "0" rather than a
    ''' blank.
    ''' </summary>
    Private Sub PresmRazlStr(ByVal wCena As Decimal,
                             ByVal wPCena As Decimal,
                             ByVal wRabat As Decimal,
                             ByVal wPOsn As Decimal,
                             ByRef wRazlStr As String)
        Dim wKasa As Decimal
        Dim wrazlStrVr As Decimal

        wKasa = bVoForma.MojDokr.Kasa

        If wRabat = 100 OrElse wKasa = 100 Then
            wrazlStrVr = 0
        ElseIf wCena > 0 Then
            If bVoForma.chkPlatenDDV.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                wrazlStrVr = System.Math.Round(((wPCena / (wCena * (1 + wPOsn / 100) * (1 - wRabat / 100) * (1 - wKasa / 100))) - 1) * 100, 2)
            ElseIf bVoForma.chkSoDanok.CheckState = System.Windows.Forms.CheckState.Checked Then
                wrazlStrVr = System.Math.Round(((wPCena / (wCena * (1 - wRabat / 100) * (1 - wKasa / 100))) - 1) * 100, 2)
            Else
                wrazlStrVr = System.Math.Round(((wPCena / (wCena * (1 + wPOsn / 100) * (1 - wRabat / 100) * (1 - wKasa / 100))) - 1) * 100, 2)
            End If
        Else
            wrazlStrVr = 0
        End If

        wRazlStr = wrazlStrVr.ToString("0.##")

    End Sub

    ''' <summary>
    ''' The inverse of the margin step in PresmProdCena. For example, selling price 120 from price
    ''' 100 with factor 1 gives "20". It returns an empty string when the price is not positive, or
    ''' when the factor is 0, as with a 100% discount under OdzemiRabatPaDodajMarza.
    ''' </summary>
    Private Sub PresmMarzaStr(ByVal wCena As Decimal,
                             ByVal wPCena As Decimal,
                             ByVal wRabat As Decimal,
                             ByVal wPOsn As Decimal,
                             ByRef wMarzaStr As String)
        Dim wPomodDDV As Decimal
        Dim wMarzaStrVr As Decimal

        If bVoForma.chkSoDanok.CheckState = bVoForma.chkMagSoDanok.CheckState Then
            wPomodDDV = 1
        ElseIf bVoForma.chkSoDanok.CheckState = System.Windows.Forms.CheckState.Checked Then
            wPomodDDV = 1 / (1 + wPOsn / 100)
        Else
            wPomodDDV = 1 + wPOsn / 100
        End If

        If TekParam.OdzemiRabatPaDodajMarza = "D" Then
            wPomodDDV = wPomodDDV * ((1 - wRabat / 100) * (1 - bVoForma.MojDokr.Kasa / 100))
        End If

        If wCena > 0 AndAlso wPomodDDV <> 0 Then
            wMarzaStrVr = (wPCena * 100) / (wCena * wPomodDDV) - 100
            wMarzaStr = wMarzaStrVr.ToString("0.##")
        Else
            wMarzaStr = ""
        End If

    End Sub

    ''' <summary>
    ''' True only when txtPCena holds a non-zero number. Empty or whitespace text gives False, and
    ''' non-numeric text makes Convert.ToDecimal throw.
    ''' </summary>
    Private Function ImaProdCena() As Boolean
        Dim wProdCena As Decimal

        If txtPCena.Text.Trim = "" Then
            Return False
        End If
        wProdCena = System.Convert.ToDecimal(txtPCena.Text)
        If wProdCena <> 0 Then
            Return True
        End If
        Return False

    End Function


End Class
