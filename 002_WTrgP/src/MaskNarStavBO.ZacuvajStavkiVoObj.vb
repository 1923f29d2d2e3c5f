' Order line items for a form: grid rows in MojList are copied into a StaNaracki array on the
' order, and quantities, packages and prices are recomputed as the user leaves fields. Stored
' procedures update an article's margin and read reservations, and the whole grid is checked
' before saving. State is shared through the grid MojList, the parent form bVoForma, the package
' factor bTekFaktor and the form's text boxes and labels. txtKolic_Izlez and txtPakuv_Validated
' feed each other through PresmPakuv, so the quantity and package fields stay in step in both
' directions. The Prov* functions each return False with a message at the first rule broken.
Partial Public Class MaskNarStavBO

    ''' <summary>
    ''' Each grid row with a non-blank sifra_art becomes one StaNaracki. STRBr numbers only the kept
    ''' rows, so filled rows 1 and 3 with blank row 2 get STRBr 1 and 2. If no row is filled,
    ''' wStavki stays Nothing and that is what lands in MojNar.Stavki.
    ''' </summary>
    Public Sub ZacuvajStavkiVoObj(ByVal MojNar As BazaNaracki, ByVal wKod_Danok As String)
        Dim BrStavka As Integer = 0, wVlez As Boolean = False, wStavki() As StaNaracki
        If MojNar.VlIzl = "V" Then wVlez = True

        For I As Integer = 1 To MojList.BrojNaRedici
            If MojList.Pole("sifra_art", I).Trim = "" Then GoTo Sled
            BrStavka += 1
            Dim wIndStav As Integer = BrStavka - 1
            ' The array grows by one element per kept row and keeps earlier entries. It is
            ' zero-based (index BrStavka-1) while STRBr starts at 1.
            ReDim Preserve wStavki(wIndStav)
            With wStavki(wIndStav)
                .STRBr = BrStavka : .STSifra_Art = MojList.Pole("sifra_art", I)
                .STKolic = Konv.TxtVoDec(MojList.Pole("kolic", I))
                .STDokCena = Konv.TxtVoDec(MojList.Pole("cena", I))
                .STMagCena = Konv.TxtVoDec(MojList.Pole("pcena", I))
                .STPOsn = Konv.TxtVoDec(MojList.Pole("procosn", I))
                ' With tax code "C" the transferred tax percent is zero, and for an outgoing ("I")
                ' order the row's own tax percent is zeroed too. Otherwise the transferred percent
                ' copies STPOsn.
                If wKod_Danok = "C" Then
                    .STPOsnPren = 0
                    If MojNar.VlIzl = "I" Then
                        .STPOsn = 0
                    End If
                Else
                    .STPOsnPren = .STPOsn
                End If
                .STPTar = MojList.Pole("sifra_tar", I)
                .STUces = Konv.TxtVoDec(MojList.Pole("rabat", I))
                .STUcesOsn = 0 : .STUcesKol = 0 : .STUcesDod = 0
                ' The price-includes-tax flags come from the form's check boxes, so every row gets
                ' the same "D"/"N" values.
                If bVoForma.chkSoDanok.CheckState = CheckState.Checked Then
                    .STDanDokCena = "D"
                Else
                    .STDanDokCena = "N"
                End If
                If bVoForma.chkMagSoDanok.CheckState = CheckState.Checked Then
                    .STDanMagCena = "D"
                Else
                    .STDanMagCena = "N"
                End If
                .STCenaIznos = "N"
                .STNarIdOdNar = Konv.TxtVoInt(MojList.Pole("naridodnar", I))
                .STLokacija = MojList.Pole("lokacija", I)
                .STKutijaBr = MojList.Pole("kutijabr", I)
                .STKontrSer = MojList.Pole("kontrser", I)
                .STPaketi = 0
                ' Package counts are taken from the pakuv column only when the form's TrosPakuv is
                ' "D", rounded to 2 decimals; otherwise they stay 0.
                If bVoForma.TrosPakuv = "D" Then
                    .STPaketi = Math.Round(Konv.TxtVoDec(MojList.Pole("pakuv", I)), 2)
                End If
                .STImeMat = MojList.Pole("imemat", I)
                ' For sub-type "P" orders a non-blank box number replaces the material name.
                If bVoForma.PodTipNar = "P" AndAlso MojList.Pole("kutijabr", I).Trim <> "" Then
                    .STImeMat = MojList.Pole("kutijabr", I)
                End If
                .STEdMera = ""
                .STAlt_Kolic = 0 : .STKolic_BO = Konv.TxtVoDec(MojList.Pole("nakn", I))
                .STRealFlag_KBO = ""
                ' The flag is read from the form's order bVoForma.MojNar, not from the MojNar
                ' parameter. With the flag "D", the stored quantity excludes the back-order part:
                ' kolic 10 and nakn 3 give STKolic 7.
                If bVoForma.MojNar.DaliBO = "D" Then
                    .STKolic = .STKolic - .STKolic_BO
                End If
            End With
' Target of the GoTo that skips blank rows before the counter is touched.
Sled:
        Next
        MojNar.Stavki = wStavki
    End Sub

    ''' <summary>
    ''' Clears the grid and leaves one empty row, with the redraw bracketed by
    ''' PocniCrtanje/ZavrsiCrtanje. It then restarts the grid with Pocni and runs NazadStavki.
    ''' </summary>
    Public Sub StavkiOdPocetok()
        MojList.PocniCrtanje()
        MojList.BrisiLista()
        MojList.DodajRedica()
        MojList.ZavrsiCrtanje()
        MojList.Pocni()
        NazadStavki()
    End Sub

    Private Sub txtSifraTar_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSifraTar.KeyPress
        ' Enter is marked handled so the text box does no default processing, and focus goes back
        ' to the grid cell.
        If e.KeyChar = Chr(13) Then
            e.Handled = True
            MojList.VratiSeVoKelija()
        End If
    End Sub

    ''' <summary>
    ''' Converts the tax percent in the text box to a multiplier, e.g. 18 gives 1.18.
    ''' </summary>
    Private Function TekArtFaktorDanok() As Decimal
        Return 1 + Konv.TxtVoDec(txtPloviProcOsn.Text) / 100
    End Function

    Private Sub AzurProcMarza(ByVal wSifArt As String, ByVal SegaMarza As Decimal)
        If wSifArt.Trim = "" Then Exit Sub
        If TekParam.MarzaOdMatVoArt = "N" Then Exit Sub

        Dim cm As New SqlClient.SqlCommand, cmet As String = "SP_IzmeniMarza"
        With cm
            .CommandType = CommandType.StoredProcedure : .CommandText = cmet
            .Connection = cn : .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlClient.SqlParameter("@proc_marza", SegaMarza))
            .Parameters.Item("@proc_marza").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
            .Parameters.Item("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()
            Dim Greska As Integer = Convert.ToInt32(.Parameters.Item("@Greska").Value)
            If Greska <> 0 Then
                MsgBox(cmet & " " & wSifArt.Trim & ": " & Greska.ToString())
            End If
        End With
    End Sub

    ''' <summary>
    ''' Loads an existing tariff. ProcOsn is set only when the load succeeds; on failure the
    ''' function returns False and ProcOsn keeps the caller's value.
    ''' </summary>
    Private Function NajdiProcOsnOdTar(ByVal Sifra_Tar As String, ByRef ProcOsn As Decimal) As Boolean
        Dim MTar As New BazaTarifi, MsgGreski As Greski
        With MTar
            If .Podigni(Sifra_Tar.Trim, PodigniOpcii.Postoecki, MsgGreski) = False Then Return False
            ProcOsn = .ProcOsn
            Return True
        End With
    End Function

    ''' <summary>
    ''' Sets Cena from one of seven output parameters of selCmd, picked by the first checked price
    ''' radio button. If none is checked, Cena is left as passed. The price is then converted so its
    ''' tax inclusion matches the form's chkSoDanok.
    ''' </summary>
    Private Sub PresmFixProdCena(ByRef Cena As Decimal, ByVal selCmd As SqlClient.SqlCommand, ByVal wSifArt As String)
        Dim wSoProcOsn As Decimal, IznosUsl As Decimal

        If btnCena1.Checked Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@dogcena").Value)
            ' For price lists 1 and 2 only, a conditional customer price from NajdiUslCena may
            ' replace the list price before the tax conversion.
            If bVoForma.UslCeniFixIma Then
                NajdiUslCena(True, 1, wSifArt, bVoForma.MojNar.Sifra_Kup, _
                    Cena, bVoForma.MojNar.Datum_dok, bVoForma.UslCeniFixMap, _
                    IznosUsl)
            End If
            ' A price stored with tax on a document without tax is divided by the factor, and the
            ' reverse case multiplies. At 18%, 118 becomes 100 and 100 becomes 118; when both
            ' flags agree the price is unchanged.
            If TekParam.Cena1SoDanok = "D" And bVoForma.chkSoDanok.Checked = False Then
                wSoProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena / (1 + (wSoProcOsn / 100))
            ElseIf TekParam.Cena1SoDanok = "N" And bVoForma.chkSoDanok.Checked = True Then
                wSoProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena * (1 + (wSoProcOsn / 100))
            End If
        ElseIf btnCena2.Checked Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@malcena").Value)
            If bVoForma.UslCeniFixIma Then
                NajdiUslCena(True, 2, wSifArt, bVoForma.MojNar.Sifra_Kup, _
                    Cena, bVoForma.MojNar.Datum_dok, bVoForma.UslCeniFixMap, _
                    IznosUsl)
            End If
            If TekParam.Cena2SoDanok = "D" And bVoForma.chkSoDanok.Checked = False Then
                wSoProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena / (1 + (wSoProcOsn / 100))
            ElseIf TekParam.Cena2SoDanok = "N" And bVoForma.chkSoDanok.Checked = True Then
                wSoProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena * (1 + (wSoProcOsn / 100))
            End If
        ElseIf btnCena3.Checked Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@gotcena").Value)
            If TekParam.Cena3SoDanok = "D" And bVoForma.chkSoDanok.Checked = False Then
                wSoProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena / (1 + (wSoProcOsn / 100))
            ElseIf TekParam.Cena3SoDanok = "N" And bVoForma.chkSoDanok.Checked = True Then
                wSoProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena * (1 + (wSoProcOsn / 100))
            End If
        ElseIf btnCena4.Checked Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@PCena4").Value)
            If TekParam.Cena4SoDanok = "D" And bVoForma.chkSoDanok.Checked = False Then
                wSoProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena / (1 + (wSoProcOsn / 100))
            ElseIf TekParam.Cena4SoDanok = "N" And bVoForma.chkSoDanok.Checked = True Then
                wSoProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena * (1 + (wSoProcOsn / 100))
            End If
        ElseIf btnCena5.Checked Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@PCena5").Value)
            If TekParam.Cena5SoDanok = "D" And bVoForma.chkSoDanok.Checked = False Then
                wSoProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena / (1 + (wSoProcOsn / 100))
            ElseIf TekParam.Cena5SoDanok = "N" And bVoForma.chkSoDanok.Checked = True Then
                wSoProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena * (1 + (wSoProcOsn / 100))
            End If
        ElseIf btnCena6.Checked Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@PCena6").Value)
            If TekParam.Cena6SoDanok = "D" And bVoForma.chkSoDanok.Checked = False Then
                wSoProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena / (1 + (wSoProcOsn / 100))
            ElseIf TekParam.Cena6SoDanok = "N" And bVoForma.chkSoDanok.Checked = True Then
                wSoProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena * (1 + (wSoProcOsn / 100))
            End If
        ElseIf btnFakturna.Checked Then
            ' The invoice price uses the Cena1SoDanok flag to decide its tax conversion.
            Cena = Konv.ObjVoDec(selCmd.Parameters("@fakturna").Value)
            If TekParam.Cena1SoDanok = "D" And bVoForma.chkSoDanok.Checked = False Then
                wSoProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena / (1 + (wSoProcOsn / 100))
            ElseIf TekParam.Cena1SoDanok = "N" And bVoForma.chkSoDanok.Checked = True Then
                wSoProcOsn = Convert.ToDecimal(selCmd.Parameters("@procosn").Value)
                Cena = Cena * (1 + (wSoProcOsn / 100))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns focus to the text box remembered in bBeseVoTxt, or to txtCena when none was
    ''' remembered.
    ''' </summary>
    Private Sub VratiSeVoRedovnoPole()
        If bBeseVoTxt Is Nothing Then
            bVoForma.ActiveControl = txtCena
        Else
            bVoForma.ActiveControl = bBeseVoTxt
        End If
    End Sub

    ''' <summary>
    ''' On leaving the quantity field, the ordered amount is split into reserved and back-order
    ''' parts. Packages are recomputed first, and control serials are handled when the article needs
    ''' them. A blank article changes nothing, and the function always returns True.
    ''' </summary>
    Private Function txtKolic_Izlez() As Boolean
        Dim wSifArt As String = txtSifraArt.Text.Trim
        If wSifArt = "" Then Return True
        PresmPakuv()
        If TrebaKontrSer(wSifArt) Then ResiKontrSer(wSifArt)
        Dim Kol As Decimal, Rez As Decimal, Raz As Decimal
        ' For a supplier back order on an incoming order, the entered BO stands and reserved is
        ' ordered minus BO.
        If bVoForma.BO_Dob = "D" AndAlso bVoForma.MojNar.VlIzl = "V" Then
            txtRezerKolic.Text = (Konv.TxtVoDec(txtKolic.Text) - Konv.TxtVoDec(txtKolicBO.Text)).ToString("0.##")
        Else
            ' Otherwise availability is stock minus already reserved, floored at 0. Stock 10,
            ' reserved 4 and ordered 8 give available 6, so BO becomes 2 and reserved 6; ordered 5
            ' gives empty BO and reserved 5.
            Kol = Konv.TxtVoDec(lblTekSost.Text)
            Rez = Konv.TxtVoDec(lblTekRez.Text)
            Raz = Kol - Rez
            If Raz < 0 Then Raz = 0
            Dim KolNar As Decimal = Konv.TxtVoDec(txtKolic.Text)
            If Raz < KolNar Then
                txtKolicBO.Text = (KolNar - Raz).ToString
                txtRezerKolic.Text = Raz.ToString
            Else
                txtKolicBO.Text = ""
                txtRezerKolic.Text = txtKolic.Text
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Rejects a back-order larger than the ordered quantity by returning False. Otherwise reserved
    ''' becomes ordered minus BO, e.g. 8 and 3 give 5; the incoming-supplier branch also formats it
    ''' with "0.##".
    ''' </summary>
    Private Function txtKolicBO_Izlez() As Boolean
        Dim wSifArt As String = txtSifraArt.Text.Trim
        If wSifArt = "" Then Return True
        Dim Kol As Decimal = Konv.TxtVoDec(txtKolicBO.Text)
        Dim KolNar As Decimal = Konv.TxtVoDec(txtKolic.Text)
        If Kol > KolNar Then
            MessageBox.Show("Ne moze kolicina BackOder da e pogolema od naracanata kolicina")
            Return False
        Else
            If bVoForma.BO_Dob = "D" AndAlso bVoForma.MojNar.VlIzl = "V" Then
                txtRezerKolic.Text = (Konv.TxtVoDec(txtKolic.Text) - Konv.TxtVoDec(txtKolicBO.Text)).ToString("0.##")
            Else
                txtRezerKolic.Text = (KolNar - Kol).ToString
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Packages = quantity / factor, e.g. 24 / 12 = 2. It runs only when the packaging mask is on
    ''' and the factor is positive, which also avoids dividing by zero.
    ''' </summary>
    Private Sub PresmPakuv()
        If bVoForma.PakuvMaska <> "D" Then Exit Sub
        If bTekFaktor <= 0 Then Exit Sub
        Dim Kol As Decimal = Konv.TxtVoDec(txtKolic.Text)
        txtPakuv.Text = (Kol / bTekFaktor).ToString(bPakuvFormat)
    End Sub

    ''' <summary>
    ''' Reverse of PresmPakuv: a positive package count sets quantity = packages × factor. Tax and
    ''' totals are recomputed even when the package count is 0.
    ''' </summary>
    Private Sub txtPakuv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPakuv.Validated
        Dim wSifArt As String = txtSifraArt.Text.Trim
        If wSifArt = "" Then Exit Sub
        If bTekFaktor <= 0 Then Exit Sub
        Dim Pakuv As Decimal = Konv.TxtVoDec(txtPakuv.Text)
        If Pakuv > 0 Then txtKolic.Text = (Pakuv * bTekFaktor).ToString(bKolicFormat)
        PresmDanEdIVkupno()
    End Sub

    Public Sub PredvideniCeniStavi(ByVal wVleziCena As String, ByVal wVleziCenaM As String)
        VleziCena = wVleziCena : VleziCenaM = wVleziCenaM
    End Sub

    Private Sub NapolniRezerv(ByVal wSifArt As String, ByVal wZalihata As Decimal)
        ' Skipped when reservations follow order type and the order has no group. The procedure
        ' receives bVoForma.wSifGrNar as the group.
        If bVoForma.RezZalSporedTipNar = "D" AndAlso bVoForma.MojNar.Sifra_GrNar = "" Then Exit Sub
        Dim cm As New SqlClient.SqlCommand, cmet As String = "SP_sonar"
        Dim VlezRez As Decimal, IzlezRez As Decimal, wRez As Decimal
        With cm
            .CommandType = CommandType.StoredProcedure : .CommandText = cmet
            .Connection = cn : .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", Konv.TxtVoInt16(bVoForma.txtSifra_oe.Text)))
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_grnar", bVoForma.wSifGrNar))
            .Parameters.Add(New SqlClient.SqlParameter("@vlez", SqlDbType.Decimal))
            .Parameters.Item("@vlez").Direction = ParameterDirection.Output
            .Parameters.Item("@vlez").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@izlez", SqlDbType.Decimal))
            .Parameters.Item("@izlez").Direction = ParameterDirection.Output
            .Parameters.Item("@izlez").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
            .Parameters.Item("@Greska").Direction = ParameterDirection.ReturnValue
            ' On a non-zero return code the labels keep their previous values.
            .ExecuteNonQuery()
            Dim Greska As Integer = Convert.ToInt32(.Parameters.Item("@Greska").Value)
            If Greska <> 0 Then Exit Sub
            VlezRez = Konv.ObjVoDec(cm.Parameters("@vlez").Value)
            IzlezRez = Konv.ObjVoDec(cm.Parameters("@izlez").Value)
            ' Reserved is outgoing minus incoming: vlez 2 and izlez 5 give 3. With stock 10 the
            ' remainder label shows 7 on the normal colour; with stock 2 it shows -1 on pink.
            wRez = VlezRez - IzlezRez : wRez = -wRez
            lblTekRez.Text = wRez.ToString(bKolicFormat)
            lblOstat.Text = (wZalihata - wRez).ToString(bKolicFormat)
            If wZalihata - wRez >= 0 Then
                lblOstat.BackColor = Color.FromArgb(214, 214, 231)
            Else
                lblOstat.BackColor = Color.Pink
            End If
        End With
    End Sub

    '________________________OD OVIE KONTROLI NA LISTA_______________________
    Public Function ProvPrazniLokac() As Boolean
        ' Counts filled rows whose article has no location. The message names the first such
        ' article and how many rows lack one.
        Dim FirstEmptyProd As Integer = 0, PrviNasoenSifra As String = ""
        For Nr As Integer = 1 To MojList.BrojNaRedici
            Dim wSifArt As String = MojList.Pole("sifra_art", Nr).Trim
            If wSifArt = "" Then Continue For
            If UnvMater.NajdiLokacZaArt(wSifArt, True) = "" Then FirstEmptyProd += 1
            If FirstEmptyProd > 0 AndAlso PrviNasoenSifra = "" Then PrviNasoenSifra = wSifArt
        Next
        If FirstEmptyProd > 0 Then
            MsgBox("Ima " & FirstEmptyProd.ToString & " prazni lokacii (npr." & PrviNasoenSifra & ")")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Compares each filled row's rezkol with current stock for the form's unit. Rows are checked
    ''' one by one, not summed per article, and the first shortfall stops with a request to use back
    ''' order.
    ''' </summary>
    Public Function ProvZaliha() As Boolean
        Dim BrojVoList As Integer = 0, PrvNastanica As String = ""
        For Nr As Integer = 1 To MojList.BrojNaRedici
            Dim wSifArt As String = MojList.Pole("sifra_art", Nr).Trim
            If wSifArt = "" Then Continue For
            Dim TekZal As Decimal = UnvMater.NajdiZal(bVoForma.txtSifra_oe.Text, wSifArt)
            Dim KolNar As Decimal = Konv.TxtVoDec(MojList.Pole("rezkol", Nr))
            If TekZal < KolNar Then
                MessageBox.Show("Momentalno za art." & wSifArt & " na zaliha ima " & TekZal.ToString & Chr(13) & Chr(10) & "Stavete ja kolicinata vo Back Order")
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Applies only when both comma lists are configured and the order type typed on the form is
    ''' one of them; otherwise it returns True with KolkuSpecijalni 0. Rows with quantity and a
    ''' known subgroup are counted as special or ordinary. The check fails when both kinds appear on
    ''' one document.
    ''' </summary>
    Public Function ProvPosFraGrupa(ByRef KolkuSpecijalni As Integer) As Boolean
        KolkuSpecijalni = 0
        If bVoForma.PosFraGrupa = "" OrElse bVoForma.PosFraTipNar = "" Then Return True
        Dim acTipNar() As String = bVoForma.PosFraTipNar.Split(CChar(","))
        Dim nTipNar As Integer = acTipNar.Length
        Dim TipNarZaSpec As Integer = Array.IndexOf(acTipNar, _
                bVoForma.txtSifra_nar.Text.Trim)
        If TipNarZaSpec < 0 Then Return True
        '++++++++ grupite sto ide vo spec fakturi
        Dim acPodgr() As String = bVoForma.PosFraGrupa.Split(CChar(","))
        Dim nPodgr As Integer = acPodgr.Length
        Dim nNoSpec As Integer = 0, wPodgrVoNar As String = "", wSifArt As String, _
            wKolNaIte As Decimal, wNajdenPodgr As Boolean
        For I As Integer = 1 To MojList.BrojNaRedici
            wSifArt = MojList.Pole("sifra_art", I).Trim
            wKolNaIte = Konv.TxtVoDec(MojList.Pole("kolic", I))
            If wSifArt = "" OrElse wKolNaIte = 0 Then Continue For
            wPodgrVoNar = UnvMater.NajdiPodgrZaArt(wSifArt, wNajdenPodgr)
            If wNajdenPodgr Then
                '+++++++ Nauraj kade NE TREBA i vo ona sto ne treba
                If VoSpecijalnite(wPodgrVoNar, acPodgr, nPodgr) Then
                    '++++++ ima barem eden spec od sto ne treba
                    KolkuSpecijalni += 1
                Else
                    '+++++ cisto od NoSpec
                    nNoSpec += 1
                End If
            End If
        Next
        If KolkuSpecijalni > 0 AndAlso nNoSpec > 0 Then
            MsgBox("Na dokumentot ima artikli koi mora da se na zasebni dokum.")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Matching is by substring, so subgroup "0123" matches entry "12". The empty-entry guard
    ''' matters because IndexOf of an empty string is 0, which would match everything.
    ''' </summary>
    Private Function VoSpecijalnite(ByVal wPodgr As String, ByVal acPodgr() As String, _
        ByVal wLen As Integer) As Boolean
        For I As Integer = 0 To wLen - 1
            If wPodgr.IndexOf(acPodgr(I)) >= 0 AndAlso acPodgr(I) <> "" Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Fails at the first filled row with quantity zero or below, and reports the article and its
    ''' 1-based row.
    ''' </summary>
    Public Function ProvNulaKolic() As Boolean
        For I As Integer = 1 To MojList.BrojNaRedici
            Dim wSifArt As String = MojList.Pole("sifra_art", I).Trim
            If wSifArt = "" Then Continue For
            Dim KolNaRed As Decimal = Konv.TxtVoDec(MojList.Pole("kolic", I))
            If KolNaRed <= 0 Then
                Msg.Kazi("nema-kolic", " (Artikl: " & wSifArt & " Lin: " & I.ToString & ")") : Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Looks for another row with exactly the same code, compared without trimming. The first match
    ''' other than NaKojaRedica goes into KadeDupla and returns True. A blank code returns False,
    ''' and KadeDupla is left untouched when nothing matches.
    ''' </summary>
    Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
        If wSifArt = "" Then Exit Function
        Dim oneSifArt As String
        With MojList
            For I As Integer = 1 To MojList.BrojNaRedici
                oneSifArt = .Pole("sifra_art", I)
                If oneSifArt = wSifArt AndAlso I <> NaKojaRedica Then
                    KadeDupla = I : Return True
                End If
            Next
        End With
        Return False
    End Function

End Class
