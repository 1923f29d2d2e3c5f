''' <summary>
''' Edits a BazaCekovi document made of two header values, Datum_Vnes and KojaSmetka, and a grid
''' lstStavki with one row per StavkiCek element. MojCekovi_DodeliOdObj rebuilds the grid from
''' StavkiCek and appends an empty row for new input. On acceptance, DrugoProveriAkc runs
''' ProveriStavki, which rejects repeated br_cek values and copies the non-blank rows back into
''' StavkiCek. The header boxes instead write to MojCekovi from their Validated handlers.
''' bGridAktiven records whether focus last entered a grid editor or a header box, and
''' MozePreviewNavig refuses while a grid editor has it.
''' </summary>
Public Class MaskCekovi
    Inherits MaskOpst

    Private WithEvents MojCekovi As BazaCekovi

    Private WithEvents lstStavki As NasLstEd

    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Grid row to jump back to after a repeated br_cek was confirmed, with 0 meaning no pending
    ''' jump. VidiOdisNaLin consumes it and lstStavki_VoNovaRedica clears it.
    ''' </summary>
    Private bImaDaOdisNaLin As Integer = 0
    'Grupa - Osnovni vlezni podatoci
    Private GreskaProv As New ErrorProvider
    Private lblDatum_Vnes As New Label
    Private lblKojaSmetka As New Label
    Private lbldodKojaSmetka As New Label
    Private WithEvents txtDatum_Vnes As New DatumTextBox
    Private lblImeSmetka As New Label
    Private WithEvents txtKojaSmetka As New TugaSifra("BankSmetki", 1, lblImeSmetka, True, GreskaProv)
    Private grboxOsn As New GroupBox
    Private txtBr_Cek As New OpstTextBox
    Private txtBr_Tekovna As New OpstTextBox
    Private WithEvents txtDatum_Dosp As New OpstTextDatum
    Private txtIznos As New NumTextBox
    Private txtImeBanka As New OpstTextBox
    Private WithEvents txtBanka As New TugaSifra("Banki", 6, txtImeBanka, Nothing)
    Private txtOpis As New OpstTextBox

    Private sPoraka As String = ""

    ''' <summary>
    ''' Picker date seen by the previous call to Datum_Dosp.
    ''' </summary>
    Private bBeseDat As Date


    Public Sub New(ByVal LokObj As BazaCekovi, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        InitializeComponent()

        MojCekovi = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim fontBroj As New Font(TekProm.fontTekNum, 10)
        Dim fontOpis As New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 850)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'GRUPA "Osnovni vlezni podatoci"
        NovGroup(grboxOsn)
        DodPole("p-dat_vnes", 8, lblDatum_Vnes, txtDatum_Vnes)
        DodPoleOpis("m-kojasmetka", 2, lblKojaSmetka, txtKojaSmetka, lblImeSmetka, 50)
        ZavrsiGroup(624)

        NovBezGroup()

        ' The text boxes below become column editors through DodajKolona, and they are also added
        ' to Controls once the grid is drawn.
        lstStavki = New NasLstEd("sostav", 10, 120, 640, 370, Nothing, True, fontBroj, fontOpis)
        lstStavki.MozeBrisenjeRed = True
        'DA Pocne isertirane matrica vo lista
        With lstStavki
            .PocniCrtanje()
            .DodajKolona("br_cek", resTek.GetStrRob("p-br_cek"), txtBr_Cek, 90, False, Nothing)
            .DodajKolona("br_tekovna", resTek.GetStrRob("p-br_tekovna"), txtBr_Tekovna, 110, False, Nothing)
            .DodajKolona("datum_dosp", resTek.GetStrRob("p-datdosp"), txtDatum_Dosp, 100, False, Nothing)
            .DodajKolona("iznos", resTek.GetStrRob("m-iznos"), txtIznos, 90, False, Nothing)
            .DodajKolona("banka", resTek.GetStrRob("m-banka"), txtBanka, 65, False, Nothing)
            .DodajKolona("imebanka", resTek.GetStrRob("p-ime_banka"), txtImeBanka, 150, True, Nothing)
            .DodajKolona("opis", resTek.GetStrRob("m-opis"), txtOpis, 150, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()
        End With

        ' txtDatum_Dosp.DatumBox is a separate control from txtDatum_Dosp, so it is added on its
        ' own.
        Controls.AddRange(New Control() _
            {lstStavki, txtBr_Cek, txtBr_Tekovna, txtDatum_Dosp, txtDatum_Dosp.DatumBox, _
                txtIznos, txtBanka, txtImeBanka, txtOpis})

        txtDatum_Vnes.DelOdKluc = True
        txtKojaSmetka.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtDatum_Vnes.Enter, AddressOf Pole_Enter
        AddHandler txtKojaSmetka.Enter, AddressOf Pole_Enter

        AddHandler txtBr_Cek.Enter, AddressOf Pole_Enter1
        AddHandler txtBr_Tekovna.Enter, AddressOf Pole_Enter1
        AddHandler txtDatum_Dosp.Enter, AddressOf Pole_Enter1
        AddHandler txtIznos.Enter, AddressOf Pole_Enter1
        AddHandler txtBanka.Enter, AddressOf Pole_Enter1
        AddHandler txtOpis.Enter, AddressOf Pole_Enter1
    End Sub

    ''' <summary>
    ''' Reads the due-date picker value and, when the current row's datum_dosp cell is not empty,
    ''' parses that cell with Konv.TxtVoDate. The picker value is kept in bBeseDat for the next
    ''' call, and the result is always True.
    ''' </summary>
    Private Function Datum_Dosp() As Boolean
        Dim dNovDat As Date
        Dim dNovRoden As Date
        Dim tTxt As String
        dNovDat = txtDatum_Dosp.DatumBox.Value

        tTxt = lstStavki.Pole("datum_dosp")

        If tTxt <> "" Then
            dNovRoden = Konv.TxtVoDate(tTxt)

            If dNovDat = dNovRoden AndAlso dNovDat <> bBeseDat Then
            End If

        End If
        bBeseDat = dNovDat

        Return True
    End Function

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    'koga se fakja Listata (lstStavki_Enter)
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        ' Runs on each move to a new row through the callback registered in NacrtajEkran.
        MojCekovi.ForsCepnat()
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtDatum_Vnes
    End Sub

    Protected Overrides Sub OdPocetok()
        MojCekovi.Odnovo()
        MojCekovi_DodeliOdObj()

        If txtDatum_Vnes.Enabled Then Me.ActiveControl = txtDatum_Vnes
    End Sub

    Private Sub MojCekovi_DodeliOdObj() Handles MojCekovi.DodeliOdObj
        With lstStavki
            .PocniCrtanje()
            .BrisiLista()

            If Not MojCekovi.StavkiCek Is Nothing Then
                ' Walks StavkiCek by index up to UBound, turning each element into one row whose
                ' seven values follow the DodajKolona column order. Dat_Dosp.Date.ToString drops
                ' the time of day and formats with the current culture.
                For iInd As Integer = 0 To UBound(MojCekovi.StavkiCek)
                    With MojCekovi.StavkiCek(iInd)
                        lstStavki.DodajRedica(New String() {.Br_Cek, _
                        .Br_Tekovna, _
                        .Dat_Dosp.Date.ToString, _
                        Convert.ToString(.Iznos), _
                        .Sifra_Ban, .ImeBanka, .Opis})
                    End With

                Next
            End If

            ' New entries are typed into this trailing empty row, and ProveriStavki later drops
            ' any row whose br_cek is blank.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()


        End With
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim bVratiNaF4 As Boolean

        bVratiNaF4 = ProveriStavki()

        Return bVratiNaF4
    End Function
    ''' <summary>
    ''' Makes two passes over the 1-based grid rows. The first compares each non-blank trimmed
    ''' br_cek with every later row and stops with a message and False at the first repeat. The
    ''' second packs the rows with a non-blank br_cek: for rows "A", blank, "B" the array is
    ''' allocated 0 to 3, iBrNenul ends at 1, and ReDim Preserve trims it to A and B. If every row
    ''' is blank, StavkiCek becomes an empty array. If there are no rows at all, StavkiCek is left
    ''' unchanged.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim iInd As Integer
        Dim iBrStav As Integer
        Dim iBrNenul As Integer
        Dim iInd1 As Integer
        Dim iCurInd As Integer
        Dim sok As Boolean
        Dim sCek As String
        Dim MojiStavki() As BazaCekovi.StCekovi
        Dim dVkIznos As Decimal = 0

        With lstStavki
            iBrStav = .BrojNaRedici
            GreskaProv.SetError(lstStavki, "")
            oForm.staPrv.Panels(0).Text = ""

            For iInd = 1 To iBrStav
                sCek = lstStavki.Pole("br_cek", iInd).ToString.Trim

                If sCek <> "" Then
                    For iCurInd = iInd + 1 To iBrStav
                        If sCek = lstStavki.Pole("br_cek", iCurInd).ToString.Trim Then
                            MsgBox("Ima dva isti broevi na cekovi " + sCek)
                            Return False
                        End If
                    Next
                End If

            Next
        End With
        ReDim MojiStavki(-1)

        If iBrStav > 0 Then
            ReDim MojiStavki(iBrStav)
            iBrNenul = -1
            For iInd = 0 To iBrStav - 1
                sok = (lstStavki.Pole("br_cek", iInd + 1).Trim = "")

                If Not sok Then
                    iBrNenul += 1
                    iInd1 = iBrNenul
                    MojiStavki(iInd1).Br_Cek = lstStavki.Pole("br_cek", iInd + 1).Trim
                    MojiStavki(iInd1).Br_Tekovna = lstStavki.Pole("br_tekovna", iInd + 1).Trim
                    ' Convert.ToDateTime parses with the current culture, matching the
                    ' Date.ToString used when the grid was filled.
                    MojiStavki(iInd1).Dat_Dosp = Convert.ToDateTime(lstStavki.Pole("datum_dosp", iInd + 1))
                    MojiStavki(iInd1).Iznos = Konv.TxtVoDec(lstStavki.Pole("iznos", iInd + 1))
                    MojiStavki(iInd1).Sifra_Ban = lstStavki.Pole("banka", iInd + 1)
                    MojiStavki(iInd1).ImeBanka = lstStavki.Pole("imebanka", iInd + 1)
                    MojiStavki(iInd1).Opis = lstStavki.Pole("opis", iInd + 1)
                End If
            Next
            ReDim Preserve MojiStavki(iBrNenul)

            MojCekovi.StavkiCek = MojiStavki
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
        ' Allowed only when focus last went to a header box rather than to a grid editor.
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub txtDatum_Vnes_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Vnes.Validated
        MojCekovi.Datum_Vnes = Convert.ToDateTime(txtDatum_Vnes.Value)
    End Sub

    Private Sub txtKojaSmetka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojaSmetka.Validated
        MojCekovi.KojaSmetka = txtKojaSmetka.Text
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-katart"}
    End Function

    ''' <summary>
    ''' Fills defaults into the editors when the grid enters row KojaRedica. An iznos below 1 is
    ''' replaced with 1200. An empty banka takes lstStavki.Pole("banka", KojaRedica). A due date
    ''' still at Konv.DefDatum takes the entry date when KojaRedica is below 1, and otherwise that
    ''' row's datum_dosp. Any pending jump in bImaDaOdisNaLin is cancelled.
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica
        bImaDaOdisNaLin = 0
        If Konv.TxtVoDec(txtIznos.Text) < 1 Then
            txtIznos.Text = "1200"
        End If

        If txtBanka.Text = "" AndAlso KojaRedica >= 1 Then
            txtBanka.Text = lstStavki.Pole("banka", KojaRedica)
        End If

        If txtDatum_Dosp.DatumBox.Value = Konv.DefDatum Then
            If KojaRedica < 1 Then
                txtDatum_Dosp.DatumBox.Value = txtDatum_Vnes.Value
            ElseIf KojaRedica >= 1 Then
                txtDatum_Dosp.DatumBox.Value = lstStavki.PoleDatum("datum_dosp", KojaRedica)
            End If
        End If
    End Sub

    ''' <summary>
    ''' If another row holds the editor's br_cek and the Norrelor prompt returns True, stores that
    ''' row in bImaDaOdisNaLin. Always returns True.
    ''' </summary>
    Private Function txtbr_cek_Izlez() As Boolean
        Dim iKadeDupla As Integer

        If ProvIstiCek(txtBr_Cek.Text.Trim, lstStavki.TekovnaRedica, iKadeDupla) AndAlso _
                Msg.Norrelor("art-poveke-stv", txtBr_Cek.Text + ": Linija " + iKadeDupla.ToString, _
                DaNe.Ne, True, "odi-na-stavkata", "") Then
            bImaDaOdisNaLin = iKadeDupla
        End If

        Return True
    End Function

    ''' <summary>
    ''' Compares wbr_cek with the untrimmed br_cek cell of rows 1 to BrojNaRedici, skipping
    ''' NaKojaRedica, and returns True at the first match with its row in KadeDupla. An empty
    ''' wbr_cek returns False at once, and KadeDupla is left unchanged whenever the result is False.
    ''' </summary>
    Private Function ProvIstiCek(ByVal wbr_cek As String, _
            ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
        Dim spor As String
        Dim iRed As Integer

        If wbr_cek = "" Then
            Return False
        End If


        With lstStavki
            For iRed = 1 To .BrojNaRedici
                spor = .Pole("br_cek", iRed)
                If spor = wbr_cek Then
                    If iRed <> NaKojaRedica Then
                        KadeDupla = iRed
                        Return True
                    End If
                End If
            Next
        End With
        Return False
    End Function

    ''' <summary>
    ''' Moves to the br_cek column of the stored row, then resets the marker so the jump happens
    ''' only once.
    ''' </summary>
    Private Sub VidiOdisNaLin()
        If bImaDaOdisNaLin > 0 Then
            lstStavki.OdiNaRedicaKolona(bImaDaOdisNaLin, "br_cek")
            bImaDaOdisNaLin = 0
        End If
    End Sub

End Class
