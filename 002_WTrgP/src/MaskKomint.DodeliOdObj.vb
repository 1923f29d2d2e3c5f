' MaskKomint is a form that shows one MoiKomintenti record, lays out its controls, and checks the
' record before it is saved or deleted. OdPocetok resets the object and then calls
' MoiKomintenti_DodeliOdObj, which also handles the object's DodeliOdObj event. That method copies
' every field into the controls, rebuilds the bank grid, and sets the shared flags
' PonistiPriPotvrda, OdmaPrenos and Turni. DrugoProveriAkc later reads those flags, writes the
' grid rows back to KBankiSite, and runs the duplicate checks. It calls ProbajPratiWebKom only
' when OdmaPrenos and Turni are both "D". bGridAktiven is set by the bank-field Enter handlers and
' controls whether preview navigation is allowed.
Partial Public Class MaskKomint
    Inherits MaskOpst

    ''' <summary>
    ''' Makes the form 30 pixels wider to fit cmdKomStrana. The button stays hidden in the OTKUP
    ''' special mask or when DM5 is "D".
    ''' </summary>
    Public Overrides Sub NacrtajDrugi()
        Me.Width += 30

        Me.Controls.Add(cmdKomStrana)
        SledenButtonOdnadvor("p-komint_strana", cmdKomStrana, PatekaExe & "89.ico")
        ' Collapses the separator in the caption, so a caption such as "A / B" becomes "A B".
        cmdKomStrana.Text = Replace(cmdKomStrana.Text, " / ", " ")
        cmdKomStrana.TextAlign = ContentAlignment.MiddleLeft


        If TekParam.PosebniMaski = PosebniMaskiMozni.OTKUP OrElse TekParam.DM5 = "D" Then
            cmdKomStrana.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Hooks Pole_Enter1 to the four bank-entry boxes, so focus entering any of them sets
    ''' bGridAktiven and MozePreviewNavig starts refusing navigation.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifBan.Enter, AddressOf Pole_Enter1
        AddHandler txtSmetka.Enter, AddressOf Pole_Enter1
        AddHandler txtImeKor.Enter, AddressOf Pole_Enter1
        AddHandler txtIBAN.Enter, AddressOf Pole_Enter1
    End Sub

    ''' <summary>
    ''' Sets bGridAktiven back to False, which makes MozePreviewNavig return True again.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Preview navigation is allowed only while bGridAktiven is False. Once focus has entered one
    ''' of the bank boxes, this returns False until something clears the flag.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True

    End Function

    ''' <summary>
    ''' Runs the layout and font adjustments on load. All shifts are relative, so each one assumes
    ''' the designer positions and runs once per form.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Dim s As String
        ' VnesiMatVoCen becomes "D" when the parameter contains "K" anywhere, for example "AK". In
        ' every other case it keeps its value.
        s = TekParam.ZemiStr("VnesiMatVoCen")
        If s.IndexOf("K") >= 0 Then _
            VnesiMatVoCen = "D"


        ' In the Telnevex special mask, the lstKomintPat list is enlarged and filled before the
        ' record is shown, so CekirajOdLista has items to tick.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
            lstKomintPat.Height = 130
            lstKomintPat.Width += 100

            lstKomintPat.PopolniLista("Patnici", "5")

        End If
        DefKontrola()

        txtLimitDolzi.PostaviFormat(0, 0, 999999999)

        txtEMail.Font = New Font(TekProm.fontTekNum, 9)
        txtWeb.Font = New Font(TekProm.fontTekNum, 9)

        lblMesto.Width -= 30
        lblZiro.Width -= 60
        lblZiro.Left += 25
        lblZiro2.Width -= 60
        lblZiro2.Left += 25

        txtMesto.Left -= 32
        txtZiro.Left -= 42
        txtZiro2.Left -= 42

        ' When DM5 is "D", txtTel first takes txtZiro's width, and the three boxes after it copy
        ' txtTel's width. This order means all four end up the width of txtZiro.
        If TekParam.DM5 = "D" Then
            txtTel.Left -= 42
            txtTel.Width = txtZiro.Width
            lblMatBr.Left += 25
            lblMatBr.AutoSize = True

            txtMatBr.Left -= 42
            txtMatBr.Width = txtTel.Width
            lblTel.Left += 25
            lblTel.AutoSize = True

            txtFax.Left -= 42
            txtFax.Width = txtTel.Width
            lblFax.Left += 25
            lblFax.AutoSize = True

            txtWeb.Left -= 42
            txtWeb.Width = txtTel.Width
            lblWeb.Left += 25
            lblWeb.AutoSize = True


        Else
            txtTel1.Left += 40
            lblWeb.Left += 15
            lblWeb.Width -= 50
            txtWeb.Left -= 42
        End If

        ' bDetaliKup chooses which pair is shifted: "D" moves the txtLK/lblLK pair, and any other
        ' value moves the txtSopstvenik/lblSopstv pair.
        If bDetaliKup = "D" Then
            txtLK.Left -= 32
            lblLK.Width -= 32
        Else
            txtSopstvenik.Left -= 32
            lblSopstv.Width -= 32
        End If

        lblImeGrad.AutoSize = False
        lblImePatnici.AutoSize = False
        If KojaFirma = "ELBELIA" Then
            lblImeReg.AutoSize = False
            lblImeKDr4.AutoSize = False
        End If

        txtAltIme.Font = New Font("Russian New Roman", 10)
        txtAltAdresa.Font = New Font("Russian New Roman", 10)

        ' Gives txtBrPoseti a default of "1" unless RokPlakGot is "D". Loading a record overwrites
        ' it with .BrPoseti.
        If RokPlakGot <> "D" Then txtBrPoseti.Text = "1"

        lblGarancija.Width -= 32
        txtGarancija.Left -= 32
        txtGarancija.Width -= 120

        If TekParam.RegBrKomKS = "D" Then
            lblSopstvMat.Width -= 32
            txtSopstvMat.Left -= 32

            ' Unless kom_banki_sifr is "D", the Ziro pair is aligned with the SopstvMat pair.
            ' Because the SopstvMat pair was shifted 32 pixels just above, the Ziro pair ends up
            ' at that new position.
            If TekParam.ZemiStr("kom_banki_sifr") <> "D" Then
                txtZiro.Left = txtSopstvMat.Left
                lblZiro.Left = lblSopstvMat.Left
            End If
        End If

        If TekParam.P_KirLatImeKup = "L" Then _
            txtIme.Font = New Font(TekProm.fontTekNum, txtIme.Font.Size)

        SrediDesnoMeniSlika()

        ' Places lblDodPriv_LiceDolu directly under lblDodPriv_Lice with a 2-pixel gap. For
        ' example, if Lice has Top 100 and Height 10, its Bottom is 110 and Dolu's Top becomes
        ' 112.
        lblDodPriv_LiceDolu.Left = lblDodPriv_Lice.Left
        lblDodPriv_Lice.Height = 10
        lblDodPriv_LiceDolu.Height = lblDodPriv_Lice.Height

        lblDodPriv_LiceDolu.Top = lblDodPriv_Lice.Bottom + 2

        lblIspZemja.Left += 15
        lblIspZemja.Width -= 10
        txtEMail2.Font = New Font(TekProm.fontTekNum, 9)
        txtEMail3.Font = New Font(TekProm.fontTekNum, 9)
    End Sub

    ''' <summary>
    ''' The form height is a fixed 600 plus bDodajVisMaskKom. For example, an extra value of 40
    ''' gives 640.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 600 + bDodajVisMaskKom
    End Function

    ''' <summary>
    ''' The object is reset and the transfer flags are cleared before the controls are refilled, so
    ''' a previous record's permission flags do not carry over to the empty one. The tab and focus
    ''' are reset only while the code box is editable.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MoiKomintenti.Odnovo()
        OdmaPrenos = "" : Turni = "" : PonistiPriPotvrda = False
        pboxSlika.Image = Nothing : BrisiLabeli()

        MoiKomintenti_DodeliOdObj()

        If txtSifra.Enabled Then
            MojTabCel.SelectedTab = MojTabOsnPod
            DefKontrola()
        End If
    End Sub

    ''' <summary>
    ''' Chooses the starting focus. When TekRegSys is "D", txtTekReg always wins. Otherwise txtSifra
    ''' gets focus only if it is visible and enabled; if not, the focus is left as it is.
    ''' </summary>
    Private Sub DefKontrola()
        If TekParam.TekRegSys = "D" Then
            Me.ActiveControl = txtTekReg
            Exit Sub
        End If

        If txtSifra.Visible AndAlso txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    ''' <summary>
    ''' Copies MoiKomintenti into the controls and then decides, from the record's state, whether
    ''' saving is allowed and whether a web transfer follows. It runs both as the event handler and
    ''' as a direct call from OdPocetok.
    ''' </summary>
    Private Sub MoiKomintenti_DodeliOdObj() _
                                    Handles MoiKomintenti.DodeliOdObj


        With MoiKomintenti
            txtSifra.Text = .Sifra_Kup : txtIme.Text = .ImeKup : txtIme2.Text = .ImeKup2
            txtAltIme.Text = .AltImeKup
            txtAdresa.Text = .Adresa : txtAdresa2.Text = .Adresa2 : txtAltAdresa.Text = .AltAdresa

            txtPosta.Text = .Posta : txtMesto.Text = .SMesto : txtZemja.Text = .Zemja
            txtIspZemja.Text = .IspZemja
            txtTel.Text = .Telefon : txtTel1.Text = .Telefon1 : txtFax.Text = .Fax
            txtEMail.Text = .EMail : txtWeb.Text = .Web
            txtZiro.Text = .Ziro : txtBanka.Text = .Banka : txtZiro2.Text = .Ziro2
            txtBanka2.Text = .Banka2 : txtDanocen.Text = .Danocen
            txtPatnici.Text = .Sifra_pat : txtPatnici2.Text = .Sifra_pat2
            txtUces.Text = .UcesKom : txtKasa.Text = .Kasa : txtRok.Text = Konv.ObjVoStr(.Rok_Dosp)
            txtSopstvenik.Text = .Sopstvenik : txtLK.Text = .LK : txtSopstvMat.Text = .Sopst_Mat
            txtKojaSmetka.Text = .KojaSmetka : txtKojaCena.Text = .KojaCenaKom
            txtBrPoseti.Text = Konv.ObjVoStr(.BrPoseti) : txtDirDistr.Text = .DirDistr : txtKontakt.Text = .Kontakt

            txtZemaOd.Text = .ZemaOd : txtZabel.Text = .Zabeleska : txtAktiven.Text = .Aktiven
            txtBrProdM.Text = Konv.ObjVoStr(.BrProdM)
            txtAktBrProdM.Text = Konv.ObjVoStr(.BrAktProdM)
            txtDogovorBroj.Text = Konv.ObjVoStr(.DogovorBroj) : txtMatBr.Text = .MatBr
            txtBrIzjava.Text = Konv.ObjVoStr(.BrIzjava) : txtM2.Text = .M2.ToString : txtPriv_Lice.Text = .Priv_Lice
            txtAneks1.Text = Konv.ObjVoStr(.Aneks1) : txtAneks2.Text = Konv.ObjVoStr(.Aneks2)
            txtGodRabat.Text = Konv.ObjVoStr(.God_Rabat)
            txtSpecRabat.Text = Konv.ObjVoStr(.Spec_Rabat)
            txtMozeIsporaka.Text = Konv.ObjVoStr(.MozeIsporaka)
            txtGarancija.Text = Konv.ObjVoStr(.Garancija)
            txtSopstvAdr.Text = .Sopst_Adr : txtSopstvMesto.Text = .Sopst_Mesto

            txtLimitDolzi.Text = Konv.ObjVoStr(.LimitDolzi) : txtPrioritet.Text = Konv.ObjVoStr(.Prioritet)
            txtRok_Dobav.Text = Konv.ObjVoStr(.Rok_Dobav) : txtSkrOznaka.Text = Konv.ObjVoStr(.SkrOznaka)
            ' The checkbox is ticked only for the exact value "D"; any other value, including
            ' blank, clears it.
            If .ForsUces = "D" Then
                chkForsRabat.Checked = True
            Else
                chkForsRabat.Checked = False
            End If
            txtMemoKup.Text = .MemoKup


            lstKanalProd.NajdiPrikazi(.Sifra_Tip, .ImeTip)
            lstTipKup.NajdiPrikazi(.TipKup, .Ime_GTipKup)

            lstSifVPJ.NajdiPrikazi(.Sifra_VPJ, .Ime_VPJ)

            '* KDrugoI 1..7
            lstKDrugo1.NajdiPrikazi(.KDrugo1, .Ime_KDrugo1)
            lstKDrugo2.NajdiPrikazi(.KDrugo2, .Ime_KDrugo2)
            lstKDrugo3.NajdiPrikazi(.KDrugo3, .Ime_KDrugo3)
            lstKDrugo4.NajdiPrikazi(.KDrugo4, .Ime_KDrugo4)
            lstKDrugo5.NajdiPrikazi(.KDrugo5, .Ime_KDrugo5)
            lstKDrugo6.NajdiPrikazi(.KDrugo6, .Ime_KDrugo6)
            lstKDrugo7.NajdiPrikazi(.KDrugo7, .Ime_KDrugo7)


            lstNivo.NajdiPrikazi(.Sifra_Nivo, .Ime_Nivo)
            lstKDrugo11.NajdiPrikazi(.KDrugo11, .Ime_KDrugo11)
            lstKDrugo12.NajdiPrikazi(.KDrugo12, .Ime_KDrugo12)

            ' When TekRegSys is "D" and the object is new, Sifra_Reg comes from the first two
            ' characters of the trimmed code, so "AB123" gives "AB". A code shorter than two
            ' characters leaves Sifra_Reg unchanged.
            If TekParam.TekRegSys = "D" Then
                If .SostObj = SostDataObj.DefiniranNov Then
                    If txtSifra.Text.Trim.Length >= 2 Then .Sifra_Reg = txtSifra.Text.Trim.Substring(0, 2)
                ElseIf .SostObj = SostDataObj.DefiniranOdBaza Then
                    ' When the code has at least two characters, the current-region box is refilled
                    ' from the code when it is empty or the code does not start with it.
                    If txtSifra.Text.Length >= 2 AndAlso (txtTekReg.Text.Trim = "" _
                                OrElse ((txtTekReg.Text.Trim <> "") AndAlso (Not txtSifra.Text.StartsWith(txtTekReg.Text.Trim)))) Then

                        ' The two characters are taken before trimming, so a code " A12" fills the
                        ' box with "A".
                        txtTekReg.Text = txtSifra.Text.Substring(0, 2).Trim
                        lblImeTekReg.Text = BazaGRegion.ImeDaj(txtTekReg.Text)
                    End If
                End If
                ' When TekRegSys is "D", the region list is disabled whatever the object's state.
                lstRegion.Enabled = False
            End If
            ' Displayed after the block above so that a region derived from a new object's code is
            ' the one shown.
            lstRegion.NajdiPrikazi(.Sifra_Reg, .Ime_Region)
            lstGrad.NajdiPrikazi(.Sifra_grad, .Ime_Grad)

            lstKomintPat.CekirajOdLista(.KomintPat)

            txtIspMesto.Text = .IspMesto
            txtEMail2.Text = .EMail2 : txtEMail3.Text = .EMail3

            txtPatMan.Text = .Sifra_Kom_Man : lblImePatMan.Text = BazaPatnici.ImeDaj(txtPatMan.Text)
            txtPatRef.Text = .Sifra_Kom_Ref : lblImePatRef.Text = BazaPatnici.ImeDaj(txtPatRef.Text)

            txtTipCenaDatum.Text = .TipCenaDatum
            txtKupSabl.Text = .Sifra_Kup_Sablon : lblImeKupSabl.Text = UnvKomObj.KomDajIme(txtKupSabl.Text)
            txtDatKomPoc.Value = .Datum_Kom_Poc
            txtDatKomKr.Value = .Datum_Kom_Kr
            txtGLN.Text = .GLN

            txtPriemPoNar.Text = .PriemPoNar

            ' Rebuilds the bank grid from KBankiSite. DrugoProveriAkc reads that grid back when
            ' the record is saved.
            Call DodeliBankiStavki()

            PodigniSlika()

            ' For any defined record, SrvKonfObj decides whether this code may be edited here. A
            ' refusal sets PonistiPriPotvrda, which makes DrugoProveriAkc block saving. A success
            ' copies OdmaPrenos and Turni, which decide the web transfer. For an undefined record
            ' the three flags are left as they were.
            If MoiKomintenti.SostObj <> SostDataObj.Nedefiniran Then
                Dim ObjMat As SrvKonfObj.NasKonfMaticObj

                If Not SrvKonfObj.MozeVoOvojObjVidiMatic("KOMINT", txtSifra.Text.Trim, "S", ObjMat) Then

                    Msg.Kazi("nedozv-ovoj-obj", PrefixDaKod & "ne-moze-vns-izm")

                    PonistiPriPotvrda = True
                Else
                    OdmaPrenos = ObjMat.OdmaPrenos

                    Turni = ObjMat.Turni

                    PonistiPriPotvrda = False
                End If
            End If

            ' The cmdGrKup button is shown only for a record that was loaded from the database.
            If MoiKomintenti.SostObj = SostDataObj.DefiniranOdBaza Then
                cmdGrKup.Visible = True
            Else
                cmdGrKup.Visible = False
            End If

            txtTolerDenaDosp.Text = Konv.ObjVoStr(.TolerDenaDosp)
            txtKtoAnal.Text = MoiKomintenti.Kto_Anal
        End With


    End Sub

    ''' <summary>
    ''' Fills the grid with one row per KBankiSite element, in the column order code, bank name,
    ''' account, user and IBAN. A Nothing array gives MaxB -1, so the loop is skipped. One empty row
    ''' is always appended after the rows, so two banks give three rows.
    ''' </summary>
    Private Sub DodeliBankiStavki()
        Dim MaxB As Integer
        If MoiKomintenti.KBankiSite Is Nothing Then
            MaxB = -1
        Else
            MaxB = UBound(MoiKomintenti.KBankiSite)
        End If

        With lstBanki
            .PocniCrtanje()
            .BrisiLista()
            For r As Integer = 0 To MaxB
                Dim info() As String = New String() _
                                {MoiKomintenti.KBankiSite(r).Sifra_Ban, _
                                 MoiKomintenti.KBankiSite(r).ImeBanka, _
                                 MoiKomintenti.KBankiSite(r).Smetka, _
                                 MoiKomintenti.KBankiSite(r).ImeKor, _
                                 MoiKomintenti.KBankiSite(r).IBAN}

                .DodajRedica(info)

            Next
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With

    End Sub

    ''' <summary>
    ''' Returns False when saving must stop. Order of work: the PonistiPriPotvrda block, rebuilding
    ''' the bank list, the tax-number and registration-number duplicate prompts, the required city,
    ''' the category warnings, and finally the optional web transfer.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        If PonistiPriPotvrda Then

            Msg.Kazi("nedozv-ovoj-obj", PrefixDaKod & "otkazi-go-podatokot")

            Return False
        End If
        Dim ok As Boolean
        ' Grid rows are read with 1-based indexes through Pole(…, r + 1), while MaxB is the
        ' 0-based last index.
        Dim MaxB As Integer = lstBanki.BrojNaRedici - 1

        Dim BrBanki As Integer = -1 : Dim KBan(-1) As BazaKomint.KBankiStr


        ok = True
        If MaxB >= 0 Then
            Dim r As Integer

            For r = 0 To MaxB
                ' Rows with a blank code, such as the trailing empty row, are skipped. RbrBan
                ' numbers only the kept rows, so rows coded, blank, coded get RbrBan 1 and 2.
                If lstBanki.Pole("Sifra", r + 1).Trim <> "" Then

                    BrBanki += 1
                    ReDim Preserve KBan(BrBanki)
                    With KBan(BrBanki)
                        .RbrBan = BrBanki + 1
                        .Sifra_Ban = lstBanki.Pole("Sifra", r + 1).Trim
                        .Smetka = lstBanki.Pole("m-ziro", r + 1).Trim
                        .ImeKor = lstBanki.Pole("p-korisnik", r + 1).Trim
                        .IBAN = lstBanki.Pole("p-iban", r + 1).Trim
                    End With

                End If
            Next

            ' KBankiSite is replaced only when the grid has at least one row. ImaBanka still
            ' follows KBan, so a grid with no coded rows gives "N".
            MoiKomintenti.KBankiSite = KBan
        End If


        If UBound(KBan) > -1 Then
            MoiKomintenti.ImaBanka = "D"
        Else
            MoiKomintenti.ImaBanka = "N"

        End If



        If ok = True Then
            Dim PorBroj As String
            PorBroj = ""
            ' Duplicate check on Danocen, excluding this record's own Sifra_Kup. If it fails,
            ' PorBroj is put ahead of the prompt, the default answer is No, and answering Yes
            ' keeps ok True. The message key differs in the OTKUP mask.
            ok = BazaKomint.ProveriDuplDanocen(MoiKomintenti.Danocen, MoiKomintenti.Sifra_Kup, PorBroj)

            If ok = False Then
                Dim Norrelor As String

                Norrelor = ResNasi.ResNorrelorDaj.GetStrRob("prodolzi")
                If TekParam.PosebniMaski = PosebniMaskiMozni.OTKUP Then
                    If Msg.Norrelor("imakupsomaticen", PorBroj & ".   " & Norrelor, DaNe.Ne, True) Then _
                        ok = True
                Else
                    If Msg.Norrelor("imakupsodanocen", PorBroj & ".   " & Norrelor, DaNe.Ne, True) Then _
                        ok = True
                End If

            End If
        End If

        If ok Then
            ' When KomMoraGrad is "D", a city must be selected. A blank selected code shows the
            ' message and fails the check.
            If KomMoraGrad = "D" AndAlso lstGrad.SelektiranaSifra.Trim = "" Then

                MsgBox(resTek.GetStrRob("p-grad"))
                ok = False
            End If
        End If


        If ok Then
            Dim PorBroj As String
            PorBroj = ""
            ' Same duplicate prompt as above, this time on MatBr. It runs only if every earlier
            ' check passed.
            ok = BazaKomint.ProveriDuplMaticen(MoiKomintenti.MatBr, MoiKomintenti.Sifra_Kup, PorBroj)

            If ok = False Then
                Dim Norrelor As String

                Norrelor = ResNasi.ResNorrelorDaj.GetStrRob("prodolzi")

                If TekParam.PosebniMaski = PosebniMaskiMozni.OTKUP Then
                    If Msg.Norrelor("imakupsolk", PorBroj & ".   " & Norrelor, DaNe.Ne, True) Then _
                        ok = True
                Else
                    If Msg.Norrelor("imakupsomaticen", PorBroj & ".   " & Norrelor, DaNe.Ne, True) Then _
                        ok = True
                End If

            End If
        End If

        ' Each digit 1 to 8 found in ProvImaPodel checks one list; for example, "27" checks
        ' lstKDrugo2 and lstKDrugo7. These checks run even when ok is already False, and they do
        ' not change ok.
        If ProvImaPodel <> "" Then
            For i As Integer = 1 To 8
                If ProvImaPodel.IndexOf(i.ToString) >= 0 Then
                    If i = 1 Then
                        ProvPodelba(lstKDrugo1, AltIm.NajdiOpcImeMaska("meni-kdr1"))
                    ElseIf i = 2 Then
                        ProvPodelba(lstKDrugo2, AltIm.NajdiOpcImeMaska("meni-kdr2"))
                    ElseIf i = 3 Then
                        ProvPodelba(lstKDrugo3, AltIm.NajdiOpcImeMaska("meni-kdr3"))
                    ElseIf i = 4 Then
                        ProvPodelba(lstKDrugo4, AltIm.NajdiOpcImeMaska("podelba4"))
                    ElseIf i = 5 Then
                        ProvPodelba(lstKDrugo5, AltIm.NajdiOpcImeMaska("podelba5"))
                    ElseIf i = 6 Then
                        ProvPodelba(lstKDrugo6, AltIm.NajdiOpcImeMaska("podelba6"))
                    ElseIf i = 7 Then
                        ProvPodelba(lstKDrugo7, AltIm.NajdiOpcImeMaska("podelba7"))
                    ElseIf i = 8 Then
                        ProvPodelba(lstSifVPJ, AltIm.NajdiOpcImeMaska("m-vidprodobj"))
                    End If
                End If
            Next i
        End If
        MoiKomintenti.Prenesen = ""
        ' The web transfer is attempted only when every check passed and both OdmaPrenos and Turni
        ' are "D". Its result then decides the save.
        If ok AndAlso OdmaPrenos = "D" AndAlso Turni = "D" Then _
            ok = ProbajPratiWebKom()

        Return ok

    End Function

    ''' <summary>
    ''' When DM5 is "D", deletion continues only if BrisiObjektiZaKom succeeds for the current code.
    ''' </summary>
    Protected Overrides Function DrugoProveriPredBrisenje() As Boolean

        If TekParam.DM5 = "D" Then
            If Not BazaKObj.BrisiObjektiZaKom(txtSifra.Text) Then Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' ImePodel is shown as literal text after its PrefixNeKod prefix is removed; otherwise it is
    ''' looked up as a resource key. A missing selection only shows a warning and does not stop the
    ''' save.
    ''' </summary>
    Private Sub ProvPodelba(ByVal lstPodel As OpstTugaComboBox, ByVal ImePodel As String)

        If ImePodel.StartsWith(PrefixNeKod) Then
            ImePodel = EkranOpst.OcistiOdPrefix(ImePodel, PrefixNeKod)
        Else
            ImePodel = resTek.GetStrRob(ImePodel)
        End If

        If lstPodel.SelektiranaSifra.Trim = "" Then
            Msg.Por("nevnesen", ImePodel)
        End If

    End Sub

    ''' <summary>
    ''' Sends the record to the web service. It returns False only when the user declines the
    ''' duplicate prompt. A failure to create the service, a refused send, or an exception shows a
    ''' message and returns True, so the save goes on.
    ''' </summary>
    Private Function ProbajPratiWebKom() As Boolean

        Dim ds As New DataSet

        Dim s, CIt_s0 As String

        s = ""
        ' The mode sent to the service is "NOV" for a new object, "POST" for one loaded from the
        ' database, and blank in any other state.
        If MoiKomintenti.SostObj = SostDataObj.DefiniranNov Then
            s = "NOV"
        ElseIf MoiKomintenti.SostObj = SostDataObj.DefiniranOdBaza Then
            s = "POST"
        End If
        FormirajDataSet(ds)
        CIt_s0 = ""
        MoiKomintenti.Prenesen = CIt_s0

        Dim globVcWebSrvKom As WebRefSrv.wTrgSrv
        Try
            globVcWebSrvKom = New WebRefSrv.wTrgSrv
        Catch ex As Exception

            MessageBox.Show(ex.Message)
            Return True

        End Try

        Dim S0, PoraSrv As String
        Dim PrifDur As Boolean = True
        Dim koddd As String = txtSifra.Text
        Try
            ' The first call passes "D". A successful call stores CIt_s0 in Prenesen. A failure
            ' that returns a non-empty S0 asks the user; Yes clears S0 and retries with "N",
            ' storing CIt_s0 only if the retry succeeds. A failure with an empty S0 shows PoraSrv.
            If Not globVcWebSrvKom.ProveriKup(koddd, ds, s, PoraSrv, S0, "D", CIt_s0) Then
                If S0 <> "" Then
                    Dim Norrelor As String


                    Norrelor = ResNasi.ResNorrelorDaj.GetStrRob("prodolzi")

                    If Msg.Norrelor("imakupsomaticen", S0 & ".   " & Norrelor, DaNe.Ne, True) Then

                        S0 = ""
                        If Not globVcWebSrvKom.ProveriKup(koddd, ds, s, PoraSrv, S0, "N", CIt_s0) Then
                            MessageBox.Show("NE MOZE DA SE VNESE KOM. VO DRUGIOT OBJ. " & vbCrLf & PoraSrv)
                        Else
                            MoiKomintenti.Prenesen = CIt_s0
                        End If
                    Else
                        ' Answering No is the only path that makes this method return False and
                        ' cancels the save.
                        PrifDur = False
                    End If

                Else
                    MessageBox.Show("NE MOZE DA SE VNESE KOM. VO DRUGIOT OBJ. " & vbCrLf & PoraSrv)
                End If

            Else
                MoiKomintenti.Prenesen = CIt_s0

            End If
        Catch ex As Exception

            MessageBox.Show(ex.Message)
            Return True

        End Try

        Return PrifDur

    End Function

End Class
