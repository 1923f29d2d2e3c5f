''' <summary>
''' Edits a distance-based price scale for one vehicle type as a two-column grid of kilometre limits
''' and prices, held by the business object as StavkiCen. On load, a stored limit of 999999 is shown
''' as "&gt;" followed by the previous row's limit. If the object's list is empty, the grid is
''' prefilled with limits from the SkalaCenVidVoz parameter. On accept, ProveriStavki turns any
''' limit containing "&gt;" back into 999999 and writes the rows to the object. Each row change
''' calls the object's ForsCepnat.
''' </summary>
Public Class MaskCenVidVoz
    Inherits MaskOpst
    Private WithEvents MojCenovnik As BazaCenVidVoz
    Private bGridAktiven As Boolean = False
    Private sPoraka As String = ""
    ''' <summary>
    ''' Comma-separated kilometre limits from a parameter, used only as default first-column values
    ''' when the object has an empty list.
    ''' </summary>
    Private SkalaCenovnik() As String = Split(TekParam.ZemiStr("SkalaCenVidVoz"), ",")

    Public Sub New(ByVal LokObj As BazaCenVidVoz, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MojCenovnik = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim NumFont As New Font(TekProm.fontTekNum, 10)
        Dim RegFont As New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 620)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        DodPoleOpis("mp-vozilo", 15, lblSifra_Vid_Voz, txtSifra_Vid_Voz, lblImeVidVoz, 30)
        ZavrsiGroup(580)
        '------------------------
        NovBezGroup()
        lstStavki = New NasLstEd("trosoci", 180, 80, 220, 200, Nothing, True, NumFont, NumFont)
        lstStavki.MozeBrisenjeRed = True
        With lstStavki
            .PocniCrtanje()
            .DodajKolona("km", modPrv.resTek.GetStrRob("kr-km"), txtKM, 80, True, Nothing)
            .DodajKolona("cena", modPrv.resTek.GetStrRob("m-cena"), txtCena, 80, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
        End With
        DodajHandleri()
        lstStavki.Pocni()
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstStavki, Me.txtCena, Me.txtKM})
        txtSifra_Vid_Voz.DelOdKluc = True
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifra_Vid_Voz.Enter, AddressOf Pole_Enter
        AddHandler txtKM.Enter, AddressOf Pole_Enter1
        AddHandler txtCena.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_Vid_Voz
    End Sub

    Protected Overrides Sub OdPocetok()
        MojCenovnik.Odnovo()
        MojCenovnik_DodeliOdObj()
        Me.ActiveControl = txtSifra_Vid_Voz
    End Sub

    Private Sub MojCenovnik_DodeliOdObj() Handles MojCenovnik.DodeliOdObj

        Dim i As Integer
        Dim iMax As Integer
        Dim iMaxSkala As Integer = UBound(SkalaCenovnik)
        Dim sKMVdCen As String = ">"
        With lstStavki
            .PocniCrtanje()
            .BrisiLista()
            ' A Nothing list adds no rows at all, not even the default scale; only an empty array
            ' (UBound -1) uses SkalaCenovnik.
            If MojCenovnik.StavkiCen Is Nothing = False Then
                iMax = UBound(MojCenovnik.StavkiCen)
                If iMax <> -1 Then
                    For i = 0 To iMax
                        ' Captures the second-to-last limit for an open-ended last row: stored 50,
                        ' 100, 999999 displays 50, 100, ">100". A 999999 before that row shows
                        ' only ">".
                        If i = iMax - 1 Then sKMVdCen = ">" & Konv.ObjVoStr(MojCenovnik.StavkiCen(i).KM)
                        .DodajRedica(New String() {Replace(Konv.ObjVoStr(MojCenovnik.StavkiCen(i).KM), "999999", sKMVdCen), _
                                                   Konv.ObjVoStr(MojCenovnik.StavkiCen(i).Cena)})
                    Next i
                Else
                    For i = 0 To iMaxSkala
                        .DodajRedica(New String() {SkalaCenovnik(i), ""})
                    Next i
                End If
            End If
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With

    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function

    ''' <summary>
    ''' Keeps every grid row with a non-empty limit, in grid order, and always returns True.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim i As Integer

        Dim iMaxInd As Integer

        Dim NovaSt() As BazaCenVidVoz.StCenovnik

        Dim BrRed As Integer = lstStavki.BrojNaRedici
        Dim cWt As Decimal = 0

        GreskaProv.SetError(lstStavki, "")

        ReDim NovaSt(-1)

        If BrRed > 0 Then
            ' BrRed + 1 slots suffice, since at most BrRed rows are kept.
            ReDim NovaSt(BrRed)

            iMaxInd = -1
            For i = 0 To (BrRed - 1)
                If lstStavki.Pole("km", i + 1).Trim <> "" Then
                    iMaxInd += 1
                    With NovaSt(iMaxInd)
                        .Cena = Konv.TxtVoDec(lstStavki.Pole("cena", i + 1))
                        ' Any ">" in the limit marks the open-ended row and stores 999999,
                        ' reversing the display form set in MojCenovnik_DodeliOdObj.
                        If InStr(lstStavki.Pole("km", i + 1), ">") > 0 Then
                            .KM = 999999
                        Else
                            .KM = Konv.TxtVoInt(lstStavki.Pole("km", i + 1))
                        End If
                    End With
                End If
            Next i
            ' With no filled limits this leaves an empty array; with no grid rows StavkiCen is
            ' left unchanged.
            ReDim Preserve NovaSt(iMaxInd)

            MojCenovnik.StavkiCen = NovaSt

        End If

        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Returns False while a grid editor had the last focus.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The code is passed to the object as typed, without trimming.
    ''' </summary>
    Private Sub txtSifra_Vid_Voz_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Vid_Voz.Validated
        MojCenovnik.Sifra_VidVoz = txtSifra_Vid_Voz.Text
    End Sub

    Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica

    End Sub

    ''' <summary>
    ''' Calls ForsCepnat on every row change and never refuses the change.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojCenovnik.ForsCepnat()
        Return True
    End Function


    ''' <summary>
    ''' Four menu keys for the left-side menu of this form.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-vnes_vidvozila", _
                             "a-cen_vidvozila", _
                             "a-preg_vidvozila", _
                             "a-pregC_vidvozila"}

    End Function

End Class
