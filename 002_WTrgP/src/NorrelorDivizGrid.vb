' Shows a grid for spreading one given amount across division rows, each with a percentage, an
' amount and up to three optional cost codes, and reports the result back as one encoded string.
' Input rows arrive through the constructor. NacrtajEkran builds the grid, and DrugoLoad fills it
' with those rows. Leaving a percent or amount cell recalculates the other from bZadadenIznos.
' PresmSumite keeps the distributed and remaining totals current after each row change.
' IzvrsiPrikaz validates the rows before closing, and the caller then reads MozePotvrda and
' SerVrednPoDivizii.
Option Strict Off
Option Explicit On 

Partial Public Class NorrelorDivizGrid

    Private WithEvents bTimer As Timer

    Private WithEvents lstStavki As NasLstEd
    ''' <summary>
    ''' Set True by Pole_Enter1 whenever a grid editor gets focus; MozePreviewNavig reads it.
    ''' </summary>
    Dim bGridAktiven As Boolean = False
    Dim bIznosFormat As String

    Dim lblZbir As New Label
    Public lbltxtZbir As New NumTextBox
    Dim lblZadadeno As New Label
    Public lbltxtZadadeno As New NumTextBox
    Dim lblOstatok As New Label
    Public lbltxtOstatok As New NumTextBox

    Dim lblHelp As New Label
    Dim lbltxtHelp As New Label
    Dim lblOpisHelp As New Label
    Dim lblHelp2 As New Label
    Dim lbltxtHelp2 As New Label
    Dim lblOpisHelp2 As New Label

    Dim lblIznosStavka As New Label
    Dim lbltxtIznosStavka As New Label

    Dim txtImeDiv As New OpstTextBox
    Private WithEvents txtSifDiv As New TugaSifra("Divizii", txtImeDiv, Nothing, False)
    Private WithEvents txtIznos As New NumTextBox
    Private WithEvents txtProcDiv As New NumTextBox
    Dim txtImeTrosM As New OpstTextBox
    Dim txtImeTrosV As New OpstTextBox
    Private WithEvents txtSifTrosM As New TugaSifra("TrosokMesto", txtImeTrosM, Nothing, False)
    Private WithEvents txtSifTrosV As New TugaSifra("TrosokVid", txtImeTrosV, Nothing, False)
    Dim txtImeTrosDrug As New OpstTextBox
    Private WithEvents txtSifTrosDrug As New TugaSifra("Trosok4Tip", txtImeTrosDrug, Nothing, False)

    ''' <summary>
    ''' The total to distribute; every percentage and remainder is computed against it.
    ''' </summary>
    Dim bZadadenIznos As Decimal
    ''' <summary>
    ''' Rows passed in by the caller; may be Nothing, in which case the grid starts empty.
    ''' </summary>
    Dim bacDivizSoVredn() As BazaDivizii.DivizStr
    ''' <summary>
    ''' Stays True unless DodatnoBezPotvrda runs, so the caller can tell a confirmed close from an
    ''' unconfirmed one.
    ''' </summary>
    Dim bMozePotvrda As Boolean = True
    ''' <summary>
    ''' Cell values captured on entry, so that exit handlers recalculate only when the user changed
    ''' the value.
    ''' </summary>
    Dim bBeseIznos, bBeseProcDiv As Decimal
    ''' <summary>
    ''' Each flag is compared with "D"; any one being "D" makes ImaDodKoloni True and widens the
    ''' form.
    ''' </summary>
    Dim bSoTros, bDaliVidTros, bDaliRazniTros As String

    ''' <summary>
    ''' Set by AnalizaVlezniTrosoci when some input row already carries that cost code, so its
    ''' column is shown even if the matching flag is not "D".
    ''' </summary>
    Dim bImaVlezniTros, bImaVlezniVidTros, bImaVlezniRazniTros As Boolean

    Public Sub New(ByVal AktMoznost As String, ByVal wacDivizSoVredn() As BazaDivizii.DivizStr, ByVal wIznosStavka As Decimal, ByVal SoTros As String, ByVal DaliVidTros As String, ByVal DaliRazniTros As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
        bZadadenIznos = wIznosStavka
        bacDivizSoVredn = wacDivizSoVredn
        Me.bSoTros = SoTros
        Me.bDaliVidTros = DaliVidTros
        Me.bDaliRazniTros = DaliRazniTros
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        Dim bIznosFont As Integer = 11
        Dim bFontProp As Font = New Font(fontTek, bIznosFont)
        Dim bFontTxt As Font = New Font(fontTek, bIznosFont)
        Dim bFontTxtNum As Font = New Font(fontTekNum, bIznosFont)

        ' Must run before the columns are added below, because its flags decide which cost columns
        ' are visible.
        AnalizaVlezniTrosoci()

        OpstiPodatociForma("", 350, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)
        Me.Text = ""

        NovContainer(Me.pnlLev)
        NovBezGroup()

        lblOpisHelp.Text = "izramni preku tekovno pole"
        lblOpisHelp.Font = New Font(fontTek, 10, FontStyle.Regular)

        DodPoleMe("kniz-vo-nalog", 8, lblZadadeno, lbltxtZadadeno)
        DodPoleMeDesno("raspredeleno", 8, lblZbir, lbltxtZbir)

        DodLabelaMe("prazen", lblHelp)
        lblHelp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        lblHelp.Font = New Font(fontTek, 11, FontStyle.Regular)
        lblHelp.Text = "so * (zvezda) izramni preku tekovna linija"

        DodPoleMeDesno("neraspredeleno", 8, lblOstatok, lbltxtOstatok)
        DodLabelaMe("prazen", lblHelp2)
        lblHelp2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        lblHelp2.Font = New Font(fontTek, 11, FontStyle.Regular)
        lblHelp2.Text = " /  za brza potvrda"

        txtSifDiv.Font = bFontTxtNum
        txtImeDiv.Font = bFontTxt

        ' For one specific value of TekParam.ImePret, the name column uses the numeric font
        ' instead.
        If TekParam.ImePret = "ELNEZO" Then
            txtImeDiv.Font = New Font(fontTekNum, txtImeDiv.Font.Size)
        End If

        txtIznos.Font = bFontTxtNum

        txtProcDiv.Font = bFontTxtNum
        txtSifTrosM.Font = bFontTxtNum
        txtImeTrosM.Font = bFontTxt
        txtSifTrosV.Font = bFontTxtNum
        txtImeTrosV.Font = bFontTxt
        txtSifTrosDrug.Font = bFontTxtNum
        txtImeTrosDrug.Font = bFontTxt

        Dim wSirIzn As Integer = 540
        Dim wSirSif, wSirPom As Integer
        Dim wSkokaj As Boolean

        Dim wSirImeSt As Integer = 200
        ' With extra columns, the grid widens from 540 to 1100 and the division name column
        ' narrows from 200 to 160.
        If ImaDodKoloni() Then
            wSirIzn += 560
            wSirImeSt = 160
        End If

        lstStavki = New NasLstEd("qwe", 5, 90, wSirIzn, 345, Nothing, True, bFontTxtNum, bFontTxtNum)
        lstStavki.MozeBrisenjeRed = True


        ' Each header label uses the alternate mask name with the "#nekod#" marker removed if that
        ' marker is present; otherwise it falls back to the resource string.
        Dim wLabSifDiv As String = AltIm.NajdiOpcImeMaska("skr-diviz")
        If InStr(wLabSifDiv, "#nekod#") > 0 Then
            wLabSifDiv = Replace(AltIm.NajdiOpcImeMaska("skr-diviz"), "#nekod#", "")
        Else
            wLabSifDiv = resTek.GetStrRob("skr-diviz")
        End If

        Dim wLabSifTrosM As String = AltIm.NajdiOpcImeMaska("m-imetrosm")
        If InStr(wLabSifTrosM, "#nekod#") > 0 Then
            wLabSifTrosM = Replace(AltIm.NajdiOpcImeMaska("m-imetrosm"), "#nekod#", "")
        Else
            wLabSifTrosM = resTek.GetStrRob("m-imetrosm")
        End If
        Dim wLabSifTrosV As String = AltIm.NajdiOpcImeMaska("m-imetrosv")
        If InStr(wLabSifTrosV, "#nekod#") > 0 Then
            wLabSifTrosV = Replace(AltIm.NajdiOpcImeMaska("m-imetrosv"), "#nekod#", "")
        Else
            wLabSifTrosV = resTek.GetStrRob("m-imetrosv")
        End If
        Dim wLabSifDrug As String = AltIm.NajdiOpcImeMaska("ime4tros")
        If InStr(wLabSifDrug, "#nekod#") > 0 Then
            wLabSifDrug = Replace(AltIm.NajdiOpcImeMaska("ime4tros"), "#nekod#", "")
        Else
            wLabSifDrug = resTek.GetStrRob("ime4tros")
        End If

        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True

            ' The order of columns here must match the 10-element row array built in
            ' PopolniSoVlezniPodatoci.
            .DodajKolona("sifdiv", wLabSifDiv, txtSifDiv, 70, _
            False, AddressOf txtSifDiv_Izlez)

            .DodajKolona("imediv", resTek.GetStrRob("Ime"), txtImeDiv, wSirImeSt, True)

            .DodajKolona("procdiv", "%", txtProcDiv, 70, _
              False, AddressOf txtProcDiv_Izlez, AddressOf txtProcDiv_Vlez)
            .DodajKolona("iznosdiv", resTek.GetStrRob("m-iznos"), txtIznos, 110, _
            False, AddressOf txtIznos_Izlez, AddressOf txtIznos_Vlez)

            ' SetSirini writes the code column width into wSirPom and the name column width into
            ' wSirSif; a hidden pair gets width 0 and is skipped during navigation.
            If bImaVlezniTros OrElse bSoTros = "D" Then
                SetSirini(True, wSirPom, wSirSif, wSkokaj)
            Else
                SetSirini(False, wSirPom, wSirSif, wSkokaj)
            End If
            .DodajKolona("siftm", resTek.GetStrRob("m-imetrosm"), txtSifTrosM, wSirPom, wSkokaj)
            .DodajKolona("imetm", wLabSifTrosM, txtImeTrosM, wSirSif, True)

            If bImaVlezniVidTros OrElse bDaliVidTros = "D" Then
                SetSirini(True, wSirPom, wSirSif, wSkokaj)
            Else
                SetSirini(False, wSirPom, wSirSif, wSkokaj)
            End If
            .DodajKolona("siftv", resTek.GetStrRob("m-imetrosv"), txtSifTrosV, wSirPom, wSkokaj)
            .DodajKolona("imetv", wLabSifTrosV, txtImeTrosV, wSirSif, True)

            If bImaVlezniRazniTros OrElse bDaliRazniTros = "D" Then
                SetSirini(True, wSirPom, wSirSif, wSkokaj)
            Else
                SetSirini(False, wSirPom, wSirSif, wSkokaj)
            End If
            .DodajKolona("sifdrug", resTek.GetStrRob("drugtros"), txtSifTrosDrug, wSirPom, wSkokaj)
            .DodajKolona("imedrug", wLabSifDrug, txtImeTrosDrug, wSirSif, True)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed is called back before the cursor leaves a row and can veto the move.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            DodajHandleriGlavni()
            .Pocni()
        End With

        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstStavki, Me.txtSifDiv, Me.txtImeDiv, Me.txtIznos, Me.txtProcDiv, Me.txtSifTrosM, Me.txtImeTrosM, Me.txtSifTrosV, Me.txtImeTrosV, Me.txtSifTrosDrug, Me.txtImeTrosDrug})

        ZavrsiNovBezGroup()
        NovContainer(Me.pnlDesen)
        DefContainer()

        Me.ActiveControl = txtSifDiv

    End Sub

    ''' <summary>
    ''' Visible gives 70 for the first ByRef width and 160 for the second, without skipping; hidden
    ''' gives 0 and 0 with skipping.
    ''' </summary>
    Private Sub SetSirini(ByVal Vidliva As Boolean, ByRef wSegaSirSif As Integer, ByRef wSegaSirIme As Integer, ByRef wSegaSkokaj As Boolean)
        If Vidliva Then
            wSegaSirSif = 70
            wSegaSirIme = 160
            wSegaSkokaj = False
        Else
            wSegaSirSif = 0
            wSegaSirIme = 0
            wSegaSkokaj = True
        End If
    End Sub
    Private Sub DodajHandleriGlavni()
        AddHandler txtSifDiv.Enter, AddressOf Pole_Enter1

        AddHandler txtIznos.Enter, AddressOf Pole_Enter1
        AddHandler txtProcDiv.Enter, AddressOf Pole_Enter1
        AddHandler txtSifTrosM.Enter, AddressOf Pole_Enter1
        AddHandler txtSifTrosV.Enter, AddressOf Pole_Enter1
        AddHandler txtSifTrosDrug.Enter, AddressOf Pole_Enter1
    End Sub


    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Returns False while a grid editor has focus, so the base form's navigation does not take
    ''' over the grid's keys.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica
        PresmSumite()
    End Sub

    ''' <summary>
    ''' A row with no division code may always be left. Otherwise its amount must pass IstZnak
    ''' against the total, or the move is refused with a message.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        If txtSifDiv.Text.Trim() = "" Then
            Return True
        End If
        If Not IstZnak(Konv.TxtVoDec(txtIznos.Text), bZadadenIznos) Then
            Msg.Kazi("ist-znak-so-dok")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Widens the form by 540 when cost columns exist, and then by 165 in every case.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        If ImaDodKoloni() Then
            Me.Width = Me.Width + 540
        End If
        lbltxtZbir.PostaviFormat(0, 2, 1000000000D, bIznosFormat)
        ForsirajNajlevoNajgore()
        Dim wFontProp As Font = New Font(fontTek, 10)
        Dim wFontTxtNum As Font = New Font(fontTekNum, 10)

        With lbltxtZadadeno
            .ReadOnly = True
            .TabStop = False
        End With
        lblZadadeno.Font = wFontProp

        With lbltxtZbir
            .ReadOnly = True
            .TabStop = False
        End With
        lblZbir.Font = wFontProp

        With lbltxtOstatok
            .ReadOnly = True
            .TabStop = False
        End With
        lblOstatok.Font = wFontProp

        ' The total is shown first, then the remainder is computed while the grid is still empty,
        ' and the input rows are loaded afterwards.
        lbltxtZadadeno.Text = bZadadenIznos.ToString(bIznosFormat)
        PresmSumite()
        PopolniSoVlezniPodatoci()


        Me.Width = Me.Width + 165
    End Sub


    ''' <summary>
    ''' Scans every input row once; each flag becomes True at the first row with a non-blank code of
    ''' that kind.
    ''' </summary>
    Private Sub AnalizaVlezniTrosoci()
        If bacDivizSoVredn Is Nothing Then
            Exit Sub
        End If
        Dim wGoren As Integer = UBound(bacDivizSoVredn)
        Dim i As Integer
        For i = 0 To wGoren
            If Not bImaVlezniTros AndAlso bacDivizSoVredn(i).Sifra_TrosM.Trim <> "" Then
                bImaVlezniTros = True
            End If
            If Not bImaVlezniVidTros AndAlso bacDivizSoVredn(i).Sifra_TrosV.Trim <> "" Then
                bImaVlezniVidTros = True
            End If
            If Not bImaVlezniRazniTros AndAlso bacDivizSoVredn(i).Sifra_Drug.Trim <> "" Then
                bImaVlezniRazniTros = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the input rows. A zero amount is shown blank, and a percent is shown
    ''' only when both the amount and the total are nonzero, which avoids dividing by zero in
    ''' NajdiProcDiv. Names are looked up from each code.
    ''' </summary>
    Private Sub PopolniSoVlezniPodatoci()
        If bacDivizSoVredn Is Nothing Then
            Exit Sub
        End If
        Try
            ' niza redici simple


            Dim wstrRedica() As String
            Dim wstrProcDiv As String
            Dim wstrIznosDiv As String
            Dim wstrImeDiv As String
            Dim wstrImeTrosM, wstrImeTrosV, wstrImeTrosDrug As String
            Dim wstrSifTrosM, wstrSifTrosV, wstrSifTrosDrug As String
            Dim wstrSifDiv As String

            Dim i As Integer
            lstStavki.PocniCrtanje()
            lstStavki.BrisiLista()


            Dim wGoren As Integer = UBound(bacDivizSoVredn)

            Dim wDecIznosDiv, wDecProcDiv As Decimal
            For i = 0 To wGoren
                wstrIznosDiv = ""
                wDecIznosDiv = 0
                If bacDivizSoVredn(i).IznosDiv <> 0 Then
                    wDecIznosDiv = bacDivizSoVredn(i).IznosDiv
                    wstrIznosDiv = wDecIznosDiv.ToString()
                End If
                wstrProcDiv = ""
                If wDecIznosDiv <> 0 AndAlso bZadadenIznos <> 0 Then
                    wDecProcDiv = NajdiProcDiv(wDecIznosDiv)
                    wstrProcDiv = wDecProcDiv.ToString()
                End If
                wstrSifDiv = bacDivizSoVredn(i).Sifra_Div
                wstrImeDiv = BazaDivizii.DajIme(wstrSifDiv)

                wstrSifTrosM = bacDivizSoVredn(i).Sifra_TrosM
                wstrImeTrosM = BazaTrosokMesto.DajIme(wstrSifTrosM)
                wstrSifTrosV = bacDivizSoVredn(i).Sifra_TrosV
                wstrImeTrosV = BazaTrosokVid.DajIme(wstrSifTrosV)
                wstrSifTrosDrug = bacDivizSoVredn(i).Sifra_Drug
                wstrImeTrosDrug = BazaTrosok4Tip.DajIme(wstrSifTrosDrug)

                wstrRedica = New String() {wstrSifDiv, wstrImeDiv, wstrProcDiv, wstrIznosDiv, wstrSifTrosM, wstrImeTrosM, wstrSifTrosV, wstrImeTrosV, wstrSifTrosDrug, wstrImeTrosDrug}

                lstStavki.DodajRedica(wstrRedica)

            Next

            ' Adds a trailing empty row so the user can enter a new division after the loaded
            ' ones.
            lstStavki.DodajRedica()
            lstStavki.ZavrsiCrtanje()
            lstStavki.Pocni()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 560
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim wRedPoTab As Integer = lstStavki.TekRed

        Dim wSifStavka As String = lstStavki.Pole("sifnac").Trim()
        PresmSumite()
        Dim wDecOstatok As Decimal = Konv.TxtVoDec(lbltxtOstatok.Text)
        ' A nonzero remainder only asks for confirmation; answering no returns focus to the
        ' division cell and keeps the form open.
        If wDecOstatok <> 0 Then
            If Not Msg.Norrelor("ima-neraspr-iznos", DaNe.Ne, True) Then
                PocFocus()
                Exit Sub
            End If
        End If
        If ImaDodKoloni() Then
            Dim i, j As Integer
            Dim wSifDiv, wSifDrug, wSifTrosM, wSifTrosV As String

            For i = 1 To lstStavki.BrojNaRedici
                wSifDiv = lstStavki.Pole("sifdiv", i)
                wSifTrosM = lstStavki.Pole("siftm", i)
                wSifTrosV = lstStavki.Pole("siftv", i)
                wSifDrug = lstStavki.Pole("sifdrug", i)
                If wSifDiv <> "" Then

                    ' AndAlso binds tighter than OrElse, so this reads as: a required cost-place
                    ' code is empty, or a required cost-type code is empty, or a required
                    ' other-cost code is empty.
                    If bSoTros = "D" AndAlso wSifTrosM = "" OrElse bDaliVidTros = "D" AndAlso wSifTrosV = "" OrElse bDaliRazniTros = "D" AndAlso wSifDrug = "" Then
                        If Not Msg.Norrelor("nevnes-site-koloni", "(lin " & i.ToString & ")", DaNe.Ne, True) Then
                            lstStavki.OdiNaRedicaKolona(i, "siftm")
                            Exit Sub
                        End If
                    End If

                    ' Compares each later row with row i; two rows with the same division and all
                    ' three cost codes block the close. For example, rows 2 and 5 with identical
                    ' codes report "2 i 5" and move the cursor to row 2.
                    For j = i + 1 To lstStavki.BrojNaRedici
                        If wSifDiv = lstStavki.Pole("sifdiv", j) AndAlso wSifTrosM = lstStavki.Pole("siftm", j) AndAlso wSifTrosV = lstStavki.Pole("siftv", j) AndAlso wSifDrug = lstStavki.Pole("sifdrug", j) Then
                            Msg.Por("ima2istist", i.ToString & " i " & j.ToString)
                            lstStavki.OdiNaRedicaKolona(i, "sifdiv")
                            Exit Sub
                        End If
                    Next
                End If
            Next
        End If
        ProbajPotvrda()
    End Sub

    Private Sub ProbajPotvrda()
        Me.Close()
    End Sub

    ''' <summary>
    ''' The duplicate-division check runs only when TekParam.DivizSpec is "D" and bSoTros is not
    ''' "D". With cost columns active, one division may appear on several rows.
    ''' </summary>
    Private Function txtSifDiv_Izlez() As Boolean
        Dim wKadeDupla As Integer
        If TekParam.DivizSpec = "D" AndAlso bSoTros <> "D" Then
            If ProvIstiDiv(txtSifDiv.Text.Trim(), lstStavki.TekovnaRedica, wKadeDupla) Then
                Msg.Kazi("div-poveke-stv", "(Lin " & wKadeDupla.ToString & ")")
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns True with KadeDupla set to the first row other than NaKojaRedica that has the same
    ''' code. An empty code is never treated as a duplicate.
    ''' </summary>
    Private Function ProvIstiDiv(ByVal wSifDiv As String, ByVal NaKojaRedica As Integer, ByRef KadeDupla As Integer) As Boolean


        If wSifDiv = "" Then
            Return False
        End If

        Dim i As Integer
        Dim wSifDivI As String
        With lstStavki
            For i = 1 To .BrojNaRedici
                wSifDivI = .Pole("sifdiv", i)
                If wSifDivI = wSifDiv Then
                    If i <> NaKojaRedica Then
                        KadeDupla = i
                        Return True
                    End If
                End If
            Next
        End With
        Return False
    End Function

    Private Function txtProcDiv_Izlez() As Boolean
        Dim wProcDiv As Decimal = Konv.TxtVoDec(txtProcDiv.Text)
        ' Fills the amount from the percent only when the percent changed, is positive and the
        ' total is nonzero. For example, a total of 1000 and 25 gives 250.00.
        If wProcDiv <> bBeseProcDiv AndAlso wProcDiv > 0 AndAlso bZadadenIznos <> 0 Then
            txtIznos.Text = Math.Round(bZadadenIznos * wProcDiv / 100, 2).ToString()
        End If
        Return True
    End Function

    Private Function txtIznos_Izlez() As Boolean
        CistoPresmProcDiv(False)
        Return True
    End Function

    ''' <summary>
    ''' wForsPresm recalculates even when the amount equals the value captured on entry.
    ''' PredloziOstatok needs this because it sets bBeseIznos to the new amount first.
    ''' </summary>
    Private Sub CistoPresmProcDiv(ByVal wForsPresm As Boolean)
        Dim wDecIznos As Decimal = Konv.TxtVoDec(txtIznos.Text)
        If wForsPresm OrElse wDecIznos <> bBeseIznos Then
            If bZadadenIznos <> 0 Then
                txtProcDiv.Text = NajdiProcDiv(wDecIznos).ToString()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Callers check that bZadadenIznos is nonzero before calling. For example, 250 of 1000 gives
    ''' 25.00.
    ''' </summary>
    Private Function NajdiProcDiv(ByVal wIznos As Decimal) As Decimal
        Return Math.Round(wIznos / bZadadenIznos * 100, 2)
    End Function
    Private Function txtProcDiv_Vlez() As Boolean
        bBeseProcDiv = Konv.TxtVoDec(txtProcDiv.Text)
    End Function

    Private Function txtIznos_Vlez() As Boolean
        bBeseIznos = Konv.TxtVoDec(txtIznos.Text)

    End Function
    ''' <summary>
    ''' Sums the amounts of rows that have a division code, and ignores rows without one. For
    ''' example, a total of 1000 with rows of 600 and 300 shows 900 distributed and 100 remaining in
    ''' pink; a remainder of exactly 0 turns green.
    ''' </summary>
    Private Sub PresmSumite()
        Dim wIznosMG, wbrOstanati As Decimal
        Dim wSifDiv As String

        Dim wVkZhir As Decimal = 0
        Dim i As Integer
        With lstStavki
            For i = 1 To .BrojNaRedici
                wSifDiv = .Pole("sifdiv", i).Trim()
                If wSifDiv <> "" Then
                    wIznosMG = Konv.TxtVoDec(.Pole("iznosdiv", i))
                    wVkZhir += wIznosMG
                End If
            Next
        End With

        lbltxtZbir.Text = wVkZhir.ToString()
        wbrOstanati = (bZadadenIznos - wVkZhir)
        With Me.lbltxtOstatok
            .Text = wbrOstanati.ToString(bIznosFormat)
            If wbrOstanati = 0 Then
                .BackColor = Color.GreenYellow
            Else
                .BackColor = Color.Pink
            End If
        End With

    End Sub

    Private Sub PocFocus()
        Me.txtSifDiv.Focus()
    End Sub
    Private Sub ProceduraNaPotvrda()
    End Sub

    Private Sub Preview_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' "*" in any field fills the current row with whatever is still undistributed, as the hint
        ' label says.
        If e.KeyChar = "*" Then
            PredloziOstatok()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Sums the amounts of every other row that has a division and gives the current row the
    ''' difference. For example, a total of 1000 with 600 elsewhere puts 400 here and recalculates
    ''' the percent. The cursor then moves to the cost-place cell, or to the next row's division
    ''' cell when there are no cost columns. Errors are ignored.
    ''' </summary>
    Private Sub PredloziOstatok()
        Try
            Dim i, wRedenBroj As Integer
            Dim wSifDiv, wSifTM As String
            Dim wDecIzn, wDecOstatok As Decimal
            wSifDiv = txtSifDiv.Text.Trim
            If wSifDiv = "" Then
                Msg.Kazi("odberi-red-so-diviz")
                Exit Sub
            End If
            wRedenBroj = lstStavki.TekovnaRedica
            Dim wDecSoSeRaspred As Decimal = 0
            With lstStavki
                For i = 1 To .BrojNaRedici
                    wSifTM = .Pole("sifdiv", i).Trim
                    If i <> wRedenBroj AndAlso wSifTM <> "" Then
                        wDecIzn = Konv.TxtVoDec(lstStavki.Pole("iznosdiv", i))
                        wDecSoSeRaspred = wDecSoSeRaspred + wDecIzn
                    End If
                Next
                wDecOstatok = bZadadenIznos - wDecSoSeRaspred
                ' The remainder is refused when IstZnak rejects it against the total, so the row
                ' keeps its old amount.
                If Not IstZnak(wDecOstatok, bZadadenIznos) Then
                    Msg.Kazi("ist-znak-so-dok")
                    Exit Sub
                End If
                txtIznos.Text = wDecOstatok.ToString
                bBeseIznos = Konv.TxtVoDec(txtIznos.Text)
                CistoPresmProcDiv(True)
                If ImaDodKoloni() Then
                    lstStavki.OdiNaRedicaKolona(lstStavki.TekovnaRedica, "siftm", True)
                Else
                    lstStavki.OdiNaRedicaKolona(lstStavki.TekovnaRedica + 1, "sifdiv", True)
                End If
            End With
        Catch ex As Exception
        End Try


    End Sub


    Private Sub Preview_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.F2 Then
            e.Handled = True
            IzleziBezPotvrda()
        ElseIf e.KeyCode = Keys.F3 Then
            ProceduraNaPotvrda()
        End If
    End Sub


    Protected Overrides Sub DodatnoBezPotvrda()
        bMozePotvrda = False
    End Sub

    ''' <summary>
    ''' Returns True, matching the hint label that advertises "/" for quick confirmation.
    ''' </summary>
    Protected Overrides Function DaliKosaCrtaZaPotvrda() As Boolean
        Return True
    End Function

    Public ReadOnly Property MozePotvrda() As Boolean
        Get
            Return bMozePotvrda

        End Get
    End Property

    ''' <summary>
    ''' Encodes the rows as "b" + code ":" amount entries joined by "a" + "b". For example, "01"
    ''' with 600 and "02" with 400 gives "b01:600a02:400b", and no qualifying rows gives "bb". A row
    ''' is included only when both its code and its amount are nonzero or non-empty. The amount text
    ''' comes from Decimal.ToString.
    ''' </summary>
    Public ReadOnly Property SerVrednPoDivizii() As String
        Get
            Dim i As Integer
            Dim wDecValIzn As Decimal
            Dim wSifVr As String
            Dim wSerStr As String = "b"
            Dim wPrvVred As Boolean = True
            With lstStavki
                For i = 1 To .BrojNaRedici
                    wSifVr = .Pole("sifdiv", i)
                    wDecValIzn = Konv.TxtVoDec(.Pole("iznosdiv", i))
                    If wDecValIzn <> 0 AndAlso wSifVr <> "" Then
                        If Not wPrvVred Then
                            wSerStr = wSerStr & "a"
                        Else
                            wPrvVred = False
                        End If
                        wSerStr = wSerStr & wSifVr & ":" & wDecValIzn.ToString()
                        ' In this mode each entry also gets "/" + cost place + ";" + cost type +
                        ' "=" + other cost, even when those codes are empty.
                        If TekParam.DivizSpec = "T" OrElse TekParam.AnalMestoTros = "D" Then
                            wSerStr = wSerStr & "/" & .Pole("siftm", i) & ";" & .Pole("siftv", i) & "=" & .Pole("sifdrug", i)
                        End If
                    End If
                Next
            End With
            Return wSerStr & "b"
        End Get
    End Property

    Private Function ImaDodKoloni() As Boolean
        If bSoTros = "D" OrElse bDaliVidTros = "D" OrElse bDaliRazniTros = "D" Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
