''' <summary>
''' Kako MaskCenPodgrKat (popusti na kupuvac po kategorija, podgrupa ili grupa, vrz BazaCenPodgrKat),
''' no so tri popusti po red: Uces, Uces2 i Uces3.
''' </summary>
Public Class MaskCenPodgr3Rab
    Inherits MaskOpst

    ''' <summary>
    ''' The data object behind the mask. Its DodeliOdObj event refills the grid, ProveriStavki
    ''' writes the edited rows back into its StavkiCeni, and the customer code is passed to it on
    ''' validation.
    ''' </summary>
    Private WithEvents MojCenPodg As BazaCenPodgrKat

    ''' <summary>
    ''' This is True after focus enters any grid editor and False after it enters the customer code
    ''' field. MozePreviewNavig uses it to block preview navigation while the grid is being edited.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    ''' <summary>
    ''' A working array of discount rows. It is filled from StavkiCeni when loading, and rebuilt
    ''' from the grid in ProveriStavki before being handed back to the object.
    ''' </summary>
    Private Stavki() As BazaCenPodgrKat.CenPodgrKat
    ''' <summary>
    ''' The code "1" or "2" selects the Drugo1 or Drugo2 lookup for the first column and hides the
    ''' subgroup and group columns. Any other value, including empty, uses Drugo7 and keeps all
    ''' three code columns.
    ''' </summary>
    Private bCenKomPodgrKojaPodel As String = TekParam.ZemiStr("CenKomPodgr_KojaPodel").Trim
    Private bVratiSitePodel As String = TekParam.ZemiStr("VratiSitePodel").Trim

    Public Sub New(ByVal LokObj As BazaCenPodgrKat, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MojCenPodg = LokObj

        ' The same parameter decides the lookup here and the visible columns in NacrtajEkran, so
        ' the two stay consistent.
        If bCenKomPodgrKojaPodel = "1" Then
            txtSifraKat = New TugaSifra("Drugo1", 4, lbltxtImeGen, Nothing)
        ElseIf bCenKomPodgrKojaPodel = "2" Then
            txtSifraKat = New TugaSifra("Drugo2", 4, lbltxtImeGen, Nothing)
        Else
            txtSifraKat = New TugaSifra("Drugo7", 4, lbltxtImeGen, Nothing)
        End If
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim NumFont As New Font(TekProm.fontTekNum, 12)
        Dim RegFont As New Font(TekProm.fontTek, 12)
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-ceni-podg", 570, TekProm.fontTekNum, 9, 890)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' Passes the same division choice and the VratiSitePodel setting to the data object.
        MojCenPodg.FlexPodelArt = bCenKomPodgrKojaPodel
        MojCenPodg.VratiSitePodel = bVratiSitePodel

        txtSifraKat.Font = NumFont
        txtSifraPodg.Font = NumFont
        txtSifraGr.Font = NumFont
        lbltxtImeGen.Font = RegFont
        txtRabat.Font = NumFont

        NovGroup(grboxOsn)
        DodPoleOpis("m-komint", 6, lblSifraKup, txtSifraKup, lblImeKup, 30)

        ZavrsiGroup(624)

        '------------------------


        NovBezGroup()

        lstStavki = New NasLstEd("cengr", 0, 75, 760, 410, Nothing, True, NumFont, RegFont)
        With lstStavki

            .PocniCrtanje()
            .SpecFontKoloni = True
            ' These are the default widths of the three code columns. A width of 0 is combined
            ' with the True flag for each column that is left out below.
            Dim srKatLSh As Integer = 100
            Dim srPodgLSh As Integer = 90
            Dim srGrLSh As Integer = 90
            Dim bVrOvaaKat As Boolean = False
            Dim bVrOvaaPodg As Boolean = False
            Dim bVrOvaaGr As Boolean = False
            ' SamoPodgrVoCen "D" takes precedence over the division parameter and leaves only the
            ' subgroup column. Otherwise, with code "1" or "2", only the first code column stays.
            If TekParam.SamoPodgrVoCen = "D" Then
                srKatLSh = 0
                srGrLSh = 0
                bVrOvaaGr = True
                bVrOvaaKat = True
            Else
                If bCenKomPodgrKojaPodel = "1" OrElse bCenKomPodgrKojaPodel = "2" Then
                    srPodgLSh = 0
                    srGrLSh = 0
                    bVrOvaaPodg = True
                    bVrOvaaGr = True
                End If

            End If
            '--------------------
            .DodajKolona("rabgr", modPrv.resTek.GetStrRob("rab-grupa"), txtSifraKat, srKatLSh, bVrOvaaKat, Nothing)
            .DodajKolona("podg", modPrv.resTek.GetStrRob("Podgrupa"), txtSifraPodg, srPodgLSh, bVrOvaaPodg, Nothing)
            .DodajKolona("gr", modPrv.resTek.GetStrRob("Grupa"), txtSifraGr, srGrLSh, bVrOvaaGr, Nothing)
            .DodajKolona("ime", modPrv.resTek.GetStrRob("m-ime"), lbltxtImeGen, 250, True, Nothing)
            .DodajKolona("rabat", modPrv.resTek.GetStrRob("mp-Uces"), txtRabat, 70, False, Nothing)
            .DodajKolona("rabat2", modPrv.resTek.GetStrRob("mp-Uces2"), txtRabat2, 70, False, Nothing)
            .DodajKolona("rabat3", modPrv.resTek.GetStrRob("mp-Uces3"), txtRabat3, 70, False, Nothing)
            ' Adds an empty row for new entries, as DodeliOdObj also does after loading.
            .DodajRedica()
            .ZavrsiCrtanje()

            ' When a row is left, OdiVoNovRed is called; returning False keeps the cursor in that
            ' row.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
        End With
        DodajHandleri()
        lstStavki.Pocni()
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstStavki, Me.txtSifraKat, Me.txtSifraPodg, Me.txtSifraGr,
                                        Me.lbltxtImeGen, Me.txtRabat, Me.txtRabat2, Me.txtRabat3})
        ZavrsiNovBezGroup()
        txtSifraKup.DelOdKluc = True
    End Sub

    ''' <summary>
    ''' Attaches to the txtSifraKat that the constructor created, so the handler follows the chosen
    ''' lookup.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifraKup.Enter, AddressOf Pole_Enter
        AddHandler txtSifraKat.Enter, AddressOf Pole_Enter1
        AddHandler txtSifraPodg.Enter, AddressOf Pole_Enter1
        AddHandler txtSifraGr.Enter, AddressOf Pole_Enter1
        AddHandler txtRabat.Enter, AddressOf Pole_Enter1
        AddHandler txtRabat2.Enter, AddressOf Pole_Enter1
        AddHandler txtRabat3.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Validates a row before it is left. Filled code columns are counted: two or more, such as
    ''' category "05" with subgroup "12", gives the message and False. Zero codes clear all three
    ''' discounts, so an empty row passes the range check as zeros.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean

        Dim iBrPrioritet As Integer = 0

        If txtSifraKat.Text.Trim <> "" Then
            iBrPrioritet += 1
        End If
        If txtSifraPodg.Text.Trim <> "" Then
            iBrPrioritet += 1
        End If

        If txtSifraGr.Text.Trim <> "" Then
            iBrPrioritet += 1
        End If

        If iBrPrioritet > 1 Then
            Msg.Kazi("samo-edna-kat", "")
            Return False
        ElseIf iBrPrioritet = 0 Then
            txtRabat.Text = ""
            txtRabat2.Text = ""
            txtRabat3.Text = ""
        End If

        ' Sekoj od trite popusti e od 0 do 100, vklucitelno.
        For Each cWt As Decimal In New Decimal() {Konv.TxtVoDec(txtRabat.Text), Konv.TxtVoDec(txtRabat2.Text), Konv.TxtVoDec(txtRabat3.Text)}
            ' Every discount is checked, so a value of 100.5 in Uces3 alone stops the row even
            ' when Uces and Uces2 are valid.
            If cWt < 0 OrElse cWt > 100 Then
                Msg.Kazi("nedozv-rabat", "")
                Return False
            End If
        Next

        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifraKup
    End Sub

    ''' <summary>
    ''' Resets the object and reloads the grid by calling the event handler directly.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojCenPodg.Odnovo()
        MojCenPodg_DodeliOdObj()

        If txtSifraKup.Visible And txtSifraKup.Enabled Then Me.ActiveControl = txtSifraKup
    End Sub

    ''' <summary>
    ''' Fills the grid from the object's StavkiCeni. When StavkiCeni is Nothing, iMaxPos stays -1,
    ''' the loop is skipped and only the empty entry row appears.
    ''' </summary>
    Private Sub MojCenPodg_DodeliOdObj() Handles MojCenPodg.DodeliOdObj

        Dim iMaxPos As Integer = -1

        Dim iPosVoGr As Integer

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

            Dim arrS() As String
            Dim sArtPodel As String

            Dim sPodgrPodel As String
            Dim sGrPodel As String
            Dim sRabatPodel As String
            For iPosVoGr = 0 To iMaxPos
                sArtPodel = ""
                sPodgrPodel = ""
                sGrPodel = ""
                ' Tip_Podelba puts the single code into its column: "A" into the first, "B" into
                ' subgroup, "C" into group. Any other type leaves all three empty while still
                ' showing the name and discounts. This is the reverse of the mapping in
                ' ProveriStavki.
                If Stavki(iPosVoGr).Tip_Podelba = "A" Then
                    sArtPodel = Stavki(iPosVoGr).Podelba_Art
                ElseIf Stavki(iPosVoGr).Tip_Podelba = "B" Then
                    sPodgrPodel = Stavki(iPosVoGr).Podelba_Art
                ElseIf Stavki(iPosVoGr).Tip_Podelba = "C" Then
                    sGrPodel = Stavki(iPosVoGr).Podelba_Art
                End If

                arrS = New String() {sArtPodel, _
                                     sPodgrPodel, _
                                    sGrPodel, _
                                       Konv.ObjVoStr(Stavki(iPosVoGr).Ime_Podelba_Art), _
                                        Convert.ToString(Stavki(iPosVoGr).Uces), _
                                        Convert.ToString(Stavki(iPosVoGr).Uces2), _
                                        Convert.ToString(Stavki(iPosVoGr).Uces3)}
                .DodajRedica(arrS)
            Next
            ' The trailing empty row is added, and drawing finishes and editing starts without
            ' moving focus into the grid.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    ''' <summary>
    ''' ProveriStavki always returns True, so this check never blocks the action.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return ProveriStavki()
    End Function

    ''' <summary>
    ''' Rebuilds StavkiCeni from grid rows 1 to BrojNaRedici. When the grid has no rows, StavkiCeni
    ''' on the object is left unchanged.
    ''' </summary>
    Private Function ProveriStavki() As Boolean

        Dim BrRedVoGr As Integer

        Dim iMaxInd As Integer

        Dim BrRed As Integer = lstStavki.BrojNaRedici

        GreskaProv.SetError(lstStavki, "")
        oForm.staPrv.Panels(0).Text = ""

        ' The starting capacity is indexes 0 to 500; it is trimmed to the rows actually kept at
        ' the end.
        Dim iMaxStvPod As Integer = 500
        ReDim Stavki(iMaxStvPod)
        If BrRed > 0 Then

            iMaxInd = -1

            Dim sArtPodel As String
            Dim sTipPodel As String
            Dim sKatPodel As String
            Dim sPodgrPodel As String
            Dim sGrPodel As String
            Dim sRabatPodel As Decimal
            Dim sRabat2Podel As Decimal
            Dim sRabat3Podel As Decimal


            For BrRedVoGr = 1 To BrRed
                sKatPodel = lstStavki.Pole("rabgr", BrRedVoGr).Trim
                sPodgrPodel = lstStavki.Pole("podg", BrRedVoGr).Trim
                sGrPodel = lstStavki.Pole("gr", BrRedVoGr).Trim
                sRabatPodel = Konv.ObjVoDec(lstStavki.Pole("rabat", BrRedVoGr))
                sRabat2Podel = Konv.ObjVoDec(lstStavki.Pole("rabat2", BrRedVoGr))
                sRabat3Podel = Konv.ObjVoDec(lstStavki.Pole("rabat3", BrRedVoGr))
                ' Se cuvaat redovite so barem eden popust nad 0 i so sifra.
                If sRabatPodel > 0 OrElse sRabat2Podel > 0 OrElse sRabat3Podel > 0 Then
                    If sKatPodel <> "" OrElse sPodgrPodel <> "" OrElse sGrPodel <> "" Then
                        iMaxInd += 1
                        ' Capacity doubles when it is exceeded. The 502nd kept row (index 501)
                        ' grows the array to 0..1000.
                        If iMaxInd > iMaxStvPod Then
                            iMaxStvPod = iMaxStvPod * 2
                            ReDim Preserve Stavki(iMaxStvPod)
                        End If
                        sArtPodel = ""
                        sTipPodel = ""
                        ' The first non-empty code wins, in the order category, subgroup, group.
                        ' For example, subgroup "12" with discounts 5, 0, 0 is stored as type "B",
                        ' code "12", Uces 5.
                        If sKatPodel <> "" Then
                            sArtPodel = sKatPodel
                            sTipPodel = "A"
                        ElseIf sPodgrPodel <> "" Then
                            sArtPodel = sPodgrPodel
                            sTipPodel = "B"
                        ElseIf sGrPodel <> "" Then
                            sArtPodel = sGrPodel
                            sTipPodel = "C"
                        End If
                        Stavki(iMaxInd).Uces = sRabatPodel
                        Stavki(iMaxInd).Tip_Podelba = sTipPodel
                        Stavki(iMaxInd).Podelba_Art = sArtPodel
                        ' ParamN1-3 ovaa maska ne gi pokazuva i gi zapisuva kako 0.
                        Stavki(iMaxInd).Uces2 = sRabat2Podel
                        Stavki(iMaxInd).Uces3 = sRabat3Podel
                        Stavki(iMaxInd).ParamN1 = 0
                        Stavki(iMaxInd).ParamN2 = 0
                        Stavki(iMaxInd).ParamN3 = 0

                    End If
                End If
            Next

            ' With no rows kept, iMaxInd is -1 and this yields an empty array rather than Nothing.
            ReDim Preserve Stavki(iMaxInd)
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

    ''' <summary>
    ''' Preview navigation is allowed until focus enters a grid editor, and again after it returns
    ''' to the customer code field.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean

        If bGridAktiven Then
            Return False
        End If

        Return True

    End Function


    ''' <summary>
    ''' The trimmed code goes both back into the field and into the object's Sifra_Kup.
    ''' </summary>
    Private Sub txtSifraKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraKup.Validated
        txtSifraKup.Text = txtSifraKup.Text.Trim
        MojCenPodg.Sifra_Kup = txtSifraKup.Text
    End Sub

End Class
