' A parameter form that gathers options for several cash-desk and related printouts and then runs
' the chosen printout, with the mode taken from sKojIzv through KojIzv. NacrtajEkran lays out
' fields for that mode, DrugoLoad fills defaults and sets focus, and the Validated, Enter and
' CheckedChanged handlers keep related fields consistent. IzvrsiPrikaz reads the fields and sends
' them to IzvFin, IzvMater or IzvFiscPrn. Title, internal name, menu and focus also branch on the
' same mode, so it has to be set before those methods run. Modes "B", "ZB", "KL" and "PL" have
' their own branches, and any other value, including the empty default, falls into the
' cash-receipt branch, where "K" also adds a copy-count field.
Partial Public Class PodgBlagajna
    Private KojaFirma As String = TekParam.KojaFirma.Trim
    ''' <summary>
    ''' Read once when the form is built. When it is "D", a payment-type field is added in the
    ''' cash-receipt and "B" modes, and printing cannot go ahead while that field is empty.
    ''' </summary>
    Private bKasStavSo4Kluca As String = TekParam.ZemiStr("KasStavSo4Kluca")
    ''' <summary>
    ''' When it is "D", or the fakt_od_kasa_AM setting is "D", the fiscal-print checkbox appears,
    ''' but only in mode "K".
    ''' </summary>
    Public Ima0DDVVoKasa As String = TekParam.ZemiStr("Ima0DDVVoKasa")
    ''' <summary>
    ''' Stays empty until KojIzv is set, and the empty value takes the cash-receipt branches
    ''' everywhere.
    ''' </summary>
    Private sKojIzv As String = ""

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeInterno() As String
        ' Combines user, mode and a fixed suffix, so each user and mode pair gets its own internal
        ' name.
        Return ImeNaUserot + sKojIzv + "Blagajna"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        ' Mode "PL" gets an empty title, and every mode not listed here gets the cash-receipt
        ' title.
        If sKojIzv = "B" Then
            Return "BLAGAJNI^KI IZVE[TAJ"
        ElseIf sKojIzv = "KL" Then
            Return "PE^ATEWE NA KAMATNI LISTI"
        ElseIf sKojIzv = "ZB" Then
            Return "ZBIREN KASOV PREGLED"
        ElseIf sKojIzv = "PL" Then
            Return ""
        Else
            Return "KASA PRIMI"
        End If
    End Function

    Protected Overrides Sub NacrtajEkran()
        Dim font As New Font(TekProm.fontTekNum, 10)
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.01)

        ' Modes "KL" and "PL" have no document-type field, and with the 4-key setting the field
        ' uses the "p-TN" caption key in place of "m-tipblag".
        If sKojIzv <> "KL" AndAlso sKojIzv <> "PL" Then
            Dim sTip As String = "m-tipblag"
            If bKasStavSo4Kluca = "D" Then sTip = "p-TN"
            DodPoleOpisMe(sTip, 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
        End If

        ' "B" and "ZB" share date, number, unit and client fields. "ZB" adds a unit-group field,
        ' while "B" adds the two checkboxes that the CheckedChanged handlers keep mutually
        ' exclusive.
        If sKojIzv = "B" OrElse sKojIzv = "ZB" Then
            If sKojIzv = "B" AndAlso bKasStavSo4Kluca = "D" Then
                DodPoleOpisMe("m-tipblag", 4, lblTipBlag, txtTipBlag, lblOpisTipBlag, 14)
                lblOpisTipBlag.Text = "KE[,KAR,FIS,FRI,AUS,OST"
            End If

            DodPoleMe("m-datblagizv", 8, lblDatNal, txtDatNal)
            DodPoleMe("p-brnal_opc", 6, lblBrNal, txtBrNal)
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            If sKojIzv = "ZB" Then
                DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
            Else
                DodPoleMe("prazen", 18, lblPoOrgEd, chPoOrgEd)
                DodPoleMe("prazen", 18, lblPodrPoId, chPodrPoId)
            End If

            DodPoleMe("prazen", 15, lblPrikKomint, chPrikKomint)
        ElseIf sKojIzv = "KL" Then
            ' "KL" takes a from/to number range plus a numeric value from txtZgol, which is passed
            ' to PecKLista for every number.
            DodPoleMe("p-qualerex_lista", 5, lblBrNal, txtBrNal)
            DodPoleMeDesnoTxt(1, 5, lblBrNal, txtBrNalDo)
            DodPoleMe("p-zgol", 5, lblZgol, txtZgol)
        ElseIf sKojIzv = "PL" Then
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            ' For this one KojaFirma value the form asks for a document code and leaves out the
            ' two packing fields that other firms enter.
            If KojaFirma = "DALNOLIN" Then
                DodPoleMe("m-SifDok", 5, lblTipDok, txtTipDok)
            End If
            DodPoleMe("m-brdok", 5, lblBrNal, txtBrNal)
            DodPoleMeDesnoTxt(1, 5, lblBrNal, txtBrNalDo)
            If KojaFirma <> "DALNOLIN" Then
                DodPoleMe("p-mesto_pak", 5, lblMestoPak, txtMestoPak)
                DodPoleMe("p-sif_pak", 5, lblSifraPak, txtSifraPak)
            End If
        Else
            If bKasStavSo4Kluca = "D" Then
                DodPoleOpisMe("m-tipblag", 4, lblTipBlag, txtTipBlag, lblOpisTipBlag, 14)
                lblOpisTipBlag.Text = "KE[,KAR,FIS,FRI,AUS,OST"
            End If
            DodPoleMe("m-brdok", 5, lblBrNal, txtBrNal)
            DodPoleMeDesnoTxt(1, 5, lblBrNal, txtBrNalDo)
            DodPoleOpisMe("p-kasa", 2, lblKasa, txtkasa, lblOpisKasa, 15)
        End If

        ' Only exact "K" gets the copy-count field, so the empty default mode shows the receipt
        ' fields without it. Mode "B" and mode "ZB" both add an account field.
        If sKojIzv = "K" Then
            DodPoleMe("p-dok_strana", 2, lblBrKP, txtBrKP)
        ElseIf sKojIzv = "B" OrElse sKojIzv = "ZB" Then
            DodPoleOpisMe("m-kto", 8, lblKto, txtKto, lblImeKto, 10)
        End If
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        ' The right panel is filled only under this condition, and otherwise it stays empty.
        If sKojIzv = "K" AndAlso (Ima0DDVVoKasa = "D" Or TekParam.ZemiStr("fakt_od_kasa_AM") = "D") Then
            NovBezGroup()
            NadoluTekMe(0.01)
            DodPoleMe("prazen", 14, lblFisc, chPecFisc)
            ZavrsiNovBezGroup()
        End If

        DefContainer()

    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' Puts focus on the first field each mode draws, the same choice DrugoLoad makes.
        If sKojIzv <> "KL" AndAlso sKojIzv <> "PL" Then
            ActiveControl = txtTipNal
        ElseIf sKojIzv = "PL" Then
            ActiveControl = txtOrgEd
        Else
            ActiveControl = txtBrNal
        End If
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim i As Integer
        Dim NovBr As Integer
        Dim NovBrTekst As String
        Dim vDokNal As String = Konv.ObjVoStr(txtDatNal.Value)

        Dim Kolku As Integer

        Dim Predn_KP_DaNe As DaNe = DaNe.Da
        Dim bPrasajDaliSakameDaPecatis As Boolean = True
        Dim bPoPrij As DaNe = DaNe.Ne

        Dim sTipPecat As String = TekParam.ZemiStr("draft_kasaprimi")
        Dim bVoFiscMasina As DaNe = DaNe.Ne

        ' The client-display flag starts as Da and is cleared only when its checkbox is off.
        If Not chPrikKomint.Checked Then
            Predn_KP_DaNe = DaNe.Ne
        End If

        If chPoOrgEd.Checked = True Then
            bPoPrij = DaNe.Da
        End If

        If chPodrPoId.Checked = True Then
            bVoFiscMasina = DaNe.Da
        End If

        ' Works out how many numbers are in the range. From 10 to 14 gives 14 - 10 + 1 = 5, and an
        ' empty "to" gives 1. If "to" is below "from", the result is 0 or less and the per-number
        ' loops print nothing.
        If txtBrNalDo.Text.Trim = "" Then
            Kolku = 1
        Else
            Kolku = Konv.TxtVoInt(txtBrNalDo.Text.Trim) - Konv.TxtVoInt(txtBrNal.Text.Trim) + 1
        End If

        ' For 50 or more numbers the user must confirm, with Ne as the default answer. Below 50
        ' the flag stays True.
        If Kolku >= 50 Then
            bPrasajDaliSakameDaPecatis = Msg.Norrelor("p-brdok", DaNe.Ne)
        End If


        If sKojIzv = "B" Then
            If bKasStavSo4Kluca = "D" AndAlso txtTipBlag.Text.Trim = "" Then
                Msg.Por("VnTipBlag")
                Exit Sub
            End If
            ' Makes one call for the whole report. bPoPrij and bVoFiscMasina come from the two
            ' checkboxes, so at most one of them can be Da.
            IzvFin.BlagIzv(KadeIzv, Me.txtTipNal.Text, vDokNal, _
            Predn_KP_DaNe, Me.txtBrNal.Text, Me.txtOrgEd.Text, bPoPrij, Me.txtKto.Text, Me.txtTipBlag.Text, bVoFiscMasina)

        ElseIf sKojIzv = "KL" Then
            If bPrasajDaliSakameDaPecatis = True Then
                ' Prints each number separately. From 10 to 12 calls PecKLista with 10, 11 and 12.
                For i = 0 To Kolku - 1
                    NovBr = Konv.TxtVoInt(txtBrNal.Text.Trim) + i
                    IzvMater.PecKLista(KadeIzv, NovBr, Konv.ObjVoDec(Me.txtZgol.Text), "")
                Next
            End If
        ElseIf sKojIzv = "PL" Then
            If bPrasajDaliSakameDaPecatis = True Then
                For i = 0 To Kolku - 1
                    NovBr = Konv.TxtVoInt(txtBrNal.Text.Trim) + i
                    ' The special firm passes the number as text to PackingListAPod, and other
                    ' firms use PakListaPDA with the packing place and code.
                    If KojaFirma = "DALNOLIN" Then
                        IzvMater.PackingListAPod(KadeIzv, Me.txtOrgEd.Text, CStr(NovBr), TipObrazec.Faktura, Me.txtTipDok.Text, 1)
                    Else
                        IzvMater.PakListaPDA(KadeIzv, Me.txtOrgEd.Text, NovBr, Me.txtMestoPak.Text, Me.txtSifraPak.Text)
                    End If

                Next
            End If


        ElseIf sKojIzv = "ZB" Then
            ' Makes one summary call, and the unit and group values reach it with at most one
            ' filled, because of the Validated handlers.
            IzvFin.ZbKasovPregl(KadeIzv, Me.txtTipNal.Text, vDokNal, Predn_KP_DaNe, Me.txtBrNal.Text, Me.txtOrgEd.Text, Me.txtGOrgEd.Text, Me.txtKto.Text)

        Else


            If bKasStavSo4Kluca = "D" AndAlso txtTipBlag.Text.Trim = "" Then
                Msg.Por("VnTipBlag")
                Exit Sub
            End If

            ' Always Da. It serves only as the default answer to the fiscal-print question below.
            Dim bPrasajDaliImaFiskal As DaNe
            bPrasajDaliImaFiskal = DaNe.Da
            ' Takes the fiscal path only when the box is ticked, the cash type is "P", and both
            ' type and number are filled. Any other case falls through to ordinary printing.
            If chPecFisc.Checked = True AndAlso txtkasa.Text = "P" AndAlso txtTipNal.Text <> "" AndAlso txtBrNal.Text <> "" Then
                If Msg.Norrelor("pec-fisc", bPrasajDaliImaFiskal) = True Then
                    ' A fiscal receipt is sent only when FiscPrn is anything other than "D".
                    If Zemi.FiscPrn <> "D" Then
                        IzvFiscPrn.FiscSmetkaOdKasa(txtTipNal.Text, txtBrNal.Text, "P", txtTipBlag.Text)
                    End If
                End If
            Else
                ' When the draft setting is neither "C" nor "D", a single call covers the whole
                ' range and takes a copy count of 1 to 3, so 0 or 4 stops with a message. The
                ' other setting prints one number per call with one copy each.
                If sTipPecat <> "C" AndAlso sTipPecat <> "D" Then
                    If Konv.ObjVoInt(txtBrKP.Text) > 3 OrElse Konv.ObjVoInt(txtBrKP.Text) < 1 Then
                        Msg.Por("Vn1i3")
                        Exit Sub
                    End If
                    IzvFin.KasaPrimi(KadeIzv, txtTipNal.Text, txtBrNal.Text, Me.txtBrNalDo.Text, Me.txtkasa.Text, DaNe.Ne, "", Konv.ObjVoInt(txtBrKP.Text), txtTipBlag.Text)
                ElseIf bPrasajDaliSakameDaPecatis = True Then
                    For i = 0 To Kolku - 1
                        NovBrTekst = Convert.ToString(Konv.TxtVoInt(txtBrNal.Text.Trim) + i)
                        IzvFin.KasaPrimi(KadeIzv, txtTipNal.Text, NovBrTekst, NovBrTekst, Me.txtkasa.Text, DaNe.Ne, "", 1, txtTipBlag.Text)
                    Next
                End If
            End If
        End If
    End Sub

    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Private Sub txtBrNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrNal.Validated
        ' Runs only in mode "B" with a positive number. It copies the stored document's date into
        ' the date field and leaves the date unchanged when the load fails.
        If sKojIzv <> "B" OrElse Konv.ObjVoInt(txtBrNal.Text) <= 0 Then Return
        Dim oNal As BazaNalozi
        oNal = New BazaNalozi
        Dim gGreska As Greski

        If oNal.Podigni(txtTipNal.Text, CType(txtBrNal.Text, Integer), PodigniOpcii.Postoecki, gGreska) = False Then Return

        txtDatNal.Value = Konv.ObjVoDate(oNal.Datum_Nal)
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' Filling the unit clears the unit group, and txtGOrgEd_Validated does the reverse, so
        ' only one of the two filters is sent.
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()

        ' "KL" gets its own rate-list menu, and every other mode shares the cash menu.
        If sKojIzv <> "KL" Then

            Return New String() {"", "a-kasa", "a-anal_kasovi", "a-blag_izv", _
            "a-kasa_primi", "h-F8p", "h-F11", "h-F12"}

        Else

            Return New String() {"", "a-kstapki", "a-klistad", "a-klpokart", _
            "a-anal_kamlisti", "h-F8p", "h-F11", "h-F12"}
        End If
    End Function

    Private Sub txtBrNal_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrNal.Enter
        Dim oBrNal As BazaBrNal
        Dim gGreska As Greski
        ' In mode "B", when a type is set and the number is still empty, the number is filled in
        ' from the stored number record for that type.
        If sKojIzv <> "B" OrElse txtTipNal.Text.Trim = "" OrElse txtBrNal.Text.Trim <> "" Then
            Exit Sub
        End If

        oBrNal = New BazaBrNal
        oBrNal.Sifra_Nal = txtTipNal.Text

        If oBrNal.Podigni(True, PodigniOpcii.Postoecki, gGreska) = False Then Exit Sub

        txtBrNal.Text = oBrNal.Broj_nal.ToString
    End Sub

    Private Sub chPoOrgEd_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPoOrgEd.CheckedChanged
        ' Ticking this box unticks chPodrPoId, and chPodrPoId_CheckedChanged does the reverse, so
        ' both can be off but never both on.
        If chPoOrgEd.Checked = True Then
            chPodrPoId.Checked = False
        End If
    End Sub

    Private Sub chPodrPoId_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chPodrPoId.CheckedChanged
        If chPodrPoId.Checked = True Then
            chPoOrgEd.Checked = False
        End If
    End Sub

    Protected Overrides Sub DrugoLoad()
        If sKojIzv <> "KL" AndAlso sKojIzv <> "PL" Then
            ActiveControl = txtTipNal
        ElseIf sKojIzv = "PL" Then
            ActiveControl = txtOrgEd
        Else
            ActiveControl = txtBrNal
        End If

        ' Sets the defaults: cash type "P", client display on, copy count "3" (the largest value
        ' the receipt check accepts), and 10 in txtZgol for "KL".
        txtkasa.Text = "P"
        lblOpisKasa.Text = resTek.GetStrRob("p-primi_isplati")
        chPrikKomint.Checked = True
        chPrikKomint.Text = resTek.GetStrRob("p-prik_komint")

        chPoOrgEd.Text = resTek.GetStrRob("p-po_orged")

        ' In mode "B" the number field is left out of the tab order.
        If sKojIzv = "B" Then txtBrNal.TabStop = False


        txtBrKP.Text = "3"
        chPecFisc.Text = resTek.GetStrRob("p-fisc")

        chPodrPoId.Text = resTek.GetStrRob("podr-po-id")
        ' Called after the captions are set, and gives each control a short fixed name.
        IminjataPostavi()

        txtZgol.Text = CStr(10)

    End Sub

    Private Sub IminjataPostavi()
        chPrikKomint.Name = "cPrikKomint"
        txtTipNal.Name = "tTipNal"
        txtTipDok.Name = "tTipDok"
        txtBrNal.Name = "tBrNal"
        txtBrNalDo.Name = "tBrNalDo"
        txtkasa.Name = "tKasa"
        txtOrgEd.Name = "tOrgEd"
        txtBrKP.Name = "tBrKP"
        txtKto.Name = "tKto"
        txtTipBlag.Name = "tTipBlag"
        chPodrPoId.Name = "cPodrPoId"

    End Sub
End Class
