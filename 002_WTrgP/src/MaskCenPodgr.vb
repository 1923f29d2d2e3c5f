''' <summary>
''' Popusti (ucestvo) po tip na kupuvac za edna podgrupa, vrz BazaCenPodgr. Redovite gi dava
''' sp_lkpCenPodgr (site tipovi na kupuvaci), a se menuvaat samo Uces i Uces2. MaskCenPodgrInvert
''' e istata maska obratno: eden tip na kupuvac, redovi se podgrupite.
''' </summary>
Public Class MaskCenPodgr
    Inherits MaskOpst

    Private WithEvents MojCenPodg As BazaCenPodgr

    Private bGridAktiven As Boolean = False

    Private Stavki() As StavkiCeni
    ''' <summary>
    ''' True kaj MaskCenPodgrInvert: klucot e tipot na kupuvac, a redovite podgrupi.
    ''' </summary>
    Private bInvert As Boolean
    ''' <summary>
    ''' Koe pole na komintentot e "tip na kupuvac" za cenite po podgrupi ("1"-"7" KDrugo, "K"
    ''' komintent, inaku Gtipkup), i koja podelba na artiklite; odat vo BazaCenPodgr pred
    ''' podiganjeto.
    ''' </summary>
    Private bCenPoPodgrTipKup As String = TekParam.ZemiStr("CenPoPodgrTipKup").Trim
    Private bCenPoPodgrTipArt As String = TekParam.ZemiStr("CenPoPodgrTipArt").Trim

    Public Sub New(ByVal LokObj As BazaCenPodgr, ByVal AktMoznost As String)
        Me.New(LokObj, AktMoznost, False)
    End Sub

    Protected Sub New(ByVal LokObj As BazaCenPodgr, ByVal AktMoznost As String, ByVal Invert As Boolean)
        MyBase.New(LokObj, False, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        MojCenPodg = LokObj
        bInvert = Invert
        If bInvert Then
            txtKluc = New TugaSifra(TabelaTipKup(), 11, lblImeKluc, True, GreskaProv)
        Else
            txtKluc = New TugaSifra("Podgrupi", 6, lblImeKluc, GreskaProv)
        End If
    End Sub

    ''' <summary>
    ''' Istiot izbor na tabela kako vo BazaCenPodgr.ParamPodigni.
    ''' </summary>
    Private Function TabelaTipKup() As String
        Select Case bCenPoPodgrTipKup
            Case "1", "2", "3", "4", "5", "6", "7"
                Return "KDrugo" & bCenPoPodgrTipKup
            Case "K"
                Return "Komint"
            Case Else
                Return "Gtipkup"
        End Select
    End Function

    Protected Overrides Sub NacrtajEkran()
        Dim NumFont As New Font(TekProm.fontTekNum, 10)
        Dim RegFont As New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-ceni-podg", 570, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' Redosledot: prvo nacinot, pa vidot na kupuvacot i podelbata, pred da se vnese klucot.
        If bInvert Then MojCenPodg.Invertiran_TipKup = "D"
        If bCenPoPodgrTipKup <> "" Then MojCenPodg.CenPoPodgrTipKup = bCenPoPodgrTipKup
        If bCenPoPodgrTipArt <> "" Then MojCenPodg.CenPoPodgrTipArt = bCenPoPodgrTipArt

        NovGroup(grboxOsn)
        If bInvert Then
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblKluc, txtKluc, lblImeKluc, 30)
        Else
            DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblKluc, txtKluc, lblImeKluc, 30)
        End If
        ZavrsiGroup(624)

        txtSifra.Font = NumFont
        txtIme.Font = RegFont
        txtUces.Font = NumFont
        txtUces2.Font = NumFont

        NovBezGroup()
        lstStavki = New NasLstEd("cenpodg", 10, 120, 600, 380, Nothing, True, NumFont, RegFont)
        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True
            If bInvert Then
                .DodajKolona("sifra", AltIm.NajdiOpcImeMaska("Podgrupa"), txtSifra, 80, True, Nothing)
            Else
                .DodajKolona("sifra", AltIm.NajdiOpcImeMaska("p-tip_kup"), txtSifra, 80, True, Nothing)
            End If
            .DodajKolona("ime", resTek.GetStrRob("m-ime"), txtIme, 300, True, Nothing)
            .DodajKolona("uces", resTek.GetStrRob("mp-Uces"), txtUces, 90, False, AddressOf ProvUces)
            .DodajKolona("uces2", resTek.GetStrRob("mp-Uces2"), txtUces2, 90, False, AddressOf ProvUces)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
        End With
        DodajHandleri()
        lstStavki.Pocni()
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstStavki, txtSifra, txtIme, txtUces, txtUces2})
        ZavrsiNovBezGroup()

        txtKluc.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtKluc.Enter, AddressOf Pole_Enter
        AddHandler txtUces.Enter, AddressOf Pole_Enter1
        AddHandler txtUces2.Enter, AddressOf Pole_Enter1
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

    ''' <summary>
    ''' Popustot e procent: 0 do 100, vklucitelno (BazaCenPodgr.VoRed odbiva samo negativen).
    ''' </summary>
    Private Function ProvUces() As Boolean
        Dim Uces As Decimal = Konv.TxtVoDec(txtUces.Text)
        Dim Uces2 As Decimal = Konv.TxtVoDec(txtUces2.Text)
        If Uces < 0 OrElse Uces > 100 OrElse Uces2 < 0 OrElse Uces2 > 100 Then
            Msg.Kazi("nedozv-rabat", "")
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtKluc
    End Sub

    Protected Overrides Sub OdPocetok()
        MojCenPodg.Odnovo()
        MojCenPodg_DodeliOdObj()

        If txtKluc.Visible And txtKluc.Enabled Then Me.ActiveControl = txtKluc
    End Sub

    ''' <summary>
    ''' Redovite odat od StavkiCeni (Sifra, Ime, Iznos = Uces, Uces2); na krajot prazen red.
    ''' </summary>
    Private Sub MojCenPodg_DodeliOdObj() Handles MojCenPodg.DodeliOdObj
        Dim iMaxPos As Integer = -1
        Dim i As Integer

        If bInvert Then
            txtKluc.Text = MojCenPodg.TipKup
        Else
            txtKluc.Text = MojCenPodg.Sifra_Podg
        End If

        With MojCenPodg
            If .StavkiCeni Is Nothing Then
                Stavki = Nothing
            Else
                iMaxPos = UBound(.StavkiCeni)
                ReDim Stavki(iMaxPos)
                System.Array.Copy(.StavkiCeni, Stavki, iMaxPos + 1)
            End If
        End With

        With lstStavki
            .PocniCrtanje()
            .BrisiLista()
            For i = 0 To iMaxPos
                .DodajRedica(New String() {Stavki(i).Sifra, Konv.ObjVoStr(Stavki(i).Ime), _
                                           Convert.ToString(Stavki(i).Iznos), Convert.ToString(Stavki(i).Uces2)})
            Next
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function

    ''' <summary>
    ''' Gi vraka redovite so sifra vo StavkiCeni. Bez redovi StavkiCeni ostanuva kakov bese.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim BrRed As Integer = lstStavki.BrojNaRedici
        Dim i, j As Integer
        Dim Sifra As String

        GreskaProv.SetError(lstStavki, "")
        oForm.staPrv.Panels(0).Text = ""

        If BrRed > 0 Then
            ReDim Stavki(BrRed - 1)
            j = -1
            For i = 1 To BrRed
                Sifra = lstStavki.Pole("sifra", i).Trim
                If Sifra <> "" Then
                    j += 1
                    Stavki(j).Sifra = Sifra
                    Stavki(j).Ime = lstStavki.Pole("ime", i)
                    Stavki(j).Iznos = Konv.TxtVoDec(lstStavki.Pole("uces", i))
                    Stavki(j).Uces2 = Konv.TxtVoDec(lstStavki.Pole("uces2", i))
                End If
            Next
            ReDim Preserve Stavki(j)
            MojCenPodg.StavkiCeni = Stavki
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
        If bGridAktiven Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Klucot se zema pri Validated; TipKup/Sifra_Podg sami go podigaat objektot koga klucot e
    ''' kompleten.
    ''' </summary>
    Private Sub txtKluc_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKluc.Validated
        If bInvert Then
            MojCenPodg.TipKup = txtKluc.Text.Trim
            MaskCenPodgrInvert.TipKup = txtKluc.Text.Trim
        Else
            MojCenPodg.Sifra_Podg = txtKluc.Text.Trim
        End If
    End Sub

End Class
