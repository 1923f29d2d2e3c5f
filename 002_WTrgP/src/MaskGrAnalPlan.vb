' Edits a BazaGrAnalPlan record on a form with header fields (key, name and two subtotals) and a
' NasLstEd grid of account rows, each holding an account, a name and a one-digit code. Loading
' runs from DodeliOdObj: the header is copied, then NapolniKomint fills the grid from StavkiKonto,
' turning the letter codes D, P, SD and SP into 1 to 4. Saving runs through DrugoProveriAkc:
' ProveriKomint reads the grid back, drops rows with no account, restores the letter codes and
' replaces StavkiKonto. Enter handlers track whether focus is in the grid, and that flag blocks
' preview navigation.
Imports Bridano_OpstiSoobrForm


Partial Public Class MaskGrAnalPlan

    ''' <summary>
    ''' True while one of the grid's editor controls has focus, false while a header field has it;
    ''' MozePreviewNavig reads it.
    ''' </summary>
    Dim bGridAktiven As Boolean = False

    Dim GreskaProv As New ErrorProvider
    Dim WithEvents txtSifra As Kluc
    Dim lblSifra As New Label, lblIme As New Label, lblImeKup As New Label
    Dim WithEvents txtIme As New StrTextBox(100, "", False, GreskaProv)
    Dim grboxOsn As New GroupBox
    Dim sPoraka As String = ""
    Dim WithEvents lstKomint As NasLstEd


    Private WithEvents MojGrKup As BazaGrAnalPlan
    Dim txtImeAnal As New OpstTextBox
    ''' <summary>
    ''' Its second argument is txtImeAnal, which is also the editor of the grid's name column.
    ''' </summary>
    Dim WithEvents txtKtoAnal As New BridanoSifra("Anal", 6, txtImeAnal, Nothing)
    ''' <summary>
    ''' Holds the digit code 1 to 4 that NapolniKomint and ProveriKomint convert to and from the
    ''' letter codes.
    ''' </summary>
    Dim WithEvents txtDP As New StrTextBox(1, "1234", False, Nothing)
    Dim lblOpis As New Label
    Public Sub New(ByVal LokObj As BazaGrAnalPlan, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        InitializeComponent()

        MojGrKup = LokObj
        txtSifra = New Kluc("GrAnalPlan", 30, MojGrKup, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub


    Dim WithEvents txtSubtotal1 As New OpstTextBox
    Dim WithEvents txtSubtotal2 As New OpstTextBox
    Dim lblSubtotal1 As New Label
    Dim lblSubtotal2 As New Label


    Protected Overrides Sub NacrtajEkran()
        Dim fnt As Font = New Font(TekProm.fontTekNum, 10)
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("p-gr_Diviz", 550, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPole("m-grkonto", 23, lblSifra, txtSifra)
        DodPole("Ime", 50, lblIme, txtIme)

        DodPole("subtotal1", 50, lblSubtotal1, txtSubtotal1)
        DodPole("subtotal2", 50, lblSubtotal2, txtSubtotal2)

        ZavrsiGroup(770)
        NovBezGroup()
        DodLabelaMe("m-d_p_sd_sp_opis1", lblOpis)
        ZavrsiNovBezGroup()


        NacrtajKomint()
    End Sub

    Private Sub NacrtajKomint()
        Dim IzbranaVel As Integer = 11
        Dim FontZaBrojki As Font, FontZaStrings As Font

        FontZaBrojki = New Font(TekProm.fontTekNum, IzbranaVel)
        FontZaStrings = New Font(TekProm.fontTek, IzbranaVel)

        ' The editors get the same fonts that are passed to NasLstEd for numeric and string
        ' columns.
        txtKtoAnal.Font = FontZaBrojki : txtImeAnal.Font = FontZaStrings

        lstKomint = New NasLstEd("Komint", 12, 140, 590, 240, Nothing, True, FontZaBrojki, FontZaStrings)

        With lstKomint
            .PocniCrtanje()
            .SpecFontKoloni = True

            ' The keys "sif", "imeanal" and "dp" are the ones ProveriKomint passes to Pole to read
            ' cells back.
            .DodajKolona("sif", resTek.GetStrRob("m-kto"), txtKtoAnal, 85, False, Nothing)
            .DodajKolona("imeanal", resTek.GetStrRob("Ime"), txtImeAnal, 280, True, Nothing)
            .DodajKolona("dp", resTek.GetStrRob("m-d_p_sd_sp_opis"), txtDP, 170, False, Nothing)


            .DodajRedica()
            .ZavrsiCrtanje()

            ' Registers the Enter handlers for both header and grid controls, which drive
            ' bGridAktiven.
            DodajHandleri()

            .MozeBrisenjeRed = True

            .Pocni()
        End With

        Me.Controls.AddRange(New Control() {lstKomint, txtKtoAnal, txtImeAnal, txtDP})
    End Sub


    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        Me.Width = 800

        txtIme.FontLatinSet()

        'podesuvanje oparca vo lstkomint
        With lblOpis
            ' Positions the label 10 pixels under the grid, so lstKomint must already exist from
            ' NacrtajKomint.
            .Top = lstKomint.Top + lstKomint.Height + 10
            .Left = 400
            .Width = 150
        End With

    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifra.Enter, AddressOf Pole_Enter
        AddHandler txtIme.Enter, AddressOf Pole_Enter
        AddHandler txtSubtotal1.Enter, AddressOf Pole_Enter
        AddHandler txtSubtotal2.Enter, AddressOf Pole_Enter

        AddHandler txtKtoAnal.Enter, AddressOf Pole_Enter1
        AddHandler txtImeAnal.Enter, AddressOf Pole_Enter1
        AddHandler txtDP.Enter, AddressOf Pole_Enter1
    End Sub

    Protected Overrides Sub OdPocetok()
        MojGrKup.Odnovo()
        MojGrKup_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    Private Sub MojGrKup_DodeliOdObj() Handles MojGrKup.DodeliOdObj
        Dim NNNN As BazaGrAnalPlan

        NNNN = MojGrKup

        txtSifra.Text = NNNN.Sif_GrAnalPlan
        txtIme.Text = NNNN.ImeGrAnalPlan

        ' Each subtotal box is always filled from the stored value. An empty stored value
        ' clears the box.
        txtSubtotal1.Text = NNNN.Subtotal1
        txtSubtotal2.Text = NNNN.Subtotal2

        NNNN = Nothing

        ' The grid is refilled after the header, so every load rebuilds it from StavkiKonto.
        NapolniKomint()
    End Sub

    Private Sub NapolniKomint()
        Dim VrskSta, MaxVrsk As Integer, SostSta As String = "", SostVizVkKont() As String

        Dim KontoSta() As BazaGrAnalPlan.KontoSta

        '----
        KontoSta = MojGrKup.StavkiKonto

        ' A Nothing array is treated as empty: MaxVrsk is -1, the loop is skipped and the grid
        ' gets only the blank row.
        If KontoSta Is Nothing Then MaxVrsk = -1 Else MaxVrsk = KontoSta.Length - 1
        lstKomint.PocniCrtanje()
        lstKomint.BrisiLista()

        For VrskSta = 0 To MaxVrsk
            With KontoSta(VrskSta)
                SostSta = .D_P_SD_SP.Trim()

                ' The stored code is trimmed first, so "SD " becomes "3". A code not in the list
                ' is shown unchanged.
                If SostSta = "D" Then SostSta = "1" _
            Else If SostSta = "P" Then SostSta = "2" _
            Else If SostSta = "SD" Then SostSta = "3" _
            Else If SostSta = "SP" Then SostSta = "4"
                ' The value order must match the column order sif, imeanal, dp.
                SostVizVkKont = {.Kto_anal, .ImeAnal, SostSta}
                lstKomint.DodajRedica(SostVizVkKont)
            End With
        Next

        ' A blank row is always added at the end, so a new account can be typed in.
        lstKomint.DodajRedica()
        lstKomint.ZavrsiCrtanjeBezFokus()
        lstKomint.PocniBezFokus()

        MojGrKup.StavkiKonto = KontoSta

        ProveriDupliKomint()
    End Sub
    ''' <summary>
    ''' Rebuilds StavkiKonto from the grid. Pole takes a 1-based row index, hence VrskSta + 1. The
    ''' function always returns True.
    ''' </summary>
    Private Function ProveriKomint() As Boolean
        Dim VrskSta As Integer, BrSta As Integer, SostSta As String = ""


        Dim KontoStavka() As BazaGrAnalPlan.KontoSta
        '-----

        BrSta = lstKomint.BrojNaRedici


        ReDim KontoStavka(-1)
        Dim MaxVrskSta As Integer = -1
        SostSta = ""
        '-----


        If BrSta > 0 Then
            ' Allocates BrSta + 1 slots and trims them later. For example, with 3 rows where row 2
            ' has no account, MaxVrskSta ends at 1 and the array shrinks to 2 items.
            ReDim KontoStavka(BrSta)

            For VrskSta = 0 To BrSta - 1
                ' A row with a blank account is skipped entirely, including the blank row
                ' NapolniKomint appends.
                If lstKomint.Pole("sif", VrskSta + 1).Trim <> "" Then
                    MaxVrskSta += 1

                    KontoStavka(MaxVrskSta).Kto_anal = lstKomint.Pole("sif", VrskSta + 1).Trim()
                    KontoStavka(MaxVrskSta).ImeAnal = lstKomint.Pole("imeanal", VrskSta + 1).Trim()
                    SostSta = lstKomint.Pole("dp", VrskSta + 1).Trim()

                    ' Reverses the mapping used in NapolniKomint, so "2" becomes "P". Any other
                    ' text is stored as typed.
                    If SostSta = "1" Then SostSta = "D" _
                        Else If SostSta = "2" Then SostSta = "P" _
                        Else If SostSta = "3" Then SostSta = "SD" _
                        Else If SostSta = "4" Then SostSta = "SP"
                    KontoStavka(MaxVrskSta).D_P_SD_SP = SostSta

                End If

            Next
        End If

        ' When no row was kept, MaxVrskSta is still -1 and StavkiKonto becomes a zero-length array
        ' rather than Nothing.
        ReDim Preserve KontoStavka(MaxVrskSta)
        MojGrKup.StavkiKonto = KontoStavka
        Return True
    End Function

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojGrKup.ImeGrAnalPlan = txtIme.Text
    End Sub
    Private Sub txtSubtotal1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSubtotal1.Validated
        MojGrKup.Subtotal1 = txtSubtotal1.Text
    End Sub 'txtSubtotal1_Validated
    Private Sub txtSubtotal2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSubtotal2.Validated
        MojGrKup.Subtotal2 = txtSubtotal2.Text
    End Sub


    ''' <summary>
    ''' Grid edits reach StavkiKonto only when this check runs, because this is where ProveriKomint
    ''' is called.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim Pom1 As Boolean = ProveriKomint()

        Return True
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is refused while a grid editor has focus.
        If bGridAktiven Then Return False Else Return True
    End Function

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub lstKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKomint.Validated

    End Sub
    Private Function ProveriDupliKomint() As Boolean
        Dim VrskSta As Integer, BrSta As Integer


        Dim KontoStavka() As BazaGrAnalPlan.KontoSta
        '-----

        BrSta = lstKomint.BrojNaRedici
        ReDim KontoStavka(-1)
        Dim MaxVrskSta As Integer = -1


        If BrSta > 0 Then
            ReDim KontoStavka(BrSta)

            For VrskSta = 0 To BrSta - 1

            Next
        End If
    End Function

    Protected Overrides Sub CistPregled()
        Dim ss As String
        ss = "N"

        ' An empty key asks IzvMatic for the listing with an empty second argument; otherwise the
        ' entered key is passed.
        If txtSifra.Text = "" Then
            IzvMatic.PregGrupiKOnta("G", "")  'izgeneriraj pregled za site stavki
        Else
            IzvMatic.PregGrupiKOnta("G", txtSifra.Text)  'izgeneriraj pregled za konkretna stavka
        End If
    End Sub

End Class
