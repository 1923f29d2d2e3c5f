''' <summary>
''' Status na stavkite na postoecki magacinski dokument (BazaMagStavr): se vnesuva org. edinica,
''' tip i broj na dokument, a vo listata se menuva samo kategorijata na status (Sifra_KatStatus) na
''' sekoja stavka. Dokumentot se zapisuva so istite stavki, so noviot status.
''' </summary>
Public Class MaskMagStatus
    Inherits MaskOpst

    ''' <summary>
    ''' WithEvents lets the DodeliOdObj event raised by this object run MojDokr_DodeliOdObj, which
    ''' redraws the header and the list each time the document is loaded or reset.
    ''' </summary>
    Public WithEvents MojDokr As BazaMagStavr

    ''' <summary>
    ''' True once the status cell editor has received focus, False once any header field has;
    ''' MozePreviewNavig returns False while it is True.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Za sekoj red vo listata, indeksot na stavkata vo MojDokr.MagStavr (stavki bez artikl ne se
    ''' pokazuvaat).
    ''' </summary>
    Private bIndeksi() As Integer

    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox
    Private lblSifOE As New Label, lblImeOE As New Label
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)
    Private lblSifDok As New Label, lblImeDok As New Label
    Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
    Private lblBrDok As New Label
    Private WithEvents txtBrDok As New NumTextBox(True)
    Private lblDatDok As New Label, lbltxtDatDok As New Label

    Private txtSifArt As New OpstTextBox
    Private txtImeArt As New OpstTextBox
    Private txtLot As New OpstTextBox
    Private txtLokac As New OpstTextBox
    Private txtKolic As New OpstTextBox
    Private txtImeSts As New OpstTextBox
    ''' <summary>
    ''' Cell editor for the status column takes a 2-character code and shows its name in txtImeSts;
    ''' unlike the header code fields it gets no error provider.
    ''' </summary>
    Private WithEvents txtKatStatus As New TugaSifra("KatStatus", 2, txtImeSts, Nothing)
    Private WithEvents lstStavki As NasLstEd

    Public Sub New(ByVal LokObj As BazaMagStavr, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Assigned after the base constructor so that the WithEvents handler is attached to the
        ' same object the base class received.
        MojDokr = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim NumFont As New Font(TekProm.fontTekNum, 10)
        Dim RegFont As New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("qwe", 600, TekProm.fontTekNum, 9, 900)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("m-oe", 3, lblSifOE, txtSifOE, lblImeOE, 25)
        DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 25)
        DodPole("m-brdok", 6, lblBrDok, txtBrDok)
        DodPoleDesno("m-datdok", 10, lblDatDok, lbltxtDatDok)
        ZavrsiGroup(700)

        ' The list is placed 15 pixels below the header group, so the group must already be
        ' finished by ZavrsiGroup for its Top and Height to be final.
        lstStavki = New NasLstEd("magsts", 10, grboxOsn.Top + grboxOsn.Height + 15, 860, 340, Nothing, True, NumFont, RegFont)
        With lstStavki
            .PocniCrtanje()
            .DodajKolona("sifart", resTek.GetStrRob("p-sif_art"), txtSifArt, 80, True, Nothing)
            .DodajKolona("imeart", resTek.GetStrRob("m-imeart"), txtImeArt, 250, True, Nothing)
            .DodajKolona("lot", resTek.GetStrRob("p-lot"), txtLot, 120, True, Nothing)
            .DodajKolona("lokac", resTek.GetStrRob("Lokacija"), txtLokac, 90, True, Nothing)
            .DodajKolona("kolic", resTek.GetStrRob("p-kolicina"), txtKolic, 80, True, Nothing)
            ' The status column is the only column added with False in this argument; the column
            ' order must match the seven-value rows built in MojDokr_DodeliOdObj, whose last value
            ' (name) is empty.
            .DodajKolona("status", resTek.GetStrRob("status"), txtKatStatus, 60, False, Nothing)
            .DodajKolona("imests", resTek.GetStrRob("m-ime"), txtImeSts, 140, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
        End With
        ' Focus handlers are attached before Pocni starts the list, so bGridAktiven is maintained
        ' from the first entry.
        DodajHandleri()
        lstStavki.Pocni()
        Me.Controls.AddRange(New Control() {lstStavki, txtSifArt, txtImeArt, txtLot, txtLokac, txtKolic, txtKatStatus, txtImeSts})

        txtSifOE.DelOdKluc = True
        txtSifDok.DelOdKluc = True
        txtBrDok.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifOE.Enter, AddressOf Pole_Enter
        AddHandler txtSifDok.Enter, AddressOf Pole_Enter
        AddHandler txtBrDok.Enter, AddressOf Pole_Enter
        AddHandler txtKatStatus.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Dvizenjeto niz redovite e slobodno; redovi bez stavka od dokumentot ne se zapisuvaat.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifOE
    End Sub

    Protected Overrides Sub OdPocetok()
        ' Odnovo resets the document, and DodeliOdObj is then called directly so the screen shows
        ' the reset state.
        MojDokr.Odnovo()
        MojDokr_DodeliOdObj()
        If txtSifOE.Visible And txtSifOE.Enabled Then Me.ActiveControl = txtSifOE
    End Sub

    ''' <summary>
    ''' Glavata i stavkite od dokumentot. Se menuva samo postoecki dokument koj ne e blokiran i za
    ''' koj korisnikot ima dozvola.
    ''' </summary>
    Private Sub MojDokr_DodeliOdObj() Handles MojDokr.DodeliOdObj
        ' Red is the last filled list row, starting at -1 so the first shown item becomes row 0 of
        ' bIndeksi.
        Dim i, MaxStav, Red As Integer
        Dim Stavki() As BazaMagStavr.MagStavrStav = MojDokr.MagStavr

        txtSifOE.Text = MojDokr.Sifra_oe
        txtSifDok.Text = MojDokr.Sifra_dok
        txtBrDok.Text = MojDokr.Broj_dok
        ' The date is shown only for a document read from the database; otherwise the label is
        ' blanked.
        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            lbltxtDatDok.Text = Format(MojDokr.Datum_dok, "dd/MM/yyyy")
        Else
            lbltxtDatDok.Text = ""
        End If

        MaxStav = -1
        ' With no items MaxStav stays -1, the loop is skipped and only the trailing empty row is
        ' drawn.
        If Not Stavki Is Nothing Then MaxStav = UBound(Stavki)
        ' An empty array has UBound -1, so the save loop in ProveriStavki does nothing when no
        ' item was shown.
        ReDim bIndeksi(-1)
        Red = -1

        With lstStavki
            .PocniCrtanje()
            .BrisiLista()
            For i = 0 To MaxStav
                ' Example: items with article codes "A", "" and "B" give two rows and bIndeksi {0,
                ' 2}.
                If Stavki(i).Sifra_Art <> "" Then
                    Red += 1
                    ReDim Preserve bIndeksi(Red)
                    bIndeksi(Red) = i
                    .DodajRedica(New String() {Stavki(i).Sifra_Art, Stavki(i).ImeArt, _
                                               BazaMagStavr.OdSpecOznVoLot(Konv.ObjVoStr(Stavki(i).SpecOzn), Konv.ObjVoStr(Stavki(i).LotBr)), _
                                               Stavki(i).Lokacija, Stavki(i).Kolic.ToString, Stavki(i).SifraKatStatus, ""})
                End If
            Next
            ' This trailing empty row has no entry in bIndeksi, so ProveriStavki never reads it.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With

        ' The checks run after the list is drawn; a document that does not exist, is blocked or is
        ' not permitted is cancelled with Ponisti_Akc.
        If MojDokr.SostObj = SostDataObj.DefiniranNov Then
            Msg.Por("doknepost")
            Ponisti_Akc(True)
        ElseIf MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            If MojDokr.Blokiran = "D" Then
                Msg.Por("blokdok")
                Ponisti_Akc(True)
            ElseIf Not TekKorisnik.ProvDozvOrgTip(MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Sifra_prim, MojDokr.SostObj, False, "") Then
                Korisnik.NemaPriv()
                Ponisti_Akc(True)
            End If
        End If
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function

    ''' <summary>
    ''' Noviot status od listata vo soodvetnata stavka; ostanatoto od stavkata ostanuva kako sto
    ''' e podignato.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        ' Returning False stops saving for any document not loaded from the database.
        If MojDokr.SostObj <> SostDataObj.DefiniranOdBaza Then Return False
        Dim Stavki() As BazaMagStavr.MagStavrStav = MojDokr.MagStavr
        If Stavki Is Nothing Then Return True
        Dim i As Integer

        GreskaProv.SetError(lstStavki, "")
        oForm.staPrv.Panels(0).Text = ""
        ' Pole rows are 1-based, so list row i + 1 feeds item bIndeksi(i); with bIndeksi {0, 2},
        ' row 1 sets item 0 and row 2 sets item 2.
        For i = 0 To UBound(bIndeksi)
            ' Stops when the list holds fewer rows than mapped items, leaving the remaining items
            ' unchanged.
            If i + 1 > lstStavki.BrojNaRedici Then Exit For
            Stavki(bIndeksi(i)).SifraKatStatus = lstStavki.Pole("status", i + 1).Trim
        Next
        ' The same edited array is written to both MagStavr and DokrMagStavr before the document
        ' is marked by PostaviCepnatKogaVekeMoras.
        MojDokr.MagStavr = Stavki
        MojDokr.DokrMagStavr = Stavki
        MojDokr.PostaviCepnatKogaVekeMoras(True)
        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Navigation is refused while the status cell editor was the last to take focus.
        If bGridAktiven Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Header values reach MojDokr only on Validated, trimmed; the three handlers below do the same
    ''' for type and number.
    ''' </summary>
    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        MojDokr.Sifra_oe = txtSifOE.Text.Trim
    End Sub

    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        MojDokr.Sifra_dok = txtSifDok.Text.Trim
    End Sub

    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        MojDokr.Broj_dok = txtBrDok.Text.Trim
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-magstavr", "a-magstatus", "a-mag_promlokstatus", "a-katstatus"}
    End Function

End Class
