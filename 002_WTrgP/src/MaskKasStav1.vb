''' <summary>
''' A form that edits a document with a header (Sifra_Nal, Broj_Nal, Datum_Nal) and a grid of items,
''' each holding a Dolzi or a Pobaruva amount. When the bound BazaKasStav1 raises DodeliOdObj, the
''' form copies the header and the object's Stavki into the controls and recomputes the totals. On
''' accept, ProveriStavki reads the grid back into a new Stavki array and hands it to the object.
''' Header fields are written to the object as each one validates. The bPosl* fields carry the last
''' description and date into each new blank row, and bGridAktiven records whether focus is in the
''' header or the grid.
''' </summary>
Public Class MaskKasStav1

    ''' <summary>
    ''' Declared WithEvents so that MojKasStav_DodeliOdObj is attached once the constructor assigns
    ''' this field.
    ''' </summary>
    Private WithEvents MojKasStav As BazaKasStav1

    Private GreskaProv As New ErrorProvider

    ''' <summary>
    ''' Set to True by the grid editors' Enter handler and to False by the header fields' one;
    ''' MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Base document number from NajdiPoslBroj_Dok; ProveriStavki adds each grid row's index to it.
    ''' </summary>
    Private bBroj_Dok As Integer
    ''' <summary>
    ''' Working copy of the items, filled from the object on reload and rebuilt from the grid on
    ''' accept.
    ''' </summary>
    Private Stavki() As KasStav
    ''' <summary>
    ''' Last non-empty descriptions and last item date, used to prefill a new row whose amounts are
    ''' both zero.
    ''' </summary>
    Private bPoslOpis As String = ""
    Private bPoslOpis2 As String = ""
    Private bPoslDat As Date = Date.Today

    Public Sub New(ByVal LokObj As BazaKasStav1, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        InitializeComponent()
        MojKasStav = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim FontNasLst As New Font(TekProm.fontTekNum, 10)
        Dim FontNasObrazec As New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-popis", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        ' DrugoLoad adds another 100 later, so the form grows twice.
        Me.Width = Me.Width + 100

        NovGroup(grboxOsn)

        DodPoleOpis("m-SifNal", 6, lblSifra_Nal, txtSifra_Nal, lblIme_Nal, 30)
        DodPole("m-brnal", 6, lblBroj_Nal, txtBroj_Nal)
        DodPoleDesno("m-datnal", 8, lblDatum_Nal, txtDatum_Nal)

        DodPole("m-dolzi", 9, lblZDolzi, lblDolzi)
        DodPoleDesno("m-pobar", 9, lblZPobar, lblPobar)
        DodPole("p-saldo", 9, lblZSaldo, lblSaldo)
        lblDolzi.Font = FontNasLst
        lblPobar.Font = FontNasLst
        lblSaldo.Font = FontNasLst

        ZavrsiGroup(624)

        txtOpis.Font = FontNasObrazec
        txtDod_Datum.Font = FontNasLst
        txtKto_Anal.Font = FontNasLst
        txtImeAnal.Font = FontNasObrazec
        txtDolzi.Font = FontNasLst
        txtPobaruva.Font = FontNasLst
        txtOpis2.Font = FontNasObrazec
        txtSifra_Oe.Font = FontNasLst
        txtImeOe.Font = FontNasObrazec

        ' Each column binds an editor control and may take an exit callback that returns True to
        ' allow leaving. The column keys ("Dolzi", "Pobaruva", ...) are the names that
        ' ProveriStavki and PrikSumi pass to Pole, so renaming one means changing those lookups.
        lstKasStav = New NasLstEd("lpop", 13, 160, 790, 280, Nothing, True, FontNasLst, FontNasObrazec)
        With lstKasStav
            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("Opis", resTek.GetStrRob("m-brdok"), txtOpis, 137, False, AddressOf txtOpis_Izlez)
            .DodajKolona("Datum", resTek.GetStrRob("datum"), txtDod_Datum, 98, False, AddressOf txtDatDok_Izlez)
            .DodajKolona("Kto_Anal", resTek.GetStrRob("m-kto_anal"), txtKto_Anal, 60, False, Nothing)
            .DodajKolona("ImeAnal", resTek.GetStrRob("Ime"), txtImeAnal, 100, True, Nothing)
            .DodajKolona("Dolzi", resTek.GetStrRob("p-vlez"), txtDolzi, 70, False, AddressOf txtDolzi_Izlez)
            .DodajKolona("Pobaruva", resTek.GetStrRob("p-izlez"), txtPobaruva, 70, False, Nothing)
            .DodajKolona("Opis2", resTek.GetStrRob("m-opis"), txtOpis2, 70, False, AddressOf txtOpis2_Izlez)
            .DodajKolona("Sifra_Oe", resTek.GetStrRob("m-oe"), txtSifra_Oe, 70, False, Nothing)
            .DodajKolona("ImeOe", resTek.GetStrRob("Ime"), txtImeOe, 100, True, Nothing)
            ' With no arguments this adds one empty row.
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed is called on each move to a new row.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            DodajHandleri()
            .Pocni()
        End With

        ' The date editor's inner DatumBox is added alongside it, because the exit callback and
        ' the new-row prefill read and set its Value directly.
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstKasStav, txtOpis, txtDod_Datum, txtDod_Datum.DatumBox, txtKto_Anal, txtImeAnal, txtDolzi, txtPobaruva, txtOpis2, txtSifra_Oe, txtImeOe})
        lstKasStav.MozeBrisenjeRed = True

        txtSifra_Nal.DelOdKluc = True
        txtBroj_Nal.DelOdKluc = True
        txtDatum_Nal.DelOdKluc = True

    End Sub

    ''' <summary>
    ''' Splits the editors into two groups so bGridAktiven always reflects the group that last took
    ''' focus.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtDatum_Nal.Enter, AddressOf Pole_Enter
        AddHandler txtBroj_Nal.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_Nal.Enter, AddressOf Pole_Enter

        AddHandler txtOpis.Enter, AddressOf Pole_Enter1
        AddHandler txtDod_Datum.Enter, AddressOf Pole_Enter1
        AddHandler txtKto_Anal.Enter, AddressOf Pole_Enter1
        AddHandler txtImeAnal.Enter, AddressOf Pole_Enter1
        AddHandler txtDolzi.Enter, AddressOf Pole_Enter1
        AddHandler txtPobaruva.Enter, AddressOf Pole_Enter1
        AddHandler txtOpis2.Enter, AddressOf Pole_Enter1
        AddHandler txtSifra_Oe.Enter, AddressOf Pole_Enter1
        AddHandler txtImeOe.Enter, AddressOf Pole_Enter1

    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Calls ForsCepnat on the object and always allows the move.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojKasStav.ForsCepnat()
        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Returns False only while a grid editor last had focus.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_Nal
        Me.Width = Me.Width + 100
    End Sub

    Protected Overrides Sub OdPocetok()
        ' Resets the object, then reloads the form directly instead of waiting for the event.
        MojKasStav.Odnovo()
        MojKasStav_DodeliOdObj()
        If txtSifra_Nal.Visible And txtSifra_Nal.Enabled Then Me.ActiveControl = txtSifra_Nal
    End Sub

    Private Sub MojKasStav_DodeliOdObj() Handles MojKasStav.DodeliOdObj
        Dim i As Integer
        Dim LBr As Integer
        Dim ImeOe As String
        Dim LokOrgEd As BazaOrgEd
        Dim Opisi() As String

        Dim SumaDolzi As Decimal = 0
        Dim SumaPobar As Decimal = 0
        ImeOe = ""
        bPoslOpis = ""
        bPoslOpis2 = ""
        ' Read before the header is reloaded below, so when there are no items it keeps the date
        ' shown before this call.
        bPoslDat = txtDatum_Nal.Value
        lblDolzi.Text = ""
        lblPobar.Text = ""
        lblSaldo.Text = ""

        With MojKasStav
            txtSifra_Nal.Text = Konv.ObjVoStr(.Sifra_Nal).Trim
            txtBroj_Nal.Text = Konv.ObjVoStr(.Broj_Nal).Trim
            ' A zero number is shown as empty so that txtBroj_Nal_Enter will propose the next
            ' number.
            If txtBroj_Nal.Text = "0" Then txtBroj_Nal.Text = ""
            txtDatum_Nal.Value = .Datum_Nal
        End With

        ' ReDim to -1 yields an empty array, so with no items the loop below runs zero times and
        ' only the trailing blank row is added.
        LBr = -1
        ReDim Stavki(LBr)
        With MojKasStav
            If Not .Stavki Is Nothing Then
                LBr = UBound(.Stavki)
                ReDim Stavki(LBr)
                Array.Copy(.Stavki, Stavki, LBr + 1)
            End If
        End With

        LokOrgEd = New BazaOrgEd
        lstKasStav.PocniCrtanje()
        lstKasStav.BrisiLista()

        For i = 0 To LBr
            ImeOe = ""
            If Stavki(i).Sifra_Oe <> "" Then
                ' An empty code or a failed lookup leaves the unit's name blank for that row.
                If LokOrgEd.Podigni(Stavki(i).Sifra_Oe, PodigniOpcii.PoSifra) Then
                    ImeOe = LokOrgEd.ImeOE
                End If
            End If

            ' After the loop these hold the last non-empty descriptions in list order. The date,
            ' however, comes from the last item even when it is empty.
            If Stavki(i).Opis <> "" Then bPoslOpis = Stavki(i).Opis
            If Stavki(i).Opis2 <> "" Then bPoslOpis2 = Stavki(i).Opis2
            bPoslDat = Stavki(i).Dod_Datum

            SumaDolzi = SumaDolzi + Stavki(i).Dolzi
            SumaPobar = SumaPobar + Stavki(i).Pobaruva
            ' The order of the values must match the DodajKolona order in NacrtajEkran.
            Opisi = {Stavki(i).Opis.ToString(), Stavki(i).Dod_Datum.ToString(), _
            Stavki(i).Kto_Anal.ToString(), Stavki(i).ImeAnal, _
            Stavki(i).Dolzi.ToString(), Stavki(i).Pobaruva.ToString(), _
            Stavki(i).Opis2, Stavki(i).Sifra_Oe, ImeOe}
            lstKasStav.DodajRedica(Opisi)
        Next

        ' A trailing empty row is left for new entry.
        lstKasStav.DodajRedica()
        lstKasStav.ZavrsiCrtanjeBezFokus()
        lstKasStav.PocniBezFokus()

        ' For example, Dolzi 100 and 50 with Pobaruva 30 show 150, 30 and a saldo of 120.
        lblDolzi.Text = SumaDolzi.ToString
        lblPobar.Text = SumaPobar.ToString
        lblSaldo.Text = (SumaDolzi - SumaPobar).ToString
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function
    ''' <summary>
    ''' Grid rows are 1-based in Pole. A row with both amounts zero is skipped, and a row with both
    ''' amounts non-zero rejects the save. If the grid has no rows, the object's Stavki is left
    ''' unchanged. If every row is skipped, k stays -1 and the object gets an empty array.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim BrRed As Integer
        Dim BrRedici As Integer
        BrRedici = lstKasStav.BrojNaRedici
        GreskaProv.SetError(lstKasStav, "")
        oForm.staPrv.Panels(0).Text = ""

        ReDim Stavki(-1)

        If BrRedici > 0 Then

            ' One slot larger than needed; the ReDim Preserve below trims the array to the k+1
            ' rows actually kept.
            ReDim Stavki(BrRedici)
            Dim k As Integer = -1
            bBroj_Dok = MojKasStav.NajdiPoslBroj_Dok(cn)

            For BrRed = 0 To BrRedici - 1
                If Konv.ObjVoDec(lstKasStav.Pole("Dolzi", BrRed + 1).Trim) = 0 AndAlso Konv.ObjVoDec(lstKasStav.Pole("Pobaruva", BrRed + 1).Trim) = 0 Then Continue For
                ' The method returns before the object's Stavki is assigned, so the object keeps
                ' its previous items.
                If Konv.ObjVoDec(lstKasStav.Pole("Dolzi", BrRed + 1).Trim) <> 0 AndAlso Konv.ObjVoDec(lstKasStav.Pole("Pobaruva", BrRed + 1).Trim) <> 0 Then MsgBox("Vo stavka broj: " & BrRed + 1 & " - Popolneti se dvete polinja , Vlez i Izlez") : Return False
                k = k + 1
                Stavki(k).Opis = Konv.ObjVoStr(lstKasStav.Pole("Opis", BrRed + 1).Trim)
                Stavki(k).Dod_Datum = Konv.ObjVoDate(lstKasStav.Pole("Datum", BrRed + 1).Trim)
                Stavki(k).Kto_Anal = lstKasStav.Pole("Kto_Anal", BrRed + 1).Trim
                Stavki(k).ImeAnal = lstKasStav.Pole("ImeAnal", BrRed + 1).Trim
                Stavki(k).Dolzi = Konv.ObjVoDec(lstKasStav.Pole("Dolzi", BrRed + 1).Trim)
                Stavki(k).Pobaruva = Konv.ObjVoDec(lstKasStav.Pole("Pobaruva", BrRed + 1).Trim)
                Stavki(k).Opis2 = lstKasStav.Pole("Opis2", BrRed + 1).Trim
                Stavki(k).Sifra_Oe = lstKasStav.Pole("Sifra_Oe", BrRed + 1)

                ' Uses the grid row index, not k, so skipped rows leave gaps. With a base of 10
                ' where row 1 is all zero, rows 0 and 2 get 10 and 12.
                Stavki(k).Broj_Dok = bBroj_Dok + BrRed
                ' Both amounts being non-zero was rejected above, so exactly one of these two
                ' assignments applies.
                If Konv.ObjVoDec(lstKasStav.Pole("Dolzi", BrRed + 1).Trim) <> 0 Then Stavki(k).P_I = "P"
                If Konv.ObjVoDec(lstKasStav.Pole("Pobaruva", BrRed + 1).Trim) <> 0 Then Stavki(k).P_I = "I"
            Next

            ReDim Preserve Stavki(k)
            MojKasStav.Stavki = Stavki

        End If

        Return True
    End Function

    Protected Overrides Function DefMeniLevo() As String()
        Dim DefMeni() As String = {"a-nalogotv", "a-zatvnal", "", "a-blag_izv", "a-anal_kasovi", "a-kasa_primi", "a-zb_kaspregl", "h-F5_PT"}
        Return DefMeni
    End Function
    ''' <summary>
    ''' The three Validated handlers push header edits into the object, one field at a time.
    ''' </summary>
    Private Sub txtDatum_Nal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Nal.Validated
        With MojKasStav
            .Datum_Nal = txtDatum_Nal.Value
        End With
    End Sub
    Private Sub txtBroj_Nal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_Nal.Validated
        With MojKasStav
            .Broj_Nal = Konv.ObjVoInt(txtBroj_Nal.Text.Trim)
        End With
        ' Re-queried after the number changes; ProveriStavki queries it again on accept anyway.
        bBroj_Dok = MojKasStav.NajdiPoslBroj_Dok(cn)
    End Sub
    Private Sub txtSifra_Nal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Nal.Validated
        With MojKasStav
            .Sifra_Nal = txtSifra_Nal.Text.Trim
        End With
    End Sub
    ''' <summary>
    ''' A non-zero Dolzi takes Pobaruva out of the tab order, steering entry toward one amount per
    ''' row.
    ''' </summary>
    Private Function txtDolzi_Izlez() As Boolean
        Dim Dolzi As Decimal

        Dolzi = Konv.ObjVoDec(txtDolzi.Text.Trim)
        If Dolzi <> 0 Then
            txtPobaruva.TabStop = False
        Else
            txtPobaruva.TabStop = True
        End If

        Return True
    End Function
    Private Function txtOpis_Izlez() As Boolean
        bPoslOpis = txtOpis.Text
        Return True
    End Function
    Private Function txtOpis2_Izlez() As Boolean
        bPoslOpis2 = txtOpis2.Text
        Return True
    End Function
    Private Function txtDatDok_Izlez() As Boolean
        bPoslDat = txtDod_Datum.DatumBox.Value
        Return True
    End Function
    Private Sub txtBroj_Nal_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroj_Nal.Enter
        Dim LokSifraNal As String
        Dim LokBroj_nal As String
        ' Proposes a number only when the field is empty. When DaliPredlNarNal returns "N" and the
        ' next number exceeds 1, the proposal is stepped back by one, so "8" becomes "7".
        If txtBroj_Nal.Text = "" Then
            LokSifraNal = txtSifra_Nal.Text
            LokBroj_nal = BazaNalozi.SledenBrojOdNalozi(LokSifraNal, cn)
            If BazaTipNal.DaliPredlNarNal(LokSifraNal) = "N" AndAlso Konv.TxtVoInt(LokBroj_nal) > 1 Then
                LokBroj_nal = (Konv.TxtVoInt(LokBroj_nal) - 1).ToString
            End If
            txtBroj_Nal.Text = LokBroj_nal
        End If
    End Sub

    Private Sub lstKasStav_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstKasStav.VoNovaRedica
        Dim Pom As Decimal
        ' Only a row whose amounts sum to zero is prefilled with the carried date and
        ' descriptions, so rows that already have values are not overwritten.
        Pom = Konv.TxtVoDec(txtDolzi.Text) + Konv.TxtVoDec(txtPobaruva.Text)
        If Pom = 0 Then
            txtDod_Datum.DatumBox.Value = bPoslDat
            txtOpis.Text = bPoslOpis
            txtOpis2.Text = bPoslOpis2
        End If
        PrikSumi()
    End Sub
    ''' <summary>
    ''' Recomputes the totals from the grid text, not from Stavki, so unsaved edits are included.
    ''' </summary>
    Private Sub PrikSumi()
        Dim SumaDolzi As Decimal
        Dim SumaPobar As Decimal
        Dim BrojRedici As Integer
        Dim Tekoven As Integer

        BrojRedici = lstKasStav.BrojNaRedici
        SumaDolzi = 0
        SumaPobar = 0

        For Tekoven = 1 To BrojRedici
            SumaDolzi = SumaDolzi + Konv.TxtVoDec(lstKasStav.Pole("Dolzi", Tekoven))
            SumaPobar = SumaPobar + Konv.TxtVoDec(lstKasStav.Pole("Pobaruva", Tekoven))
        Next

        lblDolzi.Text = SumaDolzi.ToString
        lblPobar.Text = SumaPobar.ToString
        lblSaldo.Text = (SumaDolzi - SumaPobar).ToString

    End Sub

    ''' <summary>
    ''' Asks for a number of copies, with 1 as the default, and calls BlagIzv that many times with
    ''' the current header values. If the prompt is not confirmed, nothing is printed.
    ''' </summary>
    Protected Overrides Sub PecatiTekObjekt()
        Dim I As Integer
        Dim VKol As Integer = 1
        Dim OK As Boolean

        OK = Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", VKol)
        If OK Then
            For I = 1 To VKol
                IzvFin.BlagIzv("P", txtSifra_Nal.Text, Konv.ObjVoStr(txtDatum_Nal.Value), DaNe.Ne, txtBroj_Nal.Text, "", DaNe.Ne, "", "", DaNe.Ne)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Bound to the form's own KeyDown, not the grid's, so F5 is handled wherever the event reaches
    ''' the form.
    ''' </summary>
    Private Sub lstKasStav_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F5 Then
            PrometPoTarifi()
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Runs PromTar for the current row's Sifra_Oe, using its date as both the start and the end of
    ''' the range.
    ''' </summary>
    Private Sub PrometPoTarifi()
        Dim OrgEd As String
        Dim LokDat As Date
        OrgEd = txtSifra_Oe.Text.Trim
        LokDat = Konv.ObjVoDate(txtDod_Datum.DatumBox.Value)
        IzvMater.PromTar("E", VlezIzlez.Izlez, Konv.ObjVoStr(LokDat), Konv.ObjVoStr(LokDat), _
            "", "", "", DaNe.Da, DaNe.Da, DaNe.Da, DaNe.Da, DaNe.Ne, OrgEd, _
            "", "", Podreduvanje.PoDatum, DaNe.Ne)
    End Sub
End Class
