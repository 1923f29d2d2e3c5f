' Partial class of the order-entry form. Its main routine runs when a customer is entered on an
' order: it loads the customer record, copies the customer's pricing, discount, limit and deadline
' settings into the form's Sega* fields and text boxes, and picks the price column for the item
' grid. It then fills the customer's site list from a stored procedure and shows or hides that
' list. The remaining handlers keep MojNar in sync with the header text boxes: order type, order
' number, organisational unit, free texts and a decimal field. Each free-text box grows into a
' large overlay while it has focus.
Partial Public Class MaskNar
    Inherits MaskOpst


    Protected Sub ZemiListaObj(ByVal SifKup As String, ByVal SifObj As String, ByVal DrugKomint As Boolean, ByRef MozeIsporaka As String, ByRef Garancija As String)
        Dim Greska As Greski
        Dim IznCena As Integer
        Dim Ima As Boolean

        ' vo procedurava sto se smeta pri prvo vnesuvanje obj na komint nar, ako postoi
        'pravi svoja kopija(samo za sebe) BazaKomint
        Dim BazaKom As New BazaKomint
        Dim Ima1 As String ' se polni vo Podigni
        Dim RokD As Integer
        Dim UcesK As Decimal
        Dim Kasa As Decimal

        Dim Ind As Integer = 0
        Dim Poz As Integer

        ' vo posebna procedura zemi lista obj
        lstObj.BrisiCelaLista()

        ' ako ima komintentot go povlekuva zapisot i sredsuvana zatoa i declarations

        Dim VvedenaVrednost As String
        Dim SifraObj As String
        Dim RR As SqlClient.SqlDataReader
        Dim KojaCena As String
        Dim Sifra_Nivo As String

        Dim SQL As String
        Dim cm3 As SqlClient.SqlCommand

        ' If the customer cannot be loaded, Ima1 becomes "N", no sites are fetched, Ind stays 0
        ' and the site list ends up hidden with MojNar.Sifra_Obj cleared.
        If BazaKom.Podigni(SifKup, PodigniOpcii.Postoecki, Greska) Then
            With BazaKom

                MozeIsporaka = .MozeIsporaka
                Garancija = .Garancija

                KomintTipKup = .TipKup.Trim
                KomintTipKup = .TipKup.Trim
                ' Picks the customer grouping used for per-subgroup prices. Settings "1" to "7"
                ' take the matching KDrugo field, "K" uses the customer code itself, and anything
                ' else uses the customer type. For example, with CenPoPodgrTipKup = "3" the value
                ' comes from KDrugo3.
                If CenPoPodgrTipKup = "1" Then
                    KomintTipKupZaCenPoPodgr = .KDrugo1
                ElseIf CenPoPodgrTipKup = "2" Then
                    KomintTipKupZaCenPoPodgr = .KDrugo2
                ElseIf CenPoPodgrTipKup = "3" Then
                    KomintTipKupZaCenPoPodgr = .KDrugo3
                ElseIf CenPoPodgrTipKup = "4" Then
                    KomintTipKupZaCenPoPodgr = .KDrugo4
                ElseIf CenPoPodgrTipKup = "5" Then
                    KomintTipKupZaCenPoPodgr = .KDrugo5
                ElseIf CenPoPodgrTipKup = "6" Then
                    KomintTipKupZaCenPoPodgr = .KDrugo6
                ElseIf CenPoPodgrTipKup = "7" Then
                    KomintTipKupZaCenPoPodgr = .KDrugo7
                ElseIf CenPoPodgrTipKup = "K" Then
                    KomintTipKupZaCenPoPodgr = SifKup
                Else
                    KomintTipKupZaCenPoPodgr = KomintTipKup
                End If

                Ima1 = .ImaObj
                RokD = .Rok_Dosp
                UcesK = .UcesKom
                Kasa = .Kasa
                KojaCena = .KojaCenaKom
                bForsUcesKom = .ForsUces

                ' The flag is reset before the checks below, so a previous customer's value cannot
                ' carry over to the new one.
                SegaCeniKomintTend = False

                SegaKomintLimit = .LimitDolzi
                SegaKomintSifraTip = .Sifra_Tip
                SegaKomintUcesKol = .Uces_Kol
                SegaKomintKDrugo1 = .KDrugo1
                SegaKomintKDrugo2 = .KDrugo2
                SegaKojaCenKom = .KojaCenaKom

                Sifra_Nivo = .Sifra_Nivo
                If SlobRabatKDrugo2 = "D" Then
                    SegaKomintSlobRabat = BazaKDrugo2.SlobRabatDaj(.KDrugo2)
                Else
                    SegaKomintSlobRabat = "N"
                End If

                ' When LimitPoDiv is not "D", SegaImaLimitPoDiv is not touched and keeps whatever
                ' value it already had.
                If LimitPoDiv = "D" Then
                    IznCena = 0
                    Call UnvFin.ImaLimitPoDiv(SifKup, IznCena)
                    If IznCena > 0 Then
                        SegaImaLimitPoDiv = True
                    Else
                        SegaImaLimitPoDiv = False
                    End If
                End If

                ' Setting "2" enables both this check and the one below. Outgoing ("I") orders
                ' turn the flag on when the customer has price lists or SpecGrpCenKom is B, R, 2,
                ' 5 or P. Incoming ("V") orders turn it on only when price lists exist.
                If CeniKomintTend = "D" Or CeniKomintTend = "2" Then
                    If MojNar.VlIzl = "I" Then
                        If UnvKomObj.CenKolkuZaKom(SifKup) > 0 Then   'Ima Cenovnici
                            SegaCeniKomintTend = True
                        ElseIf SpecGrpCenKom = "B" Or SpecGrpCenKom = "R" Or SpecGrpCenKom = "2" Or SpecGrpCenKom = "5" Or SpecGrpCenKom = "P" Then
                            SegaCeniKomintTend = True
                        End If
                    End If
                End If

                If CeniKomintTend = "V" Or CeniKomintTend = "2" Then
                    If MojNar.VlIzl = "V" Then
                        If UnvKomObj.CenKolkuZaKom(SifKup) > 0 Then   'Ima Cenovnici
                            SegaCeniKomintTend = True
                        End If
                    End If
                End If

                ' This turns the flag on regardless of direction whenever both settings are
                ' non-empty.
                If OsnCenKomBazen <> "" AndAlso KojaCena <> "" Then
                    SegaCeniKomintTend = True
                    ' avtomatski stojano aktivirani
                End If

                ' The deadline is copied only for a new order or a changed customer, so reloading
                ' a saved order keeps its stored deadline. Setting Text in code does not raise
                ' Validated, so the handler is called directly to push the value into the order.
                If RokOdKom = "D" Then
                    If MojNar.SostObj = SostDataObj.DefiniranNov OrElse DrugKomint = True Then
                        txtRok.Text = RokD.ToString
                        txtRok_Validated(Nothing, Nothing)
                    End If
                End If

                If RabatOdKom = "D" Then
                    If MojNar.VlIzl = "I" Then
                        If MojNar.SostObj = SostDataObj.DefiniranNov OrElse DrugKomint = True Then

                            If RabatOdKom = "D" AndAlso UcesK > 0 Then
                                txtUces.Text = UcesK.ToString
                            Else
                                txtUces.Text = ""
                            End If
                        End If
                        Call txtUces_Validated(Nothing, Nothing)
                        bBeseUces = MojNar.Uces
                    End If
                End If

                If KasaOdKom = "D" Then
                    If MojNar.VlIzl = "I" Then
                        If MojNar.SostObj = SostDataObj.DefiniranNov OrElse DrugKomint = True Then

                            If KasaOdKom = "D" AndAlso Kasa > 0 Then
                                txtKasa.Text = Kasa.ToString
                            Else
                                txtKasa.Text = ""
                            End If
                            Call txtKasa_Validated(Nothing, Nothing)
                        End If
                    End If
                End If

                ' The sales-rep code is also filled when the field is blank, even on an existing
                ' order with the same customer.
                If KomercOdKom = "D" Then
                    If MojNar.VlIzl = "I" Then
                        If MojNar.SostObj = SostDataObj.DefiniranNov OrElse DrugKomint = True _
                        OrElse txtSifra_Pat.Text.Trim = "" Then
                            txtSifra_Pat.Text = BazaKom.Sifra_pat.Trim
                            txtSifra_pat_Validated(Nothing, Nothing)
                        End If
                    End If
                End If

                Dim cc As Integer

                ' The price column is chosen by priority: a fixed form-wide column first, then the
                ' order type's column, then the customer's column. If none applies, cc stays 0.
                If FixCenaNar > 0 Then
                    cc = FixCenaNar
                    MatStavki.PostaviVoMatstavki(cc, False)
                ElseIf MojNar.KojaCenaTipNar <> "" Then
                    cc = TxtVoInt(MojNar.KojaCenaTipNar)
                    MatStavki.PostaviVoMatstavki(cc, False)
                Else
                    ' KojaCena is compared as a string, so single-character codes "1" through "6"
                    ' pass. Example: CenaOdKom "K", KojaCena "4", outgoing new order gives cc = 4,
                    ' which AdjGotovina may still replace.
                    If (CenaOdKom = "K" OrElse CenaOdKom = "S" OrElse CenaOdKom = "A") _
                    AndAlso KojaCena >= "1" AndAlso KojaCena <= "6" AndAlso MojNar.VlIzl = "I" Then
                        If MojNar.SostObj = SostDataObj.DefiniranNov OrElse DrugKomint = True Then
                            cc = TxtVoInt(KojaCena)
                            Call AdjGotovina(cc)
                            MatStavki.PostaviVoMatstavki(cc, False)
                        ElseIf MojNar.SostObj = SostDataObj.DefiniranOdBaza Then
                            cc = TxtVoInt(KojaCena)
                            Call AdjGotovina(cc)
                            MatStavki.PostaviVoMatstavki(cc, False)
                        End If
                    ElseIf CenaOdKom = "K" OrElse CenaOdKom = "S" OrElse CenaOdKom = "1" OrElse CenaOdKom = "A" Then
                        If MojNar.VlIzl = "I" Then
                            If MojNar.SostObj = SostDataObj.DefiniranNov OrElse DrugKomint = True Then
                                cc = TxtVoInt("1")
                                Call AdjGotovina(cc)
                                MatStavki.PostaviVoMatstavki(cc, False)
                            ElseIf MojNar.SostObj = SostDataObj.DefiniranOdBaza Then
                                cc = TxtVoInt("1")
                                Call AdjGotovina(cc)
                                MatStavki.PostaviVoMatstavki(cc, False)
                            End If
                        End If
                    End If
                End If

                Dim vr As Decimal
                ' The discount lookup uses cc even when it stayed 0, in which case "0" is passed.
                MojPodelArtKomUsl.NajdiRabat_Def(cc.ToString, vr)     ' sekogas go cita rabatot za definiranata cena

                ' Blocks a customer whose level is in SifNivoZabrFK when the order type is also in
                ' SifNivoZabrTipNar. Both lists are comma-separated and entries are trimmed.
                ' Example: levels "A, B", level "B" and types "20" on order type "20" block the
                ' customer. If SifNivoZabrTipNar is empty, Niza2 stays an empty array and nothing
                ' is blocked.
                If SifNivoZabrFK <> "" Then
                    Dim Niza1() As String
                    Dim Niza2() As String = New String() {}
                    Dim Zabr As Boolean = False
                    Dim Zabr1 As Boolean = False
                    Niza1 = SifNivoZabrFK.Split(","c)
                    If SifNivoZabrTipNar <> "" Then
                        Niza2 = SifNivoZabrTipNar.Split(","c)
                    End If
                    For Poz = 0 To Niza1.Length - 1
                        If Sifra_Nivo.Trim = Niza1(Poz).Trim Then
                            Zabr = True
                            Exit For
                        End If
                    Next
                    If Zabr = True Then
                        For Poz = 0 To Niza2.Length - 1
                            If txtSifra_nar.Text.Trim = Niza2(Poz).Trim Then
                                Zabr1 = True
                                Exit For
                            End If
                        Next
                    End If
                    If Zabr1 = True Then
                        Msg.Por("nemoze-kup-nar")
                        txtSifra_kup.Text = ""
                        txtSifra_kup.Focus()
                        ' Leaving here skips the site query and the visibility step. The list
                        ' stays cleared, but MojNar.Sifra_Obj and the list's visibility keep their
                        ' earlier state.
                        Exit Sub
                    End If
                End If

            End With
        Else
            Ima1 = "N"
        End If

        ' Ima objekti
        If Ima1 = "D" Then

            ' The command runs on the form's shared connection cn, which must already be open.
            cm3 = New SqlClient.SqlCommand

            SQL = "SP_PregledKObjekti"

            Try
                With cm3
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = SQL
                    .Connection = cn

                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", SifKup))

                    .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                    RR = .ExecuteReader(CommandBehavior.Default)

                    Do While RR.Read()
                        SifraObj = RR("Sifra_Obj").ToString
                        VvedenaVrednost = RR("ImeObj").ToString
                        lstObj.Dodaj(SifraObj, VvedenaVrednost)
                        ' Ind counts only rows whose code is not "0", so a result holding just the
                        ' "0" row still hides the list.
                        If SifraObj <> "0" Then
                            Ind += 1
                        End If
                    Loop
                    RR.Close()
                    ' The return value is set only after the reader is closed.
                    If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                        Ima = True
                    Else
                        Ima = False
                    End If
                    If Ima = True Then
                        ' A non-zero return code discards everything read and zeroes Ind, so only
                        ' a successful procedure leaves a visible list.
                        lstObj.OdberiZapis(SifObj, False)
                    Else
                        lstObj.BrisiCelaLista()
                        Ind = 0
                    End If

                End With
            Catch ex As Exception
                ' Rows already added before the exception stay in the list, and Ind keeps their
                ' count, so the list may still be shown.
                Ima = False
                MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
                If RR IsNot Nothing AndAlso Not RR.IsClosed Then
                    RR.Close()
                End If
            End Try

        End If

        If Ind > 0 Then
            MojNar.Sifra_Obj = lstObj.SelektiranaSifra()
            lstObj.Visible = True
            lblSifra_Obj.Visible = True
        Else
            MojNar.Sifra_Obj = ""
            ' Focus is moved off the list with a Tab before the list is hidden, so the focused
            ' control does not become invisible.
            If Me.ActiveControl Is lstObj Then SendKeys.Send(vbTab)
            lstObj.Visible = False
            lblSifra_Obj.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Replaces the price column with bFixCGotovina only when that setting is non-empty, the order
    ''' type is "11" and the customer code is not "555555". Otherwise the ByRef argument is returned
    ''' unchanged.
    ''' </summary>
    Private Sub AdjGotovina(ByRef wStaviCena As Integer)

        If bFixCGotovina <> "" Then
            Dim kupc As String = txtSifra_nar.Text.Trim
            If kupc = "11" AndAlso txtSifra_kup.Text <> "555555" Then
                wStaviCena = TxtVoInt(bFixCGotovina)
            End If
        End If

    End Sub
    ''' <summary>
    ''' For PodTipNar "K" the number is never auto-filled. Otherwise an empty box receives the next
    ''' number from MojNar when the box is entered.
    ''' </summary>
    Private Sub txtBroj_nar_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_nar.Enter
        If PodTipNar = "K" Then
            Exit Sub
        End If
        If txtBroj_nar.Text = "" Then
            txtBroj_nar.Text = MojNar.SledenBroj()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the text box in step when the order's number changes inside MojNar.
    ''' </summary>
    Private Sub MojNar_SmenetBroj() Handles MojNar.SmenetBroj
        txtBroj_nar.Text = MojNar.Broj_Nar
    End Sub
    Protected Sub txtSifra_oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_oe.Validated
        ' When the unit is restricted, any other typed code is replaced by the allowed one and the
        ' unit-name label is refreshed.
        If Zemi.OgraniciSamoNaOrgedVns <> "" Then
            If txtSifra_oe.Text.Trim <> Zemi.OgraniciSamoNaOrgedVns Then
                txtSifra_oe.Text = Zemi.OgraniciSamoNaOrgedVns
                lblImeOrg.Text = BazaOrgEd.ImeDaj(txtSifra_oe.Text)
            End If
        End If
        MojNar.Sifra_oe = txtSifra_oe.Text
        ' Flags the item grid after the unit change and records the unit in TekProm.KoiOeZalF12.
        MatStavki.bGledajStavki = True
        TekProm.KoiOeZalF12 = txtSifra_oe.Text
    End Sub
    Protected Sub txtSifra_nar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_nar.Validated
        Dim SredenaSifra As String


        SredenaSifra = txtSifra_nar.Text.Trim
        ' An order type outside the allowed list falls back to the first allowed entry. This
        ' requires DozvNarDok to contain at least one element whenever DozvoleniNarDok is set.
        If Zemi.DozvoleniNarDok.Trim <> "" AndAlso Array.IndexOf(DozvNarDok, SredenaSifra) < 0 Then
            Msg.Por("nedozvnar")
            SredenaSifra = DozvNarDok(0)
            txtSifra_nar.Text = SredenaSifra
        End If

        'PROVERKA ZA PPO odnosno POPRATNA
        If PodTipNar = "P" Then
            ' The allowed types are split on commas without trimming. A rejected type clears the
            ' fields and exits, so the label, discount and status steps below do not run. An empty
            ' type is accepted.
            If SredenaSifra <> "" AndAlso Array.IndexOf(DozvTipNarProd.Split(","c), SredenaSifra) < 0 Then
                Msg.Por("nedozvnar")
                txtSifra_nar.Text = ""
                lblImeDok.Text = ""
                MojNar.Sifra_Nar = ""
                Exit Sub
            End If
        End If

        'PROVERKA ZA PRE odnosno S
        If PodTipNar = "S" AndAlso SredenaSifra <> bDefNar Then
            ' Only bDefNar or a non-blank bDefNar2 is accepted. Example: bDefNar "10", bDefNar2
            ' blank, typed "12" gives "10".
            If bDefNar2.Trim = "" OrElse SredenaSifra <> bDefNar2 Then
                SredenaSifra = bDefNar
                txtSifra_nar.Text = SredenaSifra
                lblImeDok.Text = ""
            End If
        End If

        MojNar.Sifra_Nar = SredenaSifra

        ' And binds tighter than OrElse. Incoming orders ("V") always get the supplier label;
        ' other orders get it only for types 94, 95 and 96 when CijaFakt is "QUALEREX".
        If MojNar.VlIzl = "V" OrElse (SredenaSifra = "94" OrElse SredenaSifra = "95" OrElse SredenaSifra = "96") AndAlso CijaFakt = "QUALEREX" Then
            lblSifra_kup.Text = " " + resTek.GetStrRob("mp-Sifra_dob")
        Else
            lblSifra_kup.Text = " " + resTek.GetStrRob("mp-Sifra_kup")
        End If

        ' Only "N" disables the discount fields. Any other value, including an empty one, enables
        ' them.
        If MojNar.VleziRabati = "N" Then
            PolinjaRabatAkt(False)
        Else
            PolinjaRabatAkt(True)
        End If

        ' The item grid's status mode is on only when TipNarStatus is set and the type appears in
        ' acTipNarStatus.
        If TipNarStatus <> "" AndAlso Array.IndexOf(acTipNarStatus, SredenaSifra) >= 0 Then
            MatStavki.PostaviTipNarStatus(True)
        Else
            MatStavki.PostaviTipNarStatus(False)
        End If

    End Sub

    Private Sub txtBroj_nar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_nar.Validated
        ' PodTipNar "K" skips number handling completely, mirroring the Enter handler.
        If PodTipNar = "K" Then
            Exit Sub
        End If
        ' The value is written to the order and read back, so the box shows the number in whatever
        ' form MojNar.Broj_Nar returns.
        MojNar.Broj_Nar = txtBroj_nar.Text
        txtBroj_nar.Text = MojNar.Broj_Nar
        Dim Greska As Greski
        ' A new order with an empty bottom text gets the order type's default text. The handler is
        ' called directly because setting Text does not raise Validated, so without the call
        ' MojNar.TekstPosle would stay empty.
        If MojNar.SostObj = SostDataObj.DefiniranNov AndAlso SlobTekst.Text = "" Then
            Dim TekuvaT As New BazaTipNar
            If TekuvaT.Podigni(txtSifra_nar.Text, PodigniOpcii.Postoecki, Greska) = True Then
                SlobTekst.Text = TekuvaT.DefTekstDolu
                SlobTekst_Validated(Nothing, Nothing)
            End If
        End If

    End Sub

    Private Sub txtToc200_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtToc200.Validated
        Dim vrToc As Decimal
        ' TryParse uses the current culture and leaves vrToc at 0 on bad input, so unparsable text
        ' stores 0.
        Decimal.TryParse(txtToc200.Text, vrToc)
        MojNar.Toc200 = vrToc
    End Sub

    Private Sub SlobTekst_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Validated
        MojNar.TekstPosle = SlobTekst.Text
    End Sub
    Private Sub SlobTekstG_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstG.Validated
        MojNar.TekstPred = SlobTekstG.Text
    End Sub
    Private Sub SlobTekstUsl_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstUsl.Validated
        ' This box's text is stored through the item grid rather than directly on MojNar.
        MatStavki.SlobTekstSmesti()
    End Sub
    Private Sub SlobTekst_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Enter
        SlobTekstLok(True)
    End Sub
    Private Sub SlobTekstG_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstG.Enter
        SlobTekstLokG(True)
    End Sub
    Private Sub SlobTekstUsl_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstUsl.Enter
        SlobTekstLokUsl(True)
    End Sub
    Private Sub SlobTekst_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Leave
        SlobTekstLok(False)
    End Sub
    Private Sub SlobTekstG_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstG.Leave
        SlobTekstLokG(False)
    End Sub
    Private Sub SlobTekstUsl_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekstUsl.Leave
        SlobTekstLokUsl(False)
    End Sub

    ''' <summary>
    ''' Expanded, the box covers a large area and is brought in front of the other controls with no
    ''' selection. Collapsed, it returns to its small slot behind them. SlobTekstRasiren records
    ''' which state is current.
    ''' </summary>
    Private Sub SlobTekstLok(Rasiren As Boolean)

        If Rasiren = True Then
            SlobTekst.Location = New Point(16, 100)
            SlobTekst.Size = New Size(765, 205)
            SlobTekst.BringToFront()
            SlobTekst.SelectionLength = 0
            SlobTekstRasiren = True
        Else
            SlobTekst.Location = New Point(650, 85)
            SlobTekst.Size = New Size(210, 45)
            SlobTekst.SendToBack()
            SlobTekstRasiren = False
        End If
    End Sub

    ''' <summary>
    ''' Same expand and collapse scheme as SlobTekst, with its own collapsed slot and the
    ''' SlobTekstRasirenG flag.
    ''' </summary>
    Private Sub SlobTekstLokG(Rasiren As Boolean)

        If Rasiren = True Then
            SlobTekstG.Location = New Point(16, 100)
            SlobTekstG.Size = New Size(765, 205)
            SlobTekstG.BringToFront()
            SlobTekstG.SelectionLength = 0
            SlobTekstRasirenG = True
        Else
            SlobTekstG.Location = New Point(780, 30)
            SlobTekstG.Size = New Size(80, 45)
            SlobTekstG.SendToBack()
            SlobTekstRasirenG = False
        End If
    End Sub

    ''' <summary>
    ''' Same scheme again for SlobTekstUsl, using a smaller expanded area lower on the form and the
    ''' SlobTekstRasirenUsl flag.
    ''' </summary>
    Private Sub SlobTekstLokUsl(Rasiren As Boolean)

        If Rasiren = True Then
            SlobTekstUsl.Location = New Point(16, 435)
            SlobTekstUsl.Size = New Size(265, 150)
            SlobTekstUsl.BringToFront()
            SlobTekstUsl.SelectionLength = 0
            SlobTekstRasirenUsl = True
        Else
            SlobTekstUsl.Location = New Point(550, 535)
            SlobTekstUsl.Size = New Size(310, 45)
            SlobTekstUsl.SendToBack()
            SlobTekstRasirenUsl = False
        End If
    End Sub

#Region " Windows Form Designer generated code "

#End Region

End Class
