' A data-entry form for per-article price lines tied to a header of three codes: organisation
' group, contract type and loyalty duration. Those codes are held in the BazaCenImp object
' MojCenImp. Each header combo writes its selected code into MojCenImp when validated, and the
' DodeliOdObj event from MojCenImp refills the grid from StavkiCeni. On accept, ProveriStavki
' rejects duplicate articles and copies the non-blank grid rows back into StavkiCeni. The grid
' lstStavki is created only in NacrtajEkran, which every grid handler here relies on, and the
' Enter handlers, F6 and MozePreviewNavig share the bGridAktiven flag.
Partial Public Class MaskCenImp

    Private WithEvents MojCenImp As BazaCenImp
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Row number of a duplicate article that the user chose to go to in txtArt_Izlez; it is reset
    ''' to 0 each time the grid moves to a new row.
    ''' </summary>
    Private bImaDaOdisNaLin As Integer = 0
    Private CenKomRabat As String = TekParam.ZemiStr("cen_kom_rabat")
    Private CenKomPosUsl As String = TekParam.ZemiStr("cen_kom_posusl")
    Private GreskaProv As New ErrorProvider

    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents lstGOrgEd As New OpstTugaComboBox("GrOrg", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblSifra_VidDog As New Label
    Private lblIme_VidDog As New Label
    Private WithEvents lstVidDog As New OpstTugaComboBox("VidDog", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblSifra_Vernost As New Label
    Private lblIme_Vernost As New Label
    Private WithEvents lstVernost As New OpstTugaComboBox("VernTraenje", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

    Private grboxOsn As New GroupBox

    Private txtImeArt As New OpstTextBox
    Private WithEvents txtArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtPocDat As New OpstTextDatum
    Private WithEvents txtCena As New NumTextBox
    Private WithEvents txtSubvencija As New NumTextBox
    Private WithEvents txtSlobSub As New OpstTextBox
    Private WithEvents txtCena2 As New NumTextBox
    Private WithEvents txtPocDat2 As New OpstTextDatum
    Private WithEvents txtKrajDat2 As New OpstTextDatum
    Private WithEvents txtSlobSub2 As New OpstTextBox
    Private WithEvents lstStavki As NasLstEd

    Public Sub New(ByVal LokObj As BazaCenImp, AktMoznost As String)

        MyBase.New(LokObj, False, AktMoznost)

        InitializeComponent()

        MojCenImp = LokObj

    End Sub

    Protected Overrides Sub NacrtajEkran()

        Dim fontTekEd As New Font(TekProm.fontTekNum, 10)
        Dim fontNovTekEd As New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 820)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        ' Widens the form by 100 after SetirajParamForma, so that the 840-wide grid and its ten
        ' columns fit.
        Me.Width = Me.Width + 100

        txtArt.Font = fontTekEd
        txtImeArt.Font = fontNovTekEd
        txtPocDat.Font = fontNovTekEd
        txtPocDat.DatumBox.Font = fontTekEd
        txtCena.Font = fontTekEd
        txtSubvencija.Font = fontTekEd
        txtSlobSub.Font = fontTekEd

        If TekParam.P_KirLatImeArt = "L" Then txtImeArt.Font = fontTekEd

        '***Kod za grupata na podatoci za override cena***************************************

        NovGroup(grboxOsn)
        DodPole("p-gr_orged", 28, lblGOrgEd, lstGOrgEd)
        DodPole("m-viddog", 28, lblSifra_VidDog, lstVidDog)
        DodPole("m-viddog", 28, lblSifra_Vernost, lstVernost)
        ZavrsiGroup(624)

        '****************************************************************************

        NovBezGroup()

        ' Column order below must match the order of values built per row in
        ' MojCenImp_DodeliOdObj, since rows are added as plain string arrays by position.
        lstStavki = New NasLstEd("sostav", 10, 150, 840, 340, Nothing, True, fontTekEd, fontNovTekEd)
        lstStavki.MozeBrisenjeRed = True

        With lstStavki
            .PocniCrtanje()

            .SpecFontKoloni = True
            txtArt.MozePageUpDown = False
            ' Only the article column gets an exit callback, txtArt_Izlez, which warns about the
            ' same article on another row; the name column is the only read-only one.
            .DodajKolona("art", resTek.GetStrRob("p-art"), txtArt, 80, False, AddressOf txtArt_Izlez)
            .DodajKolona("imeart", resTek.GetStrRob("Ime"), txtImeArt, 180, True, Nothing)
            .DodajKolona("pocdat", resTek.GetStrRob("p-dat_poc"), txtPocDat, 105, False, Nothing)
            .DodajKolona("cena", resTek.GetStrRob("m-cena"), txtCena, 70, False, Nothing)
            .DodajKolona("sub", resTek.GetStrRob("m-sub"), txtSubvencija, 70, False, Nothing)
            .DodajKolona("slobsub", resTek.GetStrRob("m-slobsub"), txtSlobSub, 40, False, Nothing)
            ' The second price, start date, end date and slobsub columns reuse the first set's
            ' captions with a "2" appended.
            .DodajKolona("cena2", resTek.GetStrRob("m-cena") & 2, txtCena2, 70, False, Nothing)
            .DodajKolona("pocdat2", resTek.GetStrRob("p-dat_poc") & 2, txtPocDat2, 105, False, Nothing)
            .DodajKolona("krajdat2", resTek.GetStrRob("m-datdo") & 2, txtKrajDat2, 105, False, Nothing)
            .DodajKolona("slobsub2", resTek.GetStrRob("m-slobsub") & 2, txtSlobSub2, 40, False, Nothing)

            .DodajRedica()

            .ZavrsiCrtanje()

            ' OdiVoNovRed always returns True, so moving to a new row is never refused.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            ' Handlers are attached before Pocni starts the grid, so the first Enter already
            ' updates bGridAktiven.
            DodajHandleri()

            .Pocni()

        End With

        '*************************************************************************************

        Me.Controls.AddRange(New Control() {lstStavki, txtArt, txtImeArt, txtPocDat, txtPocDat.DatumBox, _
             txtCena, txtSubvencija, txtSlobSub, txtCena2, txtPocDat2, txtPocDat2.DatumBox, txtKrajDat2, txtKrajDat2.DatumBox, txtSlobSub2})
        lstGOrgEd.DelOdKluc = True
        lstVidDog.DelOdKluc = True
        lstVernost.DelOdKluc = True

    End Sub

    ''' <summary>
    ''' bGridAktiven tracks whether focus is in the header combo boxes or in the grid editors. F6
    ''' and MozePreviewNavig depend on it.
    ''' </summary>
    Private Sub DodajHandleri()

        AddHandler lstGOrgEd.Enter, AddressOf Pole_Enter
        AddHandler lstVidDog.Enter, AddressOf Pole_Enter
        AddHandler lstVernost.Enter, AddressOf Pole_Enter

        ' Only these five grid editors set bGridAktiven to True; entering the second-price columns
        ' leaves the flag as it was.
        AddHandler txtArt.Enter, AddressOf Pole_Enter1
        AddHandler txtPocDat.Enter, AddressOf Pole_Enter1
        AddHandler txtCena.Enter, AddressOf Pole_Enter1
        AddHandler txtSubvencija.Enter, AddressOf Pole_Enter1
        AddHandler txtSlobSub.Enter, AddressOf Pole_Enter1

    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()

        ' Focus starts on the organisation group combo, and the start date editor is preset to the
        ' current date and time.
        Me.ActiveControl = lstGOrgEd
        txtPocDat.Text = Date.Now.ToString
        txtPocDat.DatumBox.Value = Date.Now

    End Sub

    Protected Overrides Sub OdPocetok()

        ' Odnovo resets the business object, then the grid is rebuilt directly rather than waiting
        ' for the DodeliOdObj event.
        MojCenImp.Odnovo()
        MojCenImp_DodeliOdObj()
        Me.ActiveControl = lstGOrgEd
        txtPocDat.Text = Date.Now.ToString
        txtPocDat.DatumBox.Value = Date.Now

    End Sub

    Private Sub MojCenImp_DodeliOdObj() Handles MojCenImp.DodeliOdObj

        Dim i, Redici As Integer
        Dim Stavka() As String

        ' Drawing is suspended and the grid emptied, so StavkiCeni is shown exactly, with no
        ' leftover rows.
        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()

        If MojCenImp.StavkiCeni Is Nothing = False Then
            ' UBound gives the last index, so a one-element array loads one row; a Nothing array
            ' loads no rows.
            Redici = UBound(MojCenImp.StavkiCeni)
            For i = 0 To Redici
                With MojCenImp.StavkiCeni(i)
                    ' Dates go in as date-only strings and Subvencija goes through Konv.ObjVoStr,
                    ' while the two prices use Convert.ToString.
                    Stavka = New String() {.Sifra_Art, .ImeArt, .PocDatum.Date.ToString, Convert.ToString(.Cena), Konv.ObjVoStr(.Subvencija), .SlobSubvenc, _
                            Convert.ToString(.Cena2), .PocDatum2.Date.ToString, .KrajDatum2.Date.ToString, .SlobSubvenc2}
                End With
                lstStavki.DodajRedica(Stavka)
            Next
        End If

        ' A trailing empty row is always added for new input; the grid is then finished and
        ' started without taking focus.
        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()
        txtPocDat.Text = Date.Now.ToString
        txtPocDat.DatumBox.Value = Date.Now
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean

        Dim Vr As Boolean

        Vr = ProveriStavki()
        Return Vr

    End Function

    Private Function ProveriStavki() As Boolean

        Dim i, j, BrKol As Integer
        ' Grid rows are numbered from 1 in Pole, while StavSt is filled from index 0.
        Dim BrRed As Integer = lstStavki.BrojNaRedici ' broj na redici
        Dim Art As String
        Dim StavSt() As BazaCenImp.StavCenImp
        Dim Slob As Decimal = 0

        GreskaProv.SetError(lstStavki, "")
        oForm.staPrv.Panels(0).Text = ""

        ' Every pair of rows is compared on the trimmed article code and blank codes are skipped;
        ' the first duplicate found shows a message and blocks acceptance.
        For i = 1 To BrRed
            Art = lstStavki.Pole("art", i).ToString.Trim
            If Art <> "" Then
                For j = i + 1 To BrRed
                    If Art = lstStavki.Pole("art", j).ToString.Trim Then
                        MsgBox("Ima dva isti artikli " & Art)
                        Return False
                    End If
                Next
            End If
        Next

        ReDim StavSt(-1)

        ' With no grid rows, StavkiCeni is left as it was.
        If BrRed > 0 Then
            ' One slot per row plus one spare, then trimmed to the rows kept. Example: 3 rows with
            ' row 2 blank gives slots 0–3, BrKol ends at 1, and Preserve keeps 2 items. If every
            ' row is blank, BrKol stays -1 and the array becomes empty.
            ReDim StavSt(BrRed)
            BrKol = -1
            For i = 0 To BrRed - 1
                If lstStavki.Pole("art", i + 1).Trim <> "" Then
                    BrKol = BrKol + 1
                    With StavSt(BrKol)
                        .Sifra_Art = lstStavki.Pole("art", i + 1).Trim
                        .ImeArt = lstStavki.Pole("imeart", i + 1).Trim
                        .PocDatum = Konv.TxtVoDate(lstStavki.Pole("pocdat", i + 1))
                        .Cena = Konv.TxtVoDec(lstStavki.Pole("cena", i + 1))
                        .Subvencija = Konv.TxtVoDec(lstStavki.Pole("sub", i + 1))
                        .SlobSubvenc = Konv.ObjVoStr(lstStavki.Pole("slobsub", i + 1))
                        .Cena2 = Konv.TxtVoDec(lstStavki.Pole("cena2", i + 1))
                        .PocDatum2 = Konv.TxtVoDate(lstStavki.Pole("pocdat2", i + 1))
                        .KrajDatum2 = Konv.TxtVoDate(lstStavki.Pole("krajdat2", i + 1))
                        .SlobSubvenc2 = Konv.ObjVoStr(lstStavki.Pole("slobsub2", i + 1))
                    End With
                End If
            Next i
            ReDim Preserve StavSt(BrKol)
            MojCenImp.StavkiCeni = StavSt
        End If

        Return True

    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' While a grid editor has focus, preview navigation is turned off.
        If bGridAktiven = True Then
            Return False
        End If
        Return True
    End Function

    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() {"", _
                    "a-preg_cenpokomint", "a-spec_cenpokomint", _
                    "a-katart", "a-pregart"}
    End Function

    Private Sub lstStavki_VoNovaRedica(ByVal Kojaredica As Integer) Handles lstStavki.VoNovaRedica
        bImaDaOdisNaLin = 0
    End Sub

    Private Function txtArt_Izlez() As Boolean

        Dim KadeDupla As Integer
        Dim SifArt As String = txtArt.Text.Trim

        ' KadeDupla is only set when a match is found; the warning offers to go to that row, and
        ' the function returns True either way, so leaving the cell is never blocked.
        If ProvIstiArt(SifArt, lstStavki.TekovnaRedica, KadeDupla) Then
            If Msg.Norrelor("art-poveke-stv", SifArt & ": Linija " & KadeDupla.ToString, DaNe.Ne, True, "odi-na-stavkata", "") Then
                bImaDaOdisNaLin = KadeDupla
            End If
        End If
        Return True
    End Function

    Private Function ProvIstiArt(ByVal wSifArt As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean

        Dim i As Integer
        Dim wKlucTX As String

        ' An empty code never counts as a duplicate.
        If wSifArt = "" Then Return False

        With lstStavki
            ' Returns the first other row whose stored code equals wSifArt, skipping the row being
            ' edited. Example: code 100 on rows 2 and 5, editing row 5, sets KadeDupla to 2.
            For i = 1 To .BrojNaRedici
                wKlucTX = .Pole("art", i)
                If wKlucTX = wSifArt Then
                    If i <> NaKojaRedica Then
                        KadeDupla = i
                        Return True
                    End If
                End If
            Next i
        End With

        Return False

    End Function

    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' F6 moves focus to the other side: from the header combos to the article editor, or from
        ' the grid back to the organisation group combo.
        If e.KeyCode = Keys.F6 Then
            If bGridAktiven = False Then
                Me.ActiveControl = txtArt
            Else
                Me.ActiveControl = lstGOrgEd
            End If
            e.Handled = True
        End If

    End Sub

    Private Sub lstGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGOrgEd.Validated
        ' Each header code is written to MojCenImp as soon as its combo is validated, not only on
        ' accept.
        MojCenImp.Sif_GrOrg = lstGOrgEd.SelektiranaSifra
    End Sub

    Private Sub lstVidDog_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstVidDog.Validated
        MojCenImp.Sifra_VidDog = lstVidDog.SelektiranaSifra
    End Sub

    Private Sub lstVernost_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstVernost.Validated
        MojCenImp.Sifra_Vernost = lstVernost.SelektiranaSifra
    End Sub

    Private Sub txtArt_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArt.Enter
        ' Inicijal potavuvanje na datumot

        If txtPocDat.DatumBox.Value = Konv.DefDatum Then

            txtPocDat.Text = Date.Now.ToString
            txtPocDat.DatumBox.Value = Date.Now
        End If
    End Sub

End Class
