' Lets the user split an account's given amount into distribution lines, each with an amount, a
' key, a data type and its code, an exclusion mark, a next key and a note, all edited in one
' row-based list. The constructor stores the incoming lines, the amount, and the account code and
' name. NacrtajEkran lays out the list and the summary boxes, and DrugoLoad loads the incoming
' lines and computes the Org and Art totals. Moving between rows retargets the data-code field for
' the row's type, recomputes the totals and checks the key against the type. Confirming copies the
' non-zero rows into StavkiPopolneti and closes the form, while F2 hands back the incoming lines
' unchanged and clears MozePotvrda; the shared SerVredn and NapolniVrednFinKluc turn lines into
' '|'-separated text and back.
Partial Public Class NorrelorGstFinKluc

    ''' <summary>
    ''' Incoming lines, kept as the same array reference the caller passed; DodatnoBezPotvrda hands
    ''' this reference back as the result.
    ''' </summary>
    Dim bacStavkiVlezni() As BazaTenokGstFinKluc.GstFinKlucSta  'forma vlez
    ''' <summary>
    ''' Result lines read through StavkiPopolneti; NapolniOdKontroli fills it with non-zero rows
    ''' only, and DodatnoBezPotvrda sets it to the incoming array.
    ''' </summary>
    Dim bacStavkiRez() As BazaTenokGstFinKluc.GstFinKlucSta     'forma rez

    ''' <summary>
    ''' Set True when one of the list's edit fields gets focus, so that MozePreviewNavig leaves
    ''' cursor keys to the list.
    ''' </summary>
    Dim bGridAktiven As Boolean = False

    Dim bZadadenIznos As Decimal
    Dim bKto As String
    Dim bImeKto As String
    ''' <summary>
    ''' Starts True and turns False only in DodatnoBezPotvrda; the caller reads it through
    ''' MozePotvrda.
    ''' </summary>
    Dim bMozePotvrda As Boolean = True

    Sub New(ByVal AktMoznost As String, ByVal gstStavki() As BazaTenokGstFinKluc.GstFinKlucSta, ByVal wZadadenIznos As Decimal, _
        ByVal wKto As String, ByVal wImeKto As String)

        MyBase.New("", AktMoznost)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Used only for display in NacrtajEkran; the totals are not compared with this amount.
        bZadadenIznos = wZadadenIznos
        bKto = wKto
        bImeKto = wImeKto

        bacStavkiVlezni = gstStavki     'kaj sebe go prima formata
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Dim iVeli As Integer = 11

        Dim wFont1 As New Font(TekProm.fontTek, iVeli)
        Dim wFont2 As New Font(TekProm.fontTek, iVeli)
        Dim wFont3 As New Font(TekProm.fontTek, iVeli)
        Dim wFontNum As New Font(TekProm.fontTekNum, iVeli)

        OpstiPodatociForma("meni-tar", 600, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        Me.Text = ""

        NovContainer(pnlLev)
        NovBezGroup()
        ' The account row shows code and name side by side in one bordered label, indented to x 70
        ' to line up with the amount label below it.
        DodPoleMe("konto", 90, lblKonto, lbltxtKonto)
        lblKonto.AutoSize = True
        With lbltxtKonto
            .Left = 70
            .TextAlign = ContentAlignment.MiddleLeft
            .BorderStyle = BorderStyle.FixedSingle
            .Text = bKto & "   " & bImeKto
        End With
        DodPoleMe("m-iznos", 10, lblGlkIznos, lbltxtGlkIznos)
        lblGlkIznos.AutoSize = True

        With lbltxtGlkIznos
            .Left = 70
            .TextAlign = ContentAlignment.MiddleRight
            .BorderStyle = BorderStyle.FixedSingle
            .Text = bZadadenIznos.ToString("0.00")
            .Font = New Font(TekProm.fontTekNum, 11.0!)
        End With

        txtSifra.Font = wFontNum
        txtImeKluc.Font = wFont2
        txtSifraSl.Font = wFontNum
        txtImeKlucSl.Font = wFont2
        txtIskluci.Font = wFont2
        txtTipPodatok.Font = wFontNum
        txtImeTipPodatok.Font = wFont2
        txtSifra_PodO.Font = wFontNum
        txtImePodO.Font = wFont2
        txtIznos.Font = wFontNum
        txtProcent.Font = wFontNum
        txtZabelKluc.Font = wFont2

        ' Editable list; each column added below is bound to one of the text boxes above, and the
        ' fonts were set first so the columns use them.
        lstStavki = New NasLstEd("qwe", 35, 80, 700, 260, Nothing, True, wFontNum, wFont2)

        lstStavki.MozeBrisenjeRed = True

        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True
            ' Column order must match the order of values in the row array built by
            ' PopolniSoVlezniPodatoci, and the column names are the keys later read back with
            ' Pole.
            .DodajKolona("Iznos", resTek.GetStrRob("m-iznos"), txtIznos, 120, False, Nothing)
            .DodajKolona("Sifra_Kluc", resTek.GetStrRob("m-klucsodrz"), txtSifra, 50, False, Nothing)
            .DodajKolona("ImeKluc", resTek.GetStrRob("m-klucrasp"), txtImeKluc, 150, True, Nothing)
            ' The type column runs TipPodatok_Izlez when it is left, so the description and the
            ' data-code lookup follow the typed type.
            .DodajKolona("TipPodatok", resTek.GetStrRob("m-tip"), txtTipPodatok, 60, False, AddressOf TipPodatok_Izlez)
            .DodajKolona("ImeTipPodatok", resTek.GetStrRob("m-opis"), txtImeTipPodatok, 120, True, Nothing)
            .DodajKolona("Sifra_Podatok", resTek.GetStrRob("Sifra"), txtSifra_PodO, 100, False, Nothing)
            .DodajKolona("ImePodatok", resTek.GetStrRob("Ime"), txtImePodO, 200, True, Nothing)
            .DodajKolona("Iskluci", resTek.GetStrRob("iskl"), txtIskluci, 50, False, Nothing)
            .DodajKolona("Sifra_KlucSl", resTek.GetStrRob("kluc2"), txtSifraSl, 50, False, Nothing)
            .DodajKolona("ImeKlucSl", resTek.GetStrRob("m-klucrasp"), txtImeKlucSl, 100, True, Nothing)
            .DodajKolona("ZabelKluc", resTek.GetStrRob("m-opis"), txtZabelKluc, 160, False, Nothing)
            ' Adds one empty row so that a new list starts with a row to type into.
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed gets the row index and returns False after it has rewritten an invalid
            ' key.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            ' Each of the five fields marks the grid as active when entered; see MozePreviewNavig.
            DodajHandleri()
            .Pocni()
        End With

        Me.Controls.AddRange(New Control() {lstStavki, _
                                            txtSifra, txtImeKluc, txtIznos, _
                                            txtTipPodatok, txtImeTipPodatok, _
                                            txtSifra_PodO, txtImePodO, _
                                            txtIskluci, txtSifraSl, txtImeKlucSl, txtZabelKluc})

        ZavrsiNovBezGroup()

        ' The summary area starts 4 pixels below the list, and the Art row sits 37 pixels under
        ' the Org row. The insert button and the help label are placed relative to the Art box.
        Dim iVisPomosName As Integer = lstStavki.Top + lstStavki.Height + 4

        Dim wFont As New Font(TekProm.fontTekNum, 11.0!)

        With lblSumaOrg
            .Location = New Point(12, iVisPomosName)
            .AutoSize = True
            .Font = wFont
            .Text = "Org"
        End With
        With lbltxtSumaOrg
            .Location = New Point(42, iVisPomosName)
            .Size = New Size(140, 30)
            .Font = wFont
            .BorderStyle = BorderStyle.FixedSingle
            .TextAlign = ContentAlignment.MiddleRight
        End With

        iVisPomosName = iVisPomosName + 37
        With lblSumaArt
            .Location = New Point(12, iVisPomosName)
            .AutoSize = True
            .Font = wFont
            .Text = "Art"
        End With
        With lbltxtSumaArt
            .Location = New Point(42, iVisPomosName)
            .Size = New Size(140, 30)
            .Font = wFont
            .BorderStyle = BorderStyle.FixedSingle
            .TextAlign = ContentAlignment.MiddleRight
        End With

        With cmdVmetniRed
            .Location = New Point(lbltxtSumaArt.Left + lbltxtSumaArt.Width + 20, iVisPomosName)
            .Size = New Size(120, 28)
            .Text = resTek.GetStrRob("cmd-vmetni-red")
            .TabStop = False
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With

        With lblHelp
            .Location = New Point(cmdVmetniRed.Left, cmdVmetniRed.Top + cmdVmetniRed.Height + 4)
            .AutoSize = True
            .Text = "Tip  1=org.ed, 2=region, 10=oblast, 11=segment, 12=grupa"
            .TabStop = False
            .BackColor = Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleLeft
        End With

        Me.Controls.AddRange(New Control() {lblSumaOrg, lbltxtSumaOrg, lblSumaArt, lbltxtSumaArt, cmdVmetniRed, lblHelp})

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        ' The list must be filled before PresmSumi runs, because PresmSumi reads the list's rows.
        Me.Width = 1270
        ForsirajNajlevoNajgore()
        Me.ActiveControl = txtIznos
        PopolniSoVlezniPodatoci()
        PresmSumi()
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifra.Enter, AddressOf Pole_Enter1
        AddHandler txtSifra_PodO.Enter, AddressOf Pole_Enter1
        AddHandler txtIznos.Enter, AddressOf Pole_Enter1
        AddHandler txtProcent.Enter, AddressOf Pole_Enter1
        AddHandler txtZabelKluc.Enter, AddressOf Pole_Enter1
    End Sub
    Protected Overrides Function MozePreviewNavig() As Boolean

        ' While the grid is active, the base form's preview navigation is turned off so that arrow
        ' keys stay inside the list.
        If bGridAktiven Then Return False 'pritisnat csr u ed.lista

        Return True
    End Function
    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica
        ' Retargets the data-code field for the new row's type before the totals are recomputed.
        TipPodatok_Izlez()

        PresmSumi()
    End Sub

    ''' <summary>
    ''' Row check for the list. A row whose amount is 0 passes unchecked. A key of 0 or less is
    ''' replaced with 1 and a message is shown. A key that doesn't fit the row's type is replaced
    ''' with the key suggested by Odgovara_Kluc_Filter. Example: key 5 with type 10 fails, so the
    ''' key becomes 101 and its name is looked up again. Both rewrite cases return False.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim iSifra As Integer
        Dim dIznos As Decimal = Konv.TxtVoDec(txtIznos.Text)
        Dim wPredlKluc As String = Nothing

        If dIznos = 0 Then Return True

        iSifra = Konv.TxtVoInt(txtSifra.Text)

        If iSifra <= 0 Then
            Msg.Kazi("mora_vnes_kluc_stavam")
            txtSifra.Text = "1"
            txtImeKluc.Text = BazaFKluc.ImeDaj(txtSifra.Text)
            Return False
        End If

        If Not Odgovara_Kluc_Filter(txtTipPodatok.Text, iSifra, wPredlKluc) Then
            Msg.Kazi("kluc_ne_odg_so_filter_stavam")
            txtSifra.Text = wPredlKluc
            txtImeKluc.Text = BazaFKluc.ImeDaj(wPredlKluc)
            Return False
        End If

        Return True
    End Function
    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    ''' <summary>
    ''' Sums the list's amounts into two totals by key, skipping zero amounts. Keys 1 to 99 go to
    ''' Org, and all others, including 0 and anything 100 and above, go to Art. Example: 100 on key
    ''' 5, 50 on key 120 and 30 on key 0 give Org 100.00 and Art 80.00.
    ''' </summary>
    Private Sub PresmSumi()
        Dim iBroj As Integer
        Dim i As Integer
        Dim dN As Decimal
        Dim iKl As Integer
        Dim dOrg As Decimal = 0, dArt As Decimal = 0

        iBroj = lstStavki.BrojNaRedici

        For i = 0 To iBroj - 1
            ' Pole takes 1-based row numbers, hence i + 1.
            dN = Konv.TxtVoDec(lstStavki.Pole("Iznos", i + 1).Trim)
            If dN = 0 Then Continue For
            iKl = Konv.TxtVoInt(lstStavki.Pole("Sifra_Kluc", i + 1).Trim)
            If iKl > 0 AndAlso iKl < 100 Then dOrg += dN Else dArt += dN
        Next

        lbltxtSumaOrg.Text = dOrg.ToString("0.00")
        lbltxtSumaArt.Text = dArt.ToString("0.00")
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the incoming lines. With no incoming array, the list keeps the single
    ''' empty row made in NacrtajEkran. Keys of 0 or less are shown empty, and names come from
    ''' lookups. The type name is taken with SrediKontrola False, so the data-code field is not
    ''' retargeted for each loaded row. Exceptions are reported in a message box.
    ''' </summary>
    Private Sub PopolniSoVlezniPodatoci()
        Dim i As Integer
        Dim redoj() As String
        Dim stSifraKluc, stImeKluc, stSifraKlucSl, stImeKlucSl As String
        Dim dIznos As Decimal, dProcent As Decimal
        Dim wRB As Integer
        Dim wTip, wImeTip, wSifraPodO, wImePodO, wISkl, wZabelKluc As String
        Dim iVkupNaGridovi As Integer

        Try
            'Populiranje na gridint so vlezni podatoci

            If bacStavkiVlezni Is Nothing Then Exit Sub

            lstStavki.PocniCrtanje()
            lstStavki.BrisiLista()

            iVkupNaGridovi = UBound(bacStavkiVlezni)

            For i = 0 To iVkupNaGridovi
                With bacStavkiVlezni(i)
                    wRB = .RbrStavka

                    If .Sifra_Kluc > 0 Then stSifraKluc = .Sifra_Kluc.ToString("0") Else stSifraKluc = ""

                    ' The name is looked up even for a key of 0, while the key cell itself stays
                    ' empty.
                    stImeKluc = BazaFKluc.ImeDaj(.Sifra_Kluc.ToString)

                    If .Sifra_Kl_Sleden > 0 Then stSifraKlucSl = .Sifra_Kl_Sleden.ToString("0") Else stSifraKlucSl = ""

                    stImeKlucSl = BazaFKluc.ImeDaj(.Sifra_Kl_Sleden.ToString)

                    dIznos = .Iznos
                    wTip = .Tip_Podatok

                    wImeTip = MapIme_Set_PodO(wTip, False)

                    wSifraPodO = .Sifra_Podatok
                    wImePodO = DajImePodatok(wTip, wSifraPodO)

                    dProcent = .ProcentKluc
                    wZabelKluc = .ZabelKluc
                    wISkl = .Iskluci
                End With

                redoj = {Konv.ObjVoStr(dIznos), stSifraKluc, stImeKluc, _
                         wTip, wImeTip, wSifraPodO, wImePodO, wISkl, stSifraKlucSl, stImeKlucSl, wZabelKluc}
                lstStavki.DodajRedica(redoj)
            Next

            ' A trailing empty row is left for new entries.
            lstStavki.DodajRedica()
            lstStavki.ZavrsiCrtanje()
            lstStavki.Pocni()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Confirm: the rows are collected before the form closes, so StavkiPopolneti is ready for the
    ''' caller.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()


        NapolniOdKontroli()
        ProbajPotvrda()
    End Sub
    ''' <summary>
    ''' Copies rows with a non-zero amount into bacStavkiRez and renumbers them from 1. The array is
    ''' first sized to the row count plus one, then trimmed to the number of rows kept. Example:
    ''' four rows with amounts 10, 0, 5, 0 give two elements, with RbrStavka 1 and 2. An empty list,
    ''' or one with only zero amounts, leaves a zero-length array rather than Nothing.
    ''' </summary>
    Public Sub NapolniOdKontroli()

        Dim i As Integer
        Dim iBroj, iBrojNe0 As Integer
        Dim dIznos As Decimal

        iBroj = lstStavki.BrojNaRedici

        ReDim bacStavkiRez(-1)

        If iBroj > 0 Then

            ReDim bacStavkiRez(iBroj)
            iBrojNe0 = -1
            For i = 0 To iBroj - 1
                dIznos = Konv.ObjVoDec(lstStavki.Pole("Iznos", i + 1).Trim)
                If dIznos = 0 Then Continue For
                iBrojNe0 += 1

                bacStavkiRez(iBrojNe0).RbrStavka = iBrojNe0 + 1
                bacStavkiRez(iBrojNe0).Sifra_Kluc = Konv.ObjVoInt(lstStavki.Pole("Sifra_Kluc", i + 1).Trim)
                bacStavkiRez(iBrojNe0).Iznos = dIznos
                bacStavkiRez(iBrojNe0).Tip_Podatok = lstStavki.Pole("TipPodatok", i + 1).Trim
                bacStavkiRez(iBrojNe0).Sifra_Podatok = lstStavki.Pole("Sifra_Podatok", i + 1).Trim
                bacStavkiRez(iBrojNe0).ZabelKluc = lstStavki.Pole("ZabelKluc", i + 1).Trim
                bacStavkiRez(iBrojNe0).Iskluci = lstStavki.Pole("Iskluci", i + 1).Trim
                bacStavkiRez(iBrojNe0).Sifra_Kl_Sleden = Konv.ObjVoInt(lstStavki.Pole("Sifra_KlucSl", i + 1).Trim)
            Next
            ReDim Preserve bacStavkiRez(iBrojNe0)
        End If

    End Sub
    Private Sub ProbajPotvrda()
        Me.Close()
    End Sub


    ''' <summary>
    ''' Maps a type code to its display name, and unknown codes give an empty string. With
    ''' SrediKontrola True, it also points txtSifra_PodO at that type's lookup table, with its code
    ''' length and txtImePodO as its name box. DajImePodatok resolves the same codes, so the two
    ''' lists of codes must be kept in step.
    ''' </summary>
    Private Function MapIme_Set_PodO(ByVal wPole As String, ByVal SrediKontrola As Boolean) As String
        Dim wRez As String
        If wPole = "1" Then
            wRez = "Org.Ed"
            If SrediKontrola Then
                txtSifra_PodO.CistNov("OrgEd", 10, txtImePodO, Nothing, False)
            End If
        ElseIf wPole = "2" Then
            wRez = "Region"
            If SrediKontrola Then
                txtSifra_PodO.CistNov("GrOrg", 6, txtImePodO, Nothing, True)
            End If
        ElseIf wPole = "13" Then  'pogrupa
            wRez = "Podgrupa"
            If SrediKontrola Then
                txtSifra_PodO.CistNov("Podgrupi", 6, txtImePodO, Nothing, False)
            End If
        ElseIf wPole = "12" Then  'grupa
            wRez = "Grupa"
            If SrediKontrola Then
                txtSifra_PodO.CistNov("Grupi", 3, txtImePodO, Nothing, False)
            End If
        ElseIf wPole = "11" Then 'segment
            wRez = "Segment"
            If SrediKontrola Then
                txtSifra_PodO.CistNov("PodOblast", 10, txtImePodO, Nothing, False)
            End If
        ElseIf wPole = "10" Then 'oblast
            wRez = "Oblast"
            If SrediKontrola Then
                txtSifra_PodO.CistNov("Oblast", 10, txtImePodO, Nothing, False)
            End If
        ElseIf wPole = "9" Then  'asortiman
            wRez = "Asortiman"
            If SrediKontrola Then
                txtSifra_PodO.CistNov("Asortiman", 10, txtImePodO, Nothing, False)
            End If
        Else
            wRez = ""
        End If

        Return wRez
    End Function
    ''' <summary>
    ''' Nothing until NapolniOdKontroli or DodatnoBezPotvrda has run.
    ''' </summary>
    Public ReadOnly Property StavkiPopolneti() As BazaTenokGstFinKluc.GstFinKlucSta()
        Get
            Return bacStavkiRez
        End Get
    End Property

    ''' <summary>
    ''' F2 leaves the form through the base class's exit without confirmation, and the key is marked
    ''' as handled.
    ''' </summary>
    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.F2 Then
            e.Handled = True
            IzleziBezPotvrda()
        End If
    End Sub

    ''' <summary>
    ''' When the form is left without confirmation, the result is the incoming array itself, so the
    ''' caller gets back what it passed in.
    ''' </summary>
    Protected Overrides Sub DodatnoBezPotvrda()
        bMozePotvrda = False
        bacStavkiRez = bacStavkiVlezni
    End Sub

    ''' <summary>
    ''' Lets the caller tell a confirmed close from an F2 exit.
    ''' </summary>
    Public ReadOnly Property MozePotvrda() As Boolean
        Get
            Return bMozePotvrda
        End Get
    End Property

    ''' <summary>
    ''' Writes each line as key:amount:type:code:exclude:nextkey:note followed by '|'. Keys of 0 or
    ''' less are written empty, and ':' and '|' are removed from the note only. Example: key 12,
    ''' amount 100.5, type 1, code 3, an empty exclude, next key 0 and note x give
    ''' 12:100.5:1:3:::x|. Nothing or an empty array gives an empty string.
    ''' </summary>
    Public Shared Function SerVredn(ByVal wwwacStavki() As BazaTenokGstFinKluc.GstFinKlucSta) As String
        '481200:12002750:11002750:21000802:3201|
        'wSer e vo forma kluc_iznos_tip_sifra
        'se prazni i ima '|' na krajot

        If wwwacStavki Is Nothing Then Return ""

        Dim i, iVkupNaGridovi As Integer
        Dim wwSerija As String = ""
        Dim wwSifraKluc As String
        Dim wwSifraKlucSl As String

        iVkupNaGridovi = wwwacStavki.Length

        For i = 0 To iVkupNaGridovi - 1
            With wwwacStavki(i)
                If .Sifra_Kluc <= 0 Then wwSifraKluc = "" Else wwSifraKluc = .Sifra_Kluc.ToString("0")
                If .Sifra_Kl_Sleden <= 0 Then wwSifraKlucSl = "" Else wwSifraKlucSl = .Sifra_Kl_Sleden.ToString("0")

                ' The amount uses Decimal.ToString with the current culture, and
                ' NapolniVrednFinKluc reads it back with Konv.TxtVoDec.
                wwSerija = wwSerija & wwSifraKluc & ":" & .Iznos.ToString & ":" & .Tip_Podatok & ":" & _
                .Sifra_Podatok & ":" & .Iskluci & ":" & wwSifraKlucSl & ":" & .ZabelKluc.Replace(":", "").Replace("|", "") & "|"
            End With
        Next

        Return wwSerija
    End Function

    ''' <summary>
    ''' Parses text made by SerVredn back into lines, writing from index 0 of the ByRef array and
    ''' growing it by one element for each accepted entry. Entries with fewer than 7 fields are
    ''' skipped. Text after the last '|', or an entry that begins directly with '|', ends parsing.
    ''' If no entry is accepted, the array is left as passed in. RbrStavka counts the accepted
    ''' entries from 1.
    ''' </summary>
    Public Shared Sub NapolniVrednFinKluc(ByVal wSer As String, ByRef wacFinKluc() As BazaTenokGstFinKluc.GstFinKlucSta)

        wSer = wSer.Trim

        Dim niza2() As String
        Dim iBrStavka As Integer = -1, k As Integer
        Dim ser As String = wSer

        Do Until ser = ""
            k = ser.IndexOf("|")
            If k > 0 Then
                Dim stavki As String = ser.Substring(0, k)
                ser = ser.Substring(k + 1)

                niza2 = stavki.Split(":"c)

                If niza2.Length >= 7 Then
                    iBrStavka += 1
                    ReDim Preserve wacFinKluc(iBrStavka)
                    With wacFinKluc(iBrStavka)
                        .RbrStavka = iBrStavka + 1
                        .Sifra_Kluc = Konv.TxtVoInt(niza2(0))
                        .Iznos = Konv.TxtVoDec(niza2(1))
                        .Tip_Podatok = niza2(2)
                        .Sifra_Podatok = niza2(3)
                        .Iskluci = niza2(4)
                        .Sifra_Kl_Sleden = Konv.TxtVoInt(niza2(5))
                        .ZabelKluc = niza2(6)
                    End With
                End If
            Else
                Exit Do
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Serves as the exit handler for the type column and as the row-change hook. It refreshes the
    ''' type description and retargets the data-code field, and it always returns True.
    ''' </summary>
    Private Function TipPodatok_Izlez() As Boolean

        txtImeTipPodatok.Text = MapIme_Set_PodO(txtTipPodatok.Text.Trim, True)

        Return True
    End Function

    ''' <summary>
    ''' Inserts a row at the list's current row, refreshes the list and puts focus back on the
    ''' amount field.
    ''' </summary>
    Private Sub cmdVmetniRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVmetniRed.Click
        lstStavki.InsertRedica(lstStavki.TekovnaRedica)
        lstStavki.OsveziOdLista()
        Me.ActiveControl = txtIznos
    End Sub

    ''' <summary>
    ''' Looks up the name of a data code in the table for its type, and unknown types give an empty
    ''' string. It is shared, so it needs no form instance.
    ''' </summary>
    Private Shared Function DajImePodatok(ByVal wPole As String, ByVal wSifra_Podatok As String) As String
        If wPole = "1" Then
            Return BazaOrgEd.ImeDaj(wSifra_Podatok)
        ElseIf wPole = "2" Then
            Return BazaGrOrg.ImeDaj(wSifra_Podatok)
        ElseIf wPole = "13" Then  'pogrupa
            Return BazaPodgrupi.ImeDaj(wSifra_Podatok)
        ElseIf wPole = "12" Then  'grupa
            Return BazaGrupi.ImeDaj(wSifra_Podatok)
        ElseIf wPole = "11" Then 'segment
            Return BazaPodOblast.ImeDaj(wSifra_Podatok)
        ElseIf wPole = "10" Then 'oblast
            Return BazaOblast.ImeDaj(wSifra_Podatok)
        ElseIf wPole = "9" Then 'asortiman
            Return BazaAsortiman.ImeDaj(wSifra_Podatok)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Checks a key against a type, and an empty type always fits. Keys 100 and above fit only
    ''' types 9 to 13; otherwise 1 is suggested. Keys 1 to 99 fit only types 1 and 2; otherwise 101
    ''' is suggested. Keys of 0 or less pass. Example: key 150 with type 2 fails and suggests 1.
    ''' wPredlKluc is set only when the result is False.
    ''' </summary>
    Private Shared Function Odgovara_Kluc_Filter(ByVal wTipPodatok As String, ByVal wSegaKluc As Integer, ByRef wPredlKluc As String) As Boolean
        If wTipPodatok.Trim = "" Then Return True

        If wSegaKluc >= 100 Then
            If wTipPodatok <> "9" AndAlso wTipPodatok <> "10" AndAlso wTipPodatok <> "11" _
            AndAlso wTipPodatok <> "12" AndAlso wTipPodatok <> "13" Then
                wPredlKluc = "1"
                Return False
            End If
        ElseIf wSegaKluc > 0 Then
            If wTipPodatok <> "1" AndAlso wTipPodatok <> "2" Then
                wPredlKluc = "101"
                Return False
            End If
        End If

        Return True
    End Function
End Class
