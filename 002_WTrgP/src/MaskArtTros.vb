''' <summary>
''' Edits, for one article and a valid-from date, a list of account and price lines held by a
''' BazaArtTros object. The header fields write their values into the object as soon as they
''' validate, while the grid lines are copied into StavkiArtTros only on acceptance. The DodeliOdObj
''' handler, also called directly after Odnovo in OdPocetok, fills the header and grid from the
''' object and appends one empty row. Leaving an account cell checks it against the other rows and
''' clears it if that account is already used. Focus moving between header fields and grid editors
''' toggles a flag that turns preview navigation off inside the grid.
''' </summary>
Public Class MaskArtTros

    Dim bGridAktiven As Boolean = False
    Dim GreskaProv As New ErrorProvider()
    Dim lblSifra_Art As New Label()
    Dim lblImeArt As New Label()
    ''' <summary>
    ''' lblImeArt is passed to the article lookup and is the label DodPoleOpis places beside the
    ''' code.
    ''' </summary>
    Dim WithEvents txtSifra_Art As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv, False)
    Dim lblVazi_Od As New Label()
    Dim WithEvents txtVazi_Od As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim txtImeAnal As New OpstTextBox
    Dim WithEvents txtKto_Anal As New TugaSifra("Anal", 10, txtImeAnal, GreskaProv, False)
    Dim WithEvents txtCena As New NumTextBox
    Dim WithEvents lstStavki As NasLstEd
    Dim WithEvents MojArtTros As BazaArtTros

    Dim grboxOsn As New GroupBox
    ''' <summary>
    ''' Working copy of the lines, refilled from the object on load and rebuilt from the grid on
    ''' acceptance.
    ''' </summary>
    Dim Stavki() As BazaArtTros.StaArtTros
    Dim sPoraka As String = ""

    Sub New(ByVal LokObj As BazaArtTros, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        MojArtTros = LokObj
    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        Dim fontGolemFed As Font
        Dim fontGolem As Font
        GreskaProv.ContainerControl = Me
        fontGolemFed = New Font(TekProm.fontTekNum, 10)
        fontGolem = New Font(TekProm.fontTek, 10)
        OpstiPodatociForma("m-zastoi", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPoleOpis("p-art", 10, lblSifra_Art, txtSifra_Art, lblImeArt, 20)


        DodPole("m-vazi_od", 10, lblVazi_Od, txtVazi_Od)
        ZavrsiGroup(624)

        NovBezGroup()
        ' The grid's top is taken from the finished group box, 20 pixels below its bottom, so it
        ' is built after ZavrsiGroup.
        lstStavki = New NasLstEd("lpop", 12, grboxOsn.Top + grboxOsn.Height + 20, 500, 300, Nothing, True, fontGolemFed, fontGolem)
        With lstStavki
            .PocniCrtanje()
            ' Only the account column gets an exit routine, txtKto_Anal_Izlez, which rejects an
            ' account already present on another row.
            .DodajKolona("anal", resTek.GetStrRob("konto"), txtKto_Anal, 100, False, AddressOf txtKto_Anal_Izlez)
            .DodajKolona("ime", resTek.GetStrRob("Ime"), txtImeAnal, 150, True, Nothing)
            .DodajKolona("cena", resTek.GetStrRob("m-cena"), txtCena, 100, False, Nothing)

            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleri()
            .Pocni()
            .MozeBrisenjeRed = True
        End With
        Me.Controls.AddRange(New Control() {lstStavki, txtKto_Anal, txtImeAnal, txtCena})

        ZavrsiNovBezGroup()
        txtSifra_Art.DelOdKluc = True
        txtVazi_Od.DelOdKluc = True
    End Sub


    Private Function txtKto_Anal_Izlez() As Boolean
        Dim KadeDupla As Integer
        ' Trimmed here because ProvIstiKonta compares it against trimmed cell values.
        Dim wSifra As String = txtKto_Anal.Text.Trim
        ' The current row is passed so the account is not matched against itself.
        If ProvIstiKonta(wSifra, lstStavki.TekovnaRedica, KadeDupla) Then
            Msg.Kazi("podatok-poveke-stv", ".Linija " & KadeDupla.ToString)
            ' Clearing the account and its name and refocusing makes the user enter another; the
            ' function returns True whether or not a duplicate was found.
            txtKto_Anal.Text = ""
            txtImeAnal.Text = ""
            txtKto_Anal.Focus()
        End If
        Return True
    End Function


    Private Sub DodajHandleri()
        ' Header fields clear the grid flag and grid editors set it, so the flag follows where
        ' focus last entered.
        AddHandler txtSifra_Art.Enter, AddressOf Pole_Enter
        AddHandler txtVazi_Od.Enter, AddressOf Pole_Enter
        AddHandler txtKto_Anal.Enter, AddressOf Pole_Enter1
        AddHandler txtCena.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_Art
    End Sub

    Protected Overrides Sub OdPocetok()
        MojArtTros.Odnovo()
        MojArtTros_DodeliOdObj()
        ' Focus moves to the article code only when it can take it, not when the field is hidden
        ' or disabled.
        If txtSifra_Art.Visible And txtSifra_Art.Enabled Then
            Me.ActiveControl = txtSifra_Art
        End If
    End Sub

    Private Sub MojArtTros_DodeliOdObj() Handles MojArtTros.DodeliOdObj
        Dim bi As Integer
        Dim i As Integer
        With MojArtTros
            txtSifra_Art.Text = .Sifra_Art
            txtVazi_Od.Value = .Vazi_Od
            ' An empty StavkiArtTros has UBound -1, giving an empty copy and a grid with only the
            ' blank row.
            bi = UBound(.StavkiArtTros)
            ReDim Stavki(bi)
            System.Array.Copy(.StavkiArtTros, Stavki, bi + 1)
            'Prik stavki
            Dim top As String()
            With lstStavki
                .PocniCrtanje()
                .BrisiLista()
                For i = 0 To bi
                    Dim stTop(2) As String
                    stTop(0) = Stavki(i).Kto_Anal
                    stTop(1) = Stavki(i).ImeAnal
                    ' Decimal.ToString formats the price with the current culture.
                    stTop(2) = Stavki(i).Cena.ToString
                    top = stTop
                    .DodajRedica(top)
                Next
                ' One empty row is always appended for new input.
                .DodajRedica()
                .ZavrsiCrtanjeBezFokus()
                .PocniBezFokus()
            End With
        End With

    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim lRes As Boolean = False

        ' Acceptance needs a non-empty article code; when it is blank, ProveriStavki is not run
        ' and the object's lines are left unchanged.
        If txtSifra_Art.Text.Trim <> "" Then lRes = True
        If lRes Then
            ' ProveriStavki always returns True, so the result here depends only on the article
            ' code.
            If ProveriStavki() Then lRes = True
        End If
        Return lRes
    End Function

    Private Function ProveriStavki() As Boolean
        Dim i As Integer
        Dim br As Integer = lstStavki.BrojNaRedici
        Dim Cnt As Integer = -1
        ' The error marker on the grid and the first status panel are cleared before the rows are
        ' read.
        GreskaProv.SetError(lstStavki, "")
        oForm.staPrv.Panels(0).Text = ""
        ReDim Stavki(-1)
        If br > 0 Then
            ReDim Stavki(br)
            Dim sKonto_Anal As String
            Dim m_cena As Decimal
            ' Grid rows are 1-based, hence i + 1 in each Pole call.
            For i = 0 To br - 1
                sKonto_Anal = lstStavki.Pole("anal", i + 1).Trim
                m_cena = ObjVoDec(lstStavki.Pole("cena", i + 1))

                ' A line is kept only with an account and a non-zero price: rows (4000, 5),
                ' (blank, 3) and (5000, 0) keep just the first, leaving Cnt = 0.
                If sKonto_Anal <> "" AndAlso m_cena <> 0 Then
                    Cnt += 1
                    Stavki(Cnt).Kto_Anal = sKonto_Anal
                    Stavki(Cnt).ImeAnal = lstStavki.Pole("ime", i + 1).Trim
                    Stavki(Cnt).Cena = m_cena
                End If

            Next


            ' Cnt is the last filled index; it stays -1 when nothing qualified, which leaves an
            ' empty array.
            ReDim Preserve Stavki(Cnt)
        End If

        MojArtTros.StavkiArtTros = Stavki
        Return True
    End Function

    Private Sub txtSifra_Art_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifra_Art.Validated
        ' The header values reach the object on each Validated event, not in ProveriStavki.
        MojArtTros.Sifra_Art = txtSifra_Art.Text
    End Sub

    Private Sub txtVazi_Od_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtVazi_Od.Validated
        MojArtTros.Vazi_Od = txtVazi_Od.Value
    End Sub
    Protected Overrides Sub CistPregled()
        IzvMatic.PreglArtTros("G")
    End Sub

    Private Function ProvIstiKonta(ByVal wSifra As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean
        ' An empty code never counts as a duplicate, so several blank rows are allowed.
        If wSifra = "" Then Return False
        Dim i As Integer
        Dim sKonto_Anal As String
        With lstStavki
            ' Scans every row and returns the first other row holding the same trimmed account;
            ' editing row 3 with an account already in row 1 gives KadeDupla = 1. KadeDupla is not
            ' assigned when no match is found.
            For i = 1 To lstStavki.BrojNaRedici
                sKonto_Anal = .Pole("anal", i).Trim
                If sKonto_Anal = wSifra Then
                    If i <> NaKojaRedica Then
                        KadeDupla = i
                        Return True
                    End If
                End If
            Next
        End With
        Return False
    End Function


    Protected Overrides Function DefMeniLevo() As String()
        Dim sostavi(2) As String
        sostavi(0) = "a-pregtar"
        sostavi(1) = "a-katart"
        sostavi(2) = "a-pregart"
        Return sostavi
    End Function

End Class
