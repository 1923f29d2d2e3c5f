' Edits how a customer's credit limit is split across divisions, with one grid row per division
' holding its amount and an optional percentage. When the business object raises DodeliOdObj, its
' division items are copied into Stavki and shown in the grid. Row changes, field exits and
' customer-code validation keep a baseline amount, a change flag and the customer limit up to
' date. Before saving, the grid sum is checked against that limit, duplicate divisions are
' rejected and the non-blank rows are written back to the object's StavkiDiv. DrugoSrabotiPoBrs
' then sends each item in Stavki to a stored procedure.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Drawing

Imports WTrgP.modPrv

Public Class MaskKomLimitDiv
    Inherits MaskOpst

    Private WithEvents lstStavki As NasLstEd
    Private WithEvents MojKomLimit As BazaKomLimitDiv

    ''' <summary>
    ''' True while the cursor is in the grid's division or amount editor, and false while it is in
    ''' the customer or limit field; MozePreviewNavig refuses while it is true.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider()

    Private RestoranPaziVidArt As String = TekParam.ZemiStr("restoranpazividart")

    Private lblSifra_Kup As New Label()
    Private lblImeKup As New Label()
    Private WithEvents txtSifra_Kup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)

    Private grboxOsn As New GroupBox()
    ''' <summary>
    ''' Working copy of the division items: filled from the object on load, rebuilt from non-blank
    ''' grid rows by ProveriStavki, and read item by item when saving.
    ''' </summary>
    Private Stavki() As BazaKomLimitDiv.KomDiv
    Private txtImeDiv As New OpstTextBox()
    Private WithEvents txtSifra_Div As New TugaSifra("Divizii", 6, txtImeDiv, Nothing)
    Private WithEvents txtProcent As New NumTextBox("0+")
    Private WithEvents txtIznos As New NumTextBox("0+")
    Private lblLimitKup As New Label()
    Private lblZbirLimiti As New Label()
    Private WithEvents txtLimitKup As New OpstTextBox()
    Private sPoraka As String = ""


    Private bBeseDiv As String
    ''' <summary>
    ''' bBeseIzn holds the current row's amount as it was on entering the row or after the last
    ''' field exit, and is used to detect edits; bLimitKom is the customer limit loaded on
    ''' validation, or 0 when none was loaded.
    ''' </summary>
    Private bBeseIzn, bLimitKom As Decimal

    Public Sub New(ByVal LokObj As BazaKomLimitDiv, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        MojKomLimit = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Dim Gol As Integer = 12

        Dim tfontBold As New Font(TekProm.fontTekNum, Gol)
        Dim tfontNum As New Font(TekProm.fontTekNum, Gol)
        Dim tfont As New Font(TekProm.fontTek, Gol)

        txtSifra_Div.Font = tfontNum
        txtIznos.Font = tfontNum
        txtProcent.Font = tfontNum
        txtImeDiv.Font = tfont

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-sostav", 570, TekProm.fontTekNum, 9, 790)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("m-komint", 6, lblSifra_Kup, txtSifra_Kup, lblImeKup, 40)
        ZavrsiGroup(624)

        DodPoleOpisMe("m-teklimit", 5, lblLimitKup, txtLimitKup, lblZbirLimiti, 20)
        NovBezGroup()

        lstStavki = New NasLstEd("sostav", 30, 120, 650, 370, Nothing, True, tfontBold, tfont)

        With lstStavki
            .PocniCrtanje()
            .SpecFontKoloni = True
            .DodajKolona("div", resTek.GetStrRob("p-divizija"), txtSifra_Div, 80, False, New NasLstEd.IzlezOdPole(AddressOf txtSifra_Div_Izlez))
            .DodajKolona("ImeDiv", resTek.GetStrRob("Ime"), txtImeDiv, 280, True, Nothing)
            .DodajKolona("iznos", resTek.GetStrRob("m-iznos"), txtIznos, 90, False, New NasLstEd.IzlezOdPole(AddressOf txtIznos_Izlez))
            .DodajKolona("procent", resTek.GetStrRob("p-proc"), txtProcent, 90, False, New NasLstEd.IzlezOdPole(AddressOf txtProcent_Izlez))
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(New NasLstEd.PromenaNaRed(AddressOf OdiVoNovRed))
            ' Focus handlers are attached after the grid is drawn and before it starts, so
            ' entering its editors updates bGridAktiven.
            DodajHandleri()
            .MozeBrisenjeRed = True
            .Pocni()
        End With

        Controls.AddRange(New Control() {lstStavki, txtSifra_Div, txtImeDiv, txtIznos, txtProcent})
        txtSifra_Kup.DelOdKluc = True
    End Sub

    Private Function txtIznos_Izlez() As Boolean
        Dim bIznos As Decimal

        bIznos = Konv.TxtVoDec(txtIznos.Text)
        ' The amount is compared with the baseline, so leaving the field without a real change
        ' does not mark the object modified; the new value then becomes the baseline for the next
        ' exit.
        If bIznos <> bBeseIzn Then MarkImaPromena()
        bBeseIzn = bIznos

        Return True
    End Function

    Private Function txtProcent_Izlez() As Boolean
        Dim Pros As Decimal
        Dim Lim As Decimal

        ' The percentage applies to the total typed in txtLimitKup, not to the loaded customer
        ' limit.
        Lim = Konv.TxtVoDec(txtLimitKup.Text)
        Pros = Konv.TxtVoDec(txtProcent.Text)

        ' The amount is overwritten only when both values are positive, otherwise it stays as
        ' typed. Example: limit 12000 at 15 percent gives 1800; Math.Round on Decimal rounds
        ' halves to even, so limit 50 at 5 percent (2.5) gives 2.
        If Lim > 0 AndAlso Pros > 0 Then
            txtIznos.Text = Math.Round(Lim * Pros / 100, 0).ToString
            Dim bIznos As Decimal = Konv.TxtVoDec(txtIznos.Text)
            If bIznos <> bBeseIzn Then MarkImaPromena()
            bBeseIzn = bIznos
        End If

        Return True
    End Function

    Private Sub MarkImaPromena()
        MojKomLimit.ImaPromena = True
    End Sub


    Private Sub DodajHandleri()
        AddHandler txtSifra_Kup.Enter, AddressOf Pole_Enter
        AddHandler txtLimitKup.Enter, AddressOf Pole_Enter

        ' Only the division and amount editors set the grid as active; the name and percentage
        ' editors leave the flag unchanged.
        AddHandler txtSifra_Div.Enter, AddressOf Pole_Enter1
        AddHandler txtIznos.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean

        ' Called by the grid on every row change. The new row's division and amount become the
        ' change-detection baseline, and only the sum label is refreshed, so the typed total limit
        ' is kept.
        MojKomLimit.ForsCepnat()

        bBeseDiv = txtSifra_Div.Text
        bBeseIzn = Konv.TxtVoDec(txtIznos.Text)

        PrikSumi(False)

        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_Kup
    End Sub

    Protected Overrides Sub OdPocetok()
        ' Resets the object, reloads the grid from its items and returns focus to the customer
        ' code.
        MojKomLimit.Odnovo()
        MojKomLimit_DodeliOdObj("")

        If txtSifra_Kup.Visible And txtSifra_Kup.Enabled Then
            Me.ActiveControl = txtSifra_Kup
        End If
    End Sub

    Private Sub MojKomLimit_DodeliOdObj(ByVal ImeKup As String) Handles MojKomLimit.DodeliOdObj
        With MojKomLimit
            Dim i, J, RedBr As Integer
            Dim Niza() As String

            ' Pojdi do Div.
            J = UBound(.StavkiDiv)
            ' Stavki is sized to the object's item count and filled with its items, one grid row
            ' per item; an empty item array gives UBound -1, and the loop is skipped.
            ReDim Stavki(J)
            System.Array.Copy(.StavkiDiv, Stavki, J + 1)

            Dim bDoRed As Boolean = False
            lstStavki.PocniCrtanje()
            lstStavki.BrisiLista()

            RedBr = 0
            For i = 0 To J
                ' The fourth value fills the procent column and is RedBr, which is 0 for every
                ' loaded row.
                Niza = New String() {Konv.ObjVoStr(Stavki(i).Sifra_Div), _
                                     Stavki(i).ImeDiv, _
                                     Konv.ObjVoStr(Stavki(i).Iznos), _
                                     Konv.ObjVoStr(RedBr)}
                lstStavki.DodajRedica(Niza)
                bDoRed = True
            Next i

            ' A blank row is appended for new entries, and PrikSumi(True) writes the loaded total
            ' into both the limit field and the sum label.
            lstStavki.DodajRedica()
            PrikSumi(True)
            If bDoRed Then
            End If
            lstStavki.ZavrsiCrtanjeBezFokus()
            lstStavki.PocniBezFokus()
        End With
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim Ok As Boolean

        ' The sum check runs only when a customer limit above zero was loaded. The sum comes from
        ' the label, which is refreshed here before the check.
        PrikSumi(False)
        If bLimitKom > 0 Then
            Dim bZbir As Decimal = Konv.TxtVoDec(lblZbirLimiti.Text)
            ' Example: with a limit of 10000 and rows of 6000 and 5000, the sum is 11000, so
            ' saving stops with the zbirlimiti message.
            If bZbir > bLimitKom Then
                Msg.Por("zbirlimiti", bLimitKom.ToString)
                Return False
            End If
        End If

        Ok = ProveriStavki()
        Return Ok
    End Function

    ''' <summary>
    ''' Returns False at the first duplicate division. Otherwise it replaces Stavki and the object's
    ''' StavkiDiv with the non-blank rows in grid order and returns True.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim iBrRedovi As Integer = lstStavki.BrojNaRedici
        Dim Sifra As String
        GreskaProv.SetError(lstStavki, "")
        ' The grid's error marker and the first status-bar panel are cleared before the checks.
        oForm.staPrv.Panels(0).Text = ""

        If iBrRedovi > 0 Then
            For iRed As Integer = 1 To iBrRedovi
                Sifra = lstStavki.Pole("div", iRed).Trim
                If Sifra <> "" Then
                    ' Each non-blank code is compared as trimmed text with every later row, so "5"
                    ' and "05" count as different divisions.
                    For i As Integer = iRed + 1 To iBrRedovi
                        If Sifra = lstStavki.Pole("div", i).ToString.Trim Then
                            Msg.Por("IstiRedovi")
                            Return False
                        End If
                    Next
                End If
            Next
        End If

        ReDim Stavki(-1)
        If iBrRedovi > 0 Then
            ' The array is sized one larger than the row count, then cut to the filled count. For
            ' example, three rows with the second blank give two items, and all-blank rows give an
            ' empty array.
            ReDim Stavki(iBrRedovi)
            Dim iBrVNiza As Integer = -1
            For iRed As Integer = 1 To iBrRedovi
                If lstStavki.Pole("div", iRed).Trim <> "" Then
                    iBrVNiza = iBrVNiza + 1
                    With Stavki(iBrVNiza)
                        .Sifra_Div = Konv.ObjVoInt(lstStavki.Pole("div", iRed))
                        .Iznos = Konv.TxtVoDec(lstStavki.Pole("iznos", iRed))
                    End With
                End If
            Next
            ReDim Preserve Stavki(iBrVNiza)
        End If

        MojKomLimit.StavkiDiv = Stavki

        Return True
    End Function

    Protected Overrides Sub DrugoSrabotiPoBrs()
        Dim komnd As New SqlCommand()

        Try
            With komnd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZacuvajKomLimitDivArh"

                ' The stored procedure is called once per item, with the same customer code and
                ' Kod "B". Parameters are cleared each pass so the one command can be reused. An
                ' exception shows its message and ends the loop, so later items are not sent, and
                ' the command is disposed either way.
                For i As Integer = 0 To UBound(Stavki)
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", txtSifra_Kup.Text))
                    .Parameters.Add(New SqlParameter("@Sifra_Div", Stavki(i).Sifra_Div))
                    .Parameters.Add(New SqlParameter("@Iznos", Stavki(i).Iznos))
                    .Parameters.Add(New SqlParameter("@Kod", "B"))
                    .ExecuteNonQuery()
                Next
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            komnd.Dispose()
        End Try
    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        End If

        Return True
    End Function

    Private Sub txtSifra_Kup_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSifra_Kup.Validated

        ' The limit is reset on every validation and looked up only when the typed total is below
        ' 1. A typed limit of 1 or more therefore leaves bLimitKom at 0 and skips the sum check on
        ' save.
        bLimitKom = 0
        If Konv.TxtVoDec(txtLimitKup.Text) < 1 Then
            Dim Kup As New BazaKomint()
            Dim Gr As Greski

            If Kup.Podigni(txtSifra_Kup.Text, PodigniOpcii.Postoecki, Gr) Then
                bLimitKom = Kup.LimitDolzi
                ' The loaded limit is appended to the name label each time the lookup succeeds.
                lblImeKup.Text &= " " & "LIMIT: " + bLimitKom.ToString
            End If
        End If

        ' The trimmed code is passed to the object whether or not the lookup ran.
        MojKomLimit.Sifra_Kup = txtSifra_Kup.Text.Trim

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Vo DefMeniLevo se definiraat funkciite od levoto meni.
    ''' Funkciite se definiraat kako niza od stringovi. Sekoja nova funkcija 
    ''' zapocnuva od nov element vo nizata.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Protected Overrides Function DefMeniLevo() As String()
        Dim Agol As String() = New String() {"a-komint", "a-preglkomlimitdiv", "a-preglkomlimitdivarh"}
        Return Agol
    End Function

    Private Function txtSifra_Div_Izlez() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Sums the iznos column over all grid rows. VoTxt also overwrites the limit field with the
    ''' sum, and only the load path passes True.
    ''' </summary>
    Private Sub PrikSumi(ByVal VoTxt As Boolean)
        Dim i, BrObraboteni As Integer
        Dim Zb As Decimal

        With lstStavki
            BrObraboteni = .BrojNaRedici
            For i = 1 To BrObraboteni
                Zb = Zb + Konv.TxtVoDec(.Pole("iznos", i))
            Next i

            If VoTxt Then
                txtLimitKup.Text = Zb.ToString
            End If
            lblZbirLimiti.Text = Zb.ToString
        End With
    End Sub
End Class
