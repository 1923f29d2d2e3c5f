' Fills the fields of an order line when an article code is chosen. NajdiDodPolinja runs one
' stored procedure that returns the article's names, unit, tax, price, weight and stock. It writes
' these into MojList and the line's text boxes and into the bTek* fields, then lets several
' discount sources overwrite txtRabat one after another. VidiRabatPoPodgr and VidiRabatPodelArt
' are two of those sources; they read the customer type and bTekPgr, which the main lookup has
' just stored. Because each step can replace the discount set before it, the order of the calls at
' the end of NajdiDodPolinja decides which discount the user sees.
Imports WTrgP.BO
Imports WTrgP.UTIL
Imports System.Math
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic

Partial Public Class MaskNarStavBO

    ''' <summary>
    ''' ForsirajCena makes the lookup overwrite the tariff and price even when the line already has
    ''' them; otherwise they are filled only while still zero. wNajdeSpecificenRabat is an output
    ''' flag that tells the caller an explicit discount was put into txtRabat.
    ''' </summary>
    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal ForsirajCena As Boolean, ByRef wNajdeSpecificenRabat As Boolean)
        Dim NatPresm As Boolean = True
        Dim NovaCena As Decimal
        Dim DaliDanok, StrSql As String
        Dim Rabat As Decimal
        Dim PCena, DanokBroj As Decimal
        Dim defcena, cena
        Dim cmd2 As SqlCommand
        Dim wJaNemaCena As Boolean
        Dim ProcNabCena As String
        Dim JasnoIstakPopust As Boolean = False
        Dim SpecifRabat As Decimal
        Dim KomInt As String
        Dim ImaPopust As Boolean
        Dim RabatOdPodgr As Boolean = False
        Dim bDaliRabatOdPodgrZaTestPodgr As Boolean
        Dim zPr As Decimal
        Dim zRbt As Decimal
        Dim zCena As Decimal

        ImaPopust = False
        bDaliRabatOdPodgrZaTestPodgr = False
        ' The output flag is cleared before the early exits, so a blank article or org-unit code
        ' always reports that no specific discount was found.
        wNajdeSpecificenRabat = False
        wSifArt = wSifArt.Trim

        If wSifArt = "" Then Exit Sub
        ' The org-unit code is sent to the procedure as a number, so nothing is looked up until
        ' that field has a value.
        If bVoForma.txtSifra_oe.Text.Trim = "" Then Exit Sub

        cmd2 = New SqlCommand
        ' When the order uses a combined warehouse ("D"), the wider procedure is called and gets
        ' three extra org units. It then returns their stock movements as well.
        KomInt = bVoForma.MojNar.DaliZbirenMag
        If KomInt = "D" Then
            StrSql = "SP_lanvenex_opsiren4"
        Else
            StrSql = "SP_lanvenex_opsiren"
        End If

        With cmd2
            .CommandType = CommandType.StoredProcedure
            .CommandText = StrSql
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlParameter("@sifra_oe", Konv.TxtVoInt16(bVoForma.txtSifra_oe.Text)))
            ' Every value the procedure returns is an output parameter. The decimal ones get scale
            ' 4 so that prices and quantities keep four decimal places.
            .Parameters.Add(New SqlParameter("@imeart", SqlDbType.Char, 40))
            .Parameters("@imeart").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@imeart2", SqlDbType.Char, 40))
            .Parameters("@imeart2").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@Lokacija", SqlDbType.Char, 10))
            .Parameters("@Lokacija").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@Rabat_Dali", SqlDbType.Char, 1))
            .Parameters("@Rabat_Dali").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@edmera", SqlDbType.Char, 5))
            .Parameters("@edmera").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_ime", SqlDbType.Char, 40))
            .Parameters("@alt_ime").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_ime2", SqlDbType.Char, 40))
            .Parameters("@alt_ime2").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@alt_edmera", SqlDbType.Char, 5))
            .Parameters("@alt_edmera").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@kto", SqlDbType.Char, 6))
            .Parameters("@kto").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@proc_marza", SqlDbType.Decimal))
            .Parameters("@proc_marza").Direction = ParameterDirection.Output
            .Parameters("@proc_marza").Scale = 4
            .Parameters.Add(New SqlParameter("@smatusl", SqlDbType.Char, 1))
            .Parameters("@smatusl").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@procosn", SqlDbType.Decimal))
            .Parameters("@procosn").Direction = ParameterDirection.Output
            .Parameters("@procosn").Scale = 4
            .Parameters.Add(New SqlParameter("@vlez", SqlDbType.Decimal))
            .Parameters("@vlez").Direction = ParameterDirection.Output
            .Parameters("@vlez").Scale = 4
            .Parameters.Add(New SqlParameter("@izlez", SqlDbType.Decimal))
            .Parameters("@izlez").Direction = ParameterDirection.Output
            .Parameters("@izlez").Scale = 4
            .Parameters.Add(New SqlParameter("@cena", SqlDbType.Decimal))
            .Parameters("@cena").Direction = ParameterDirection.Output
            .Parameters("@cena").Scale = 4
            .Parameters.Add(New SqlParameter("@dogcena", SqlDbType.Decimal))
            .Parameters("@dogcena").Direction = ParameterDirection.Output
            .Parameters("@dogcena").Scale = 4
            .Parameters.Add(New SqlParameter("@malcena", SqlDbType.Decimal))
            .Parameters("@malcena").Direction = ParameterDirection.Output
            .Parameters("@malcena").Scale = 4
            .Parameters.Add(New SqlParameter("@gotcena", SqlDbType.Decimal))
            .Parameters("@gotcena").Direction = ParameterDirection.Output
            .Parameters("@gotcena").Scale = 4
            .Parameters.Add(New SqlParameter("@specena", SqlDbType.Decimal))
            .Parameters("@specena").Direction = ParameterDirection.Output
            .Parameters("@specena").Scale = 4
            .Parameters.Add(New SqlParameter("@fakturna", SqlDbType.Decimal))
            .Parameters("@fakturna").Direction = ParameterDirection.Output
            .Parameters("@fakturna").Scale = 4
            .Parameters.Add(New SqlParameter("@nabavna", SqlDbType.Decimal))
            .Parameters("@nabavna").Direction = ParameterDirection.Output
            .Parameters("@nabavna").Scale = 4
            .Parameters.Add(New SqlParameter("@nnabcena", SqlDbType.Decimal))
            .Parameters("@nnabcena").Direction = ParameterDirection.Output
            .Parameters("@nnabcena").Scale = 4
            .Parameters.Add(New SqlParameter("@sifra_tar", SqlDbType.Char, 3))
            .Parameters("@sifra_tar").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@dancena", SqlDbType.Char, 1))
            .Parameters("@dancena").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@popusmar", SqlDbType.Char, 1))
            .Parameters("@popusmar").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@sifra_podg", SqlDbType.Char, 6))
            .Parameters("@sifra_podg").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@imakomerc", SqlDbType.Int))
            .Parameters("@imakomerc").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@tezina", SqlDbType.Float))
            .Parameters("@tezina").Direction = ParameterDirection.Output
            .Parameters("@tezina").Scale = 4

            .Parameters.Add(New SqlParameter("@SpecRabat", SqlDbType.Decimal))
            .Parameters("@SpecRabat").Direction = ParameterDirection.Output
            .Parameters("@SpecRabat").Scale = 4

            .Parameters.Add(New SqlParameter("@SpecRabatOd", SqlDbType.SmallDateTime))
            .Parameters("@SpecRabatOd").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@SpecRabatDo", SqlDbType.SmallDateTime))
            .Parameters("@SpecRabatDo").Direction = ParameterDirection.Output


            .Parameters.Add(New SqlParameter("@PCena4", SqlDbType.Decimal))
            .Parameters("@PCena4").Direction = ParameterDirection.Output
            .Parameters("@PCena4").Scale = 4
            .Parameters.Add(New SqlParameter("@PCena5", SqlDbType.Decimal))
            .Parameters("@PCena5").Direction = ParameterDirection.Output
            .Parameters("@PCena5").Scale = 4

            .Parameters.Add(New SqlParameter("@PCena6", SqlDbType.Decimal))
            .Parameters("@PCena6").Direction = ParameterDirection.Output
            .Parameters("@PCena6").Scale = 4
            '==============
            If KomInt = "D" Then
                ' These input and output parameters are added only for the combined-warehouse
                ' procedure. Adding them for the single-warehouse one would pass parameters it
                ' does not take.
                .Parameters.Add(New SqlParameter("@sifra_oe1", Konv.TxtVoInt16(TekParam.OrgSpecZal2)))
                .Parameters.Add(New SqlParameter("@sifra_oe2", Konv.TxtVoInt16(bVoForma.MojNar.OeVtora)))
                .Parameters.Add(New SqlParameter("@sifra_oe3", Konv.TxtVoInt16(bVoForma.MojNar.OePrva)))
                .Parameters.Add(New SqlParameter("@vlez1", SqlDbType.Decimal))
                .Parameters("@vlez1").Direction = ParameterDirection.Output
                .Parameters("@vlez1").Scale = 4
                .Parameters.Add(New SqlParameter("@izlez1", SqlDbType.Decimal))
                .Parameters("@izlez1").Direction = ParameterDirection.Output
                .Parameters("@izlez1").Scale = 4
                .Parameters.Add(New SqlParameter("@cena1", SqlDbType.Decimal))
                .Parameters("@cena1").Direction = ParameterDirection.Output
                .Parameters("@cena1").Scale = 4
                .Parameters.Add(New SqlParameter("@dancena1", SqlDbType.Char, 1))
                .Parameters("@dancena1").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@vlez2", SqlDbType.Decimal))
                .Parameters("@vlez2").Direction = ParameterDirection.Output
                .Parameters("@vlez2").Scale = 4
                .Parameters.Add(New SqlParameter("@izlez2", SqlDbType.Decimal))
                .Parameters("@izlez2").Direction = ParameterDirection.Output
                .Parameters("@izlez2").Scale = 4
                .Parameters.Add(New SqlParameter("@cena2", SqlDbType.Decimal))
                .Parameters("@cena2").Direction = ParameterDirection.Output
                .Parameters("@cena2").Scale = 4
                .Parameters.Add(New SqlParameter("@dancena2", SqlDbType.Char, 1))
                .Parameters("@dancena2").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@vlez3", SqlDbType.Decimal))
                .Parameters("@vlez3").Direction = ParameterDirection.Output
                .Parameters("@vlez3").Scale = 4
                .Parameters.Add(New SqlParameter("@izlez3", SqlDbType.Decimal))
                .Parameters("@izlez3").Direction = ParameterDirection.Output
                .Parameters("@izlez3").Scale = 4
                .Parameters.Add(New SqlParameter("@cena3", SqlDbType.Decimal))
                .Parameters("@cena3").Direction = ParameterDirection.Output
                .Parameters("@cena3").Scale = 4
                .Parameters.Add(New SqlParameter("@dancena3", SqlDbType.Char, 1))
                .Parameters("@dancena3").Direction = ParameterDirection.Output
            End If
            '==============
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            ' The procedure's return value is its status. Only 0 lets the fields be filled; any
            ' other value leaves every field and bTek* value as it was before the call.
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()
            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                wJaNemaCena = True
                DaliDanok = Convert.ToString(cmd2.Parameters("@dancena").Value)
                bTekLokac = Konv.ObjVoStr(cmd2.Parameters("@Lokacija").Value).Trim
                bTekFaktor = Konv.ObjVoDec(cmd2.Parameters("@imakomerc").Value)
                bTekRabatDali = Konv.ObjVoStr(cmd2.Parameters("@Rabat_Dali").Value).Trim
                ' Under the "W" setting every branch ends with "N", so articles never allow a
                ' discount whatever the procedure or the forced-discount flag say. Under any other
                ' setting, bForsUcesKom = "D" can only switch a "N" to "D", never the reverse.
                If TekParam.RabatArtDali = "W" Then
                    If bTekRabatDali = "D" Then
                        If bVoForma.bForsUcesKom = "D" Then
                            bTekRabatDali = "N"
                        Else
                            bTekRabatDali = "N"
                        End If
                    Else
                        bTekRabatDali = "N"
                    End If
                Else
                    If bTekRabatDali <> "D" Then
                        If bVoForma.bForsUcesKom = "D" Then
                            bTekRabatDali = "D"
                        End If
                    End If
                End If

                ' The subgroup is kept in bTekPgr because VidiRabatPodelArt reads it later to find
                ' the discount range.
                bTekPgr = Konv.ObjVoStr(cmd2.Parameters("@sifra_podg").Value)
                ' A zero commercial factor falls back to the article weight, except when the
                ' packing option is "K".
                If bTekFaktor = 0 Then
                    If bVoForma.PakuvOpc <> "K" Then
                        bTekFaktor = Konv.ObjVoDec(cmd2.Parameters("@tezina").Value)
                    End If
                End If
                bTekTezina = Konv.ObjVoDec(cmd2.Parameters("@tezina").Value)

                With MojList
                    ' Tariff and tax percent are replaced only when forced or when the line has no
                    ' tariff yet. This keeps a tariff already chosen on the line.
                    If ForsirajCena OrElse Konv.TxtVoDec(.Pole("sifra_tar")) = 0 Then
                        .Stavi("sifra_tar", Convert.ToString(cmd2.Parameters("@sifra_tar").Value))
                        .Stavi("procosn", Convert.ToString(cmd2.Parameters("@procosn").Value))
                    End If
                    ProcNabCena = Convert.ToString(cmd2.Parameters("@edmera").Value)
                    .Stavi("edmera", ProcNabCena)
                    txtEdMera.Text = ProcNabCena
                    ' DBNull outputs become 0 before formatting, so an article with no margin or
                    ' price shows 0 instead of failing the conversion.
                    defcena = cmd2.Parameters("@proc_marza").Value
                    If IsDBNull(defcena) Then defcena = 0
                    .Stavi("marza", Convert.ToString(defcena))
                    defcena = cmd2.Parameters("@cena").Value
                    If IsDBNull(defcena) Then defcena = 0
                    .Stavi("tekcena", Convert.ToDecimal(defcena).ToString(bCenaFormat))
                    ' The price is recalculated only when forced or when the line's price is still
                    ' zero, so a price typed by the user is not lost.
                    If ForsirajCena OrElse Konv.TxtVoDec(MojList.Pole("cena")) = 0 Then
                        NovaCena = Convert.ToDecimal(defcena)
                        ' The catalogue price is converted to match the "with tax" checkbox.
                        ' Example: price 118, tax 18, price includes tax ("D") and box unchecked
                        ' gives 118 / 1.18 = 100. A net price ("N") with the box checked gives 100
                        ' * 1.18 = 118. NatPresm is always True here, so the second test means
                        ' "box checked".
                        If DaliDanok = "D" And Not bVoForma.chkSoDanok.Checked Then
                            DanokBroj = Convert.ToDecimal(cmd2.Parameters("@procosn").Value)
                            NovaCena = NovaCena / (1 + DanokBroj / 100)
                        Else
                            If DaliDanok = "N" And (bVoForma.chkSoDanok.Checked = NatPresm) Then
                                DanokBroj = Convert.ToDecimal(cmd2.Parameters("@procosn").Value)
                                NovaCena = NovaCena * (1 + DanokBroj / 100)
                            End If
                        End If
                        ' Fixed selling prices are recalculated only on issue documents ("I") and
                        ' only when the CeniFixKolku setting is above zero.
                        If TekParam.CeniFixKolku > 0 Then
                            If bVoForma.MojNar.VlIzl = "I" Then
                                PresmFixProdCena(NovaCena, cmd2, wSifArt)
                            End If
                        End If
                        ' Later steps read ImaPopust, JasnoIstakPopust and SpecifRabat after this
                        ' call to decide whether an explicit or subgroup discount is used.
                        VidiTendCena(NovaCena, wSifArt, cmd2, ImaPopust, JasnoIstakPopust, SpecifRabat)
                        If bVoForma.NarMarza = "U" Then
                            If Konv.TxtVoDec(bVoForma.txtProcMarza.Text) <> 0 Then    '1.5a na smetka na tend popusti 
                                ' Applies the percent typed in txtProcMarza and rounds to one
                                ' decimal with Math.Round, which rounds halves to even by default.
                                ' Example: 12.34 with 5 gives 12.957, which becomes 13.0.
                                NovaCena = Round((NovaCena * (1 + Konv.TxtVoDec(bVoForma.txtProcMarza.Text) / 100)), 1)
                            End If
                        End If
                        txtCena.Text = (NovaCena.ToString(bCenaFormat))
                        ' An explicit tender discount goes straight into txtRabat. It also blocks
                        ' the subgroup discount lookup further down.
                        If JasnoIstakPopust Then
                            txtRabat.Text = SpecifRabat.ToString
                            wNajdeSpecificenRabat = True
                        End If

                        ' The purchase-price field is filled only for issue documents, converted
                        ' with the warehouse tax checkbox in the same way as the selling price.
                        ' For other documents it is set to 0.
                        If bVoForma.MojNar.VlIzl = "I" Then
                            StrSql = bVoForma.SpecRabatMod
                            ' RabatOdPodgr is set only on this path, so the subgroup discount
                            ' lookup below runs only when the price was just recalculated on an
                            ' issue document.
                            If bVoForma.RabatOdPodgr = "D" Then
                                RabatOdPodgr = True
                            End If
                            PCena = Convert.ToDecimal(defcena)
                            If DaliDanok = "D" And Not (bVoForma.chkMagSoDanok.Checked) Then
                                DanokBroj = Convert.ToDecimal(cmd2.Parameters("@procosn").Value)
                                PCena = PCena / (1 + DanokBroj / 100)
                            Else
                                If DaliDanok = "N" And (bVoForma.chkMagSoDanok.Checked = NatPresm) Then
                                    DanokBroj = Convert.ToDecimal(cmd2.Parameters("@procosn").Value)
                                    PCena = PCena * (1 + DanokBroj / 100)
                                End If
                            End If
                            txtPCena.Text = PCena.ToString(bCenaFormat)
                        Else
                            PCena = 0
                            txtPCena.Text = PCena.ToString(bCenaFormat)
                        End If
                    Else
                        ' When the existing price is kept, the tender lookup still runs with a
                        ' zero price so that the discount flags are still set.
                        VidiTendCena(0, wSifArt, cmd2, ImaPopust, JasnoIstakPopust, SpecifRabat)
                    End If
                    ' Stock is receipts minus issues. Example: @vlez 50 and @izlez 20 give 30.
                    ' With a combined warehouse, the three extra org units' balances are added;
                    ' extra balances of 5, 3 and 2 give 40.
                    defcena = cmd2.Parameters("@vlez").Value
                    If IsDBNull(defcena) Then defcena = 0
                    cena = cmd2.Parameters("@izlez").Value
                    If IsDBNull(cena) Then cena = 0
                    Rabat = Convert.ToDecimal(defcena) - Convert.ToDecimal(cena)

                    If KomInt = "D" Then
                        zPr = Konv.ObjVoDec(cmd2.Parameters("@vlez1").Value) - Konv.ObjVoDec(cmd2.Parameters("@izlez1").Value)
                        zRbt = Konv.ObjVoDec(cmd2.Parameters("@vlez2").Value) - Konv.ObjVoDec(cmd2.Parameters("@izlez2").Value)
                        zCena = Konv.ObjVoDec(cmd2.Parameters("@vlez3").Value) - Konv.ObjVoDec(cmd2.Parameters("@izlez3").Value)
                        Rabat = Rabat + (zPr + zRbt + zCena)
                    End If

                    .Stavi("zaliha", Rabat.ToString(bKolicFormat))
                    ' The computed stock is also passed on for the reservation display. It is
                    ' shown with the quantity format, not the price format.
                    NapolniRezerv(wSifArt, Rabat)
                End With
            Else
                wJaNemaCena = False
            End If
        End With

        ' On issue documents, under the "D" or "A" settings, the discount is reset to 0 for
        ' articles that do not allow one. If the procedure call failed, bTekRabatDali still holds
        ' its value from before this call.
        If bVoForma.MojNar.VlIzl = "I" Then
            If TekParam.RabatArtDali = "D" OrElse TekParam.RabatArtDali = "A" Then
                If bTekRabatDali <> "D" Then
                    txtRabat.Text = "0"
                End If
            End If
        End If

        ' bDaliRabatOdPodgrZaTestPodgr is always False here. The subgroup discount therefore
        ' applies when no explicit tender discount was set, and either no tender discount exists
        ' or RabatPodgrTend is not "N".
        If RabatOdPodgr Then
            If Not ImaPopust OrElse bVoForma.RabatPodgrTend <> "N" Then
                If Not JasnoIstakPopust AndAlso bDaliRabatOdPodgrZaTestPodgr = False Then
                    VidiRabatPoPodgr(wSifArt)
                End If
            End If
        End If
        ' Runs after the subgroup discount, so the article-partition range can replace that
        ' discount or cap it.
        If bTekRabatDali = "D" Then
            VidiRabatPodelArt(True)
        End If
        '1.3a redovni popusti kako se napravi
        If bVoForma.UslCeniFixMap.Length >= 6 Then
            ' The sixth character of UslCeniFixMap picks a price-list discount mode: "R" passes
            ' "N" and "U" passes "D". Only a positive percentage replaces txtRabat, so it wins
            ' over every earlier discount step.
            If bVoForma.UslCeniFixMap.Substring(5, 1) = "R" Then
                Dim ProcPopust As Decimal = 0
                UnvUslKomerc.ZemiRabatOdCenPoPodgr(wSifArt, bVoForma.MojNar.Sifra_Kup, ProcPopust, "N") '1.2d odi vo pazar 
                If ProcPopust > 0 Then txtRabat.Text = ProcPopust.ToString
            ElseIf bVoForma.UslCeniFixMap.Substring(5, 1) = "U" Then
                Dim ProcPopust As Decimal = 0
                UnvUslKomerc.ZemiRabatOdCenPoPodgr(wSifArt, bVoForma.MojNar.Sifra_Kup, ProcPopust, "D") '1.2d odi vo pazar 
                If ProcPopust > 0 Then txtRabat.Text = ProcPopust.ToString
            End If
        End If
        ' Button state is refreshed last, after all price and discount fields have their final
        ' values.
        VidiBtn()
    End Sub

    ''' <summary>
    ''' When a discount range exists for the current price choice, subgroup and customer, it first
    ''' proposes the minimum (if PredloziDef) and then caps the current discount at the maximum.
    ''' Example: min 2, max 10, current 15 gives 2 when PredloziDef is set and 10 when it is not. A
    ''' negative bound skips its step.
    ''' </summary>
    Private Sub VidiRabatPodelArt(ByVal PredloziDef As Boolean)
        Dim MinRab As Decimal
        Dim MaxRab As Decimal
        Dim Pgr As String

        Pgr = bTekPgr
        If bVoForma.MojPodelArtKomUsl.NajdiRabat_Seopf_Kanal_Podel(bAbsIzborCeni.ToString, Pgr, True, MinRab, MaxRab, bVoForma.MojNar.Sifra_Kup) Then
            If PredloziDef Then
                If MinRab >= 0 Then txtRabat.Text = MinRab.ToString
            End If
            Dim TekRabat As Decimal = Konv.TxtVoDec(txtRabat.Text)
            If MaxRab >= 0 AndAlso TekRabat > MaxRab Then
                txtRabat.Text = MaxRab.ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks up the discount for the customer type and article. Only the first returned discount is
    ''' used, and txtRabat changes only when the procedure reports status 0.
    ''' </summary>
    Private Sub VidiRabatPoPodgr(ByVal wSifArt As String)
        Dim lRab As Decimal
        Dim DaliImaNar As Boolean = False

        Dim cmd2 As SqlCommand
        Dim sp As String

        cmd2 = New SqlCommand
        sp = "SP_DajRabatZaTipKup"
        With cmd2
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@tipkup", bVoForma.KomintTipKup))
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlParameter("@uces", SqlDbType.Decimal, 40))
            .Parameters("@uces").Direction = ParameterDirection.Output
            .Parameters("@uces").Scale = 4
            .Parameters.Add(New SqlParameter("@uces2", SqlDbType.Decimal, 40))
            .Parameters("@uces2").Direction = ParameterDirection.Output
            .Parameters("@uces2").Scale = 4
            .Parameters.Add(New SqlParameter("@uces3", SqlDbType.Decimal, 40))
            .Parameters("@uces3").Direction = ParameterDirection.Output
            .Parameters("@uces3").Scale = 4
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()
            If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                lRab = Konv.ObjVoDec(cmd2.Parameters("@Uces").Value)
                txtRabat.Text = lRab.ToString
            End If
        End With
    End Sub
End Class
