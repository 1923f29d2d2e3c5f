''' <summary>
''' Collects one posting line on a form laid out at runtime: document number, optional
''' organisational unit, division, customer and salesperson, currency and rate, debit and credit in
''' currency and local amounts, and tax amounts. NacrtajEkran places the fields, DrugoLoad sets
''' number formats and fonts, and the Activated handler shows or hides field groups from the flags
''' set through DaliDev, DaliKup and DaliOrg and from the constructor arguments. Each amount and
''' rate field's Enter handler records its current value in a bBese field, and its Validated handler
''' compares against that record to decide whether to recompute the paired amount or the rate. Tax
''' amounts are checked against the VAT rates given to the constructor, and the difference field is
''' coloured by how far the totals disagree.
''' </summary>
Public Class NorrelorGst

    ''' <summary>
    ''' Bound to this form as its container in NacrtajEkran.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    Private bIznosFormat As String
    Private bKursFormat As String
    Private bDaliDev As String
    Private bDaliKup As String
    Private bDaliOrg As String
    Private bGLKPredlKurs As String
    Private bDatDok As Date
    ''' <summary>
    ''' Values captured when the matching field gains focus; the Validated handlers compare against
    ''' them so that leaving a field unchanged triggers no recalculation.
    ''' </summary>
    Private bBeseDolziDev As Decimal
    Private bBesePobarDev As Decimal
    Private bBeseKurs As Decimal
    Private bBeseDolzi As Decimal
    Private bBesePobar As Decimal
    ''' <summary>
    ''' Rounding argument passed to UnvZaokr.Zaokr whenever a currency amount is converted to local;
    ''' it stays 0 unless the caller sets ZaokrDevVoDen.
    ''' </summary>
    Private bZaokrDevVoDen As Integer = 0
    ''' <summary>
    ''' When "D", the tax fields are shown for currency postings too, as long as customer fields are
    ''' shown.
    ''' </summary>
    Private bNorrelorDanokDev As String
    Private bDaliDivizija As String
    Private bDaliPat As String
    ''' <summary>
    ''' VAT percentages used to back out the tax base from the entered taxes; a zero rate leaves
    ''' that tax out of the base calculation.
    ''' </summary>
    Private bProcDDV1 As Decimal
    Private bProcDDV2 As Decimal

    ''' <summary>
    ''' Stores the layout flags, VAT rates, rate-suggestion flag and document date that
    ''' NacrtajEkran, the Activated handler, ProveriDanoci and ptxtKurs_Enter read later.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String, _
                   ByVal wNorrelorDanokDev As String, _
                   ByVal wDaliDivizija As String, _
                   ByVal wDaliPat As String, _
                   ByVal ProcDDV1 As Decimal, _
                   ByVal ProcDDV2 As Decimal, _
                   ByVal GLKPredlKurs As String, _
                   ByVal DatDok As Date)

        MyBase.New("", AktMoznost)

        InitializeComponent()
        bNorrelorDanokDev = wNorrelorDanokDev
        bDaliDivizija = wDaliDivizija
        bDaliPat = wDaliPat
        bProcDDV1 = ProcDDV1
        bProcDDV2 = ProcDDV2
        bGLKPredlKurs = GLKPredlKurs
        bDatDok = DatDok
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Public Property ZaokrDevVoDen() As Integer
        Get
            Return bZaokrDevVoDen
        End Get
        Set(ByVal Value As Integer)
            bZaokrDevVoDen = Value
        End Set
    End Property

    ''' <summary>
    ''' Places fields top to bottom in the left panel; the division and salesperson rows are added
    ''' only when their constructor flags are "D", and the non-deductible tax row only for the BH
    ''' country setting. Visibility of the rows that are added is decided later in the Activated
    ''' handler.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 720, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(Me.pnlLev)

        NovBezGroup()

        NadoluTekMe(1 / 100)
        DodPoleMe("m-brdok-glk", 12, Me.plblBrojDok, Me.ptxtBrojDok)

        DodPoleOpisMe("p-OE", 6, Me.plblOrgEd, Me.ptxtOrgEd, Me.plblImeOrgEd, 3)
        If bDaliDivizija = "D" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 6, Me.plblDiv, Me.ptxtDiv, Me.plblImeDiv, 3)
        End If
        DodPoleOpisMe("mp-Sifra_komint", 6, Me.plblSifKup, Me.ptxtSifKup, Me.plblImeKup, 10)
        If bDaliPat = "D" Then
            DodPoleOpisMe("p-komerc", 3, Me.plblSifPat, Me.ptxtSifPat, Me.plblImePat, 10)
        End If

        DodPoleOpisMe("m-val", 9, Me.plblKojaVal, Me.ptxtKojaVal, Me.plblImeVal, 3)
        DodPoleMe("m-kurs", 9, Me.plblKurs, Me.ptxtKurs)


        '<<<---------------
        DodPoleMe("m-dolzi-dev", 12, Me.plblDolziDev, Me.ptxtDolziDev)
        DodPoleMe("m-pobar-dev", 12, Me.plblPobarDev, Me.ptxtPobarDev)
        ' Half-row gaps set the currency amounts apart from the local amounts, and the local
        ' amounts from the tax fields.
        NadoluTekMe(1 / 2)
        DodPoleMe("m-dolzi", 12, Me.plblDolzi, Me.ptxtDolzi)
        DodPoleMe("m-pobar", 12, Me.plblPobar, Me.ptxtPobar)
        NadoluTekMe(1 / 2)
        '>>>--------------- 

        DodPoleMe("m-danok1", 12, Me.plblDanok1, Me.ptxtDanok1)
        DodPoleMe("m-danok2", 12, Me.plblDanok2, Me.ptxtDanok2)
        DodPoleMe("m-razlika", 12, Me.plblRazlika, Me.ptxtRazlika)
        If TekParam.Drzava = "BH" Then DodPoleMe("m-danneodb", 12, Me.plblDanokNeOdb, Me.ptxtDanokNeOdb)

        ZavrsiNovBezGroup()

        ' The right panel gets no fields.
        NovContainer(Me.pnlDesen)

        DefContainer()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 630
    End Function

    ''' <summary>
    ''' Applies number formats and a 12-point numeric font to the entry fields, keeps the computed
    ''' difference field out of the tab order, and puts focus on the document number.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        Dim GolemFont As Integer = 12
        Dim WinTrgFont As Font = New Font(TekProm.fontTek, GolemFont)
        Dim WinTrgNumFont As Font = New Font(TekProm.fontTekNum, GolemFont)

        ptxtDolzi.PostaviFormat(2, 2, 1000000000, Me.bIznosFormat)
        ptxtPobar.PostaviFormat(2, 2, 1000000000, Me.bIznosFormat)
        ptxtDanok1.PostaviFormat(2, 2, 1000000000, Me.bIznosFormat)
        ptxtDanok2.PostaviFormat(2, 2, 1000000000, Me.bIznosFormat)


        Me.ptxtDolziDev.PostaviFormat(2, 2, 1000000000, bIznosFormat)
        Me.ptxtPobarDev.PostaviFormat(2, 2, 1000000000, bIznosFormat)
        Me.ptxtKurs.PostaviFormat(4, 6, 1000000000, bKursFormat)

        Me.ptxtBrojDok.Font = WinTrgNumFont
        Me.ptxtOrgEd.Font = WinTrgNumFont
        Me.ptxtDiv.Font = WinTrgNumFont
        Me.ptxtSifKup.Font = WinTrgNumFont
        Me.ptxtDolzi.Font = WinTrgNumFont
        Me.ptxtPobar.Font = WinTrgNumFont
        Me.ptxtDanok1.Font = WinTrgNumFont
        Me.ptxtDanok2.Font = WinTrgNumFont
        Me.ptxtRazlika.Font = WinTrgNumFont
        Me.ptxtDolziDev.Font = WinTrgNumFont
        Me.ptxtPobarDev.Font = WinTrgNumFont
        Me.ptxtKurs.Font = WinTrgNumFont
        Me.ptxtKojaVal.Font = WinTrgNumFont

        ' The difference is only ever filled by ProveriDanoci, so Tab skips it.
        Me.ptxtRazlika.TabStop = False

        ptxtDanokNeOdb.PostaviFormat(2, 2, 1000000000, bIznosFormat)


        ForsirajNajlevoNajgore()

        Me.ActiveControl = Me.ptxtBrojDok

    End Sub

    ''' <summary>
    ''' Write-only flags that the caller sets before the form is shown; the Activated handler reads
    ''' them to choose which groups are visible.
    ''' </summary>
    Public WriteOnly Property DaliDev() As String
        Set(ByVal Value As String)
            Me.bDaliDev = Value
        End Set
    End Property

    Public WriteOnly Property DaliKup() As String
        Set(ByVal Value As String)
            Me.bDaliKup = Value
        End Set
    End Property

    Public WriteOnly Property DaliOrg() As String
        Set(ByVal Value As String)
            Me.bDaliOrg = Value
        End Set
    End Property

    ''' <summary>
    ''' Recomputes visibility on every activation, so flags changed between activations take effect
    ''' the next time. The document number and local debit and credit are always shown.
    ''' </summary>
    Private Sub NorrelorGst_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        Me.Izbra = True

        Dim ima As Boolean

        ' The whole currency group, with currency, rate and both currency amounts, appears only
        ' for "D".
        If Me.bDaliDev = "D" Then ima = True Else ima = False
        Me.plblKojaVal.Visible = ima
        Me.plblImeVal.Visible = ima
        Me.ptxtKojaVal.Visible = ima
        Me.plblKurs.Visible = ima
        Me.ptxtKurs.Visible = ima
        Me.plblDolziDev.Visible = ima
        Me.ptxtDolziDev.Visible = ima
        Me.plblPobarDev.Visible = ima
        Me.ptxtPobarDev.Visible = ima

        If Me.bDaliOrg = "D" Then ima = True Else ima = False
        Me.plblOrgEd.Visible = ima
        Me.plblImeOrgEd.Visible = ima
        Me.ptxtOrgEd.Visible = ima

        Me.plblBrojDok.Visible = True
        Me.ptxtBrojDok.Visible = True
        Me.plblDolzi.Visible = True
        Me.ptxtDolzi.Visible = True
        Me.plblPobar.Visible = True
        Me.ptxtPobar.Visible = True

        ' Customer and salesperson rows are shown for both "D" and "K".
        If Me.bDaliKup = "D" OrElse Me.bDaliKup = "K" Then ima = True Else ima = False
        Me.plblSifKup.Visible = ima
        Me.plblImeKup.Visible = ima
        Me.ptxtSifKup.Visible = ima
        Me.plblSifPat.Visible = ima
        Me.ptxtSifPat.Visible = ima
        Me.plblImePat.Visible = ima

        ' Tax fields appear only with customer fields. They need either a local-currency posting
        ' or bNorrelorDanokDev set to "D".
        If (Me.bDaliDev <> "D" AndAlso (Me.bDaliKup = "D" OrElse Me.bDaliKup = "K")) _
                 OrElse (Me.bNorrelorDanokDev = "D" AndAlso (Me.bDaliKup = "D" OrElse Me.bDaliKup = "K")) Then
            ima = True
        Else
            ima = False
        End If
        Me.plblDanok1.Visible = ima
        Me.ptxtDanok1.Visible = ima
        Me.plblDanok2.Visible = ima
        Me.ptxtDanok2.Visible = ima
        Me.plblRazlika.Visible = ima
        Me.ptxtRazlika.Visible = ima

        ' The non-deductible tax row follows the same rule as the other tax fields.
        Me.plblDanokNeOdb.Visible = ima
        Me.ptxtDanokNeOdb.Visible = ima

    End Sub

    ''' <summary>
    ''' A debit edit first refreshes the tax check, then, for currency postings, clears the credit
    ''' side and derives a new rate from the local and currency debit.
    ''' </summary>
    Private Sub ptxtDolzi_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptxtDolzi.Validated
        ProveriDanoci()
        ProveriDenIzmDolzi(False)
    End Sub

    Private Sub ptxtPobar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptxtPobar.Validated
        ProveriDanoci()
        ProveriDenIzmPobar(False)
    End Sub

    Private Sub ptxtDanok1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptxtDanok1.Validated
        ProveriDanoci()
    End Sub

    Private Sub ptxtDanok2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptxtDanok2.Validated
        ProveriDanoci()
    End Sub

    ''' <summary>
    ''' A currency debit edit converts it to local debit at the current rate.
    ''' </summary>
    Private Sub ptxtDevDolzi_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptxtDolziDev.Validated
        ProveriDenIzmDolzi(True)
    End Sub

    Private Sub ptxtDevPobar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptxtPobarDev.Validated
        ProveriDenIzmPobar(True)
    End Sub

    ''' <summary>
    ''' A rate edit recomputes both local amounts from the currency amounts.
    ''' </summary>
    Private Sub ptxtKurs_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptxtKurs.Validated
        ProveriKursIzm()
    End Sub

    ''' <summary>
    ''' Backs the tax base out of each tax at its rate and checks that debit plus credit equals base
    ''' plus taxes. Example: rate1 18, rate2 0, Danok1 18, Dolzi 118, Pobar 0 gives OsnDan 18 / 0.18
    ''' = 100 and Razlika 118 - 100 - 18 = 0, shown green.
    ''' </summary>
    Private Sub ProveriDanoci()

        Dim Dolzi, Pobar, Danok1, Danok2, Razlika, OsnDan, DanNeOdb As Decimal

        Dolzi = Konv.TxtVoDec(ptxtDolzi.Text)
        Pobar = Konv.TxtVoDec(ptxtPobar.Text)
        Danok1 = Konv.TxtVoDec(ptxtDanok1.Text)
        Danok2 = Konv.TxtVoDec(ptxtDanok2.Text)
        DanNeOdb = Konv.TxtVoDec(Me.ptxtDanokNeOdb.Text)
        ' With both rates zero the base is the whole amount, so the difference comes out as minus
        ' the taxes entered.
        If bProcDDV1 = 0 AndAlso bProcDDV2 = 0 Then
            OsnDan = Dolzi + Pobar
        ElseIf bProcDDV2 = 0 Then
            OsnDan = Danok1 / (bProcDDV1 / 100)
        ElseIf bProcDDV1 = 0 Then
            OsnDan = Danok2 / (bProcDDV2 / 100)
        Else
            OsnDan = Danok1 / (bProcDDV1 / 100) + Danok2 / (bProcDDV2 / 100)
        End If

        Razlika = Dolzi + Pobar - OsnDan - Danok1 - Danok2

        ' The difference is shown only when at least one tax is entered.
        If Danok1 <> 0 OrElse Danok2 <> 0 Then ptxtRazlika.Text = Razlika.ToString(bIznosFormat) Else ptxtRazlika.Text = ""

        ' WhiteSmoke means no tax entered, Pink a difference above 1 in absolute value, and
        ' GreenYellow a difference within 1. The test re-reads the formatted text, so it sees the
        ' value as displayed.
        If Danok1 = 0 AndAlso Danok2 = 0 Then
            ptxtRazlika.BackColor = System.Drawing.Color.WhiteSmoke
        ElseIf Math.Abs(Konv.TxtVoDec(ptxtRazlika.Text)) > 1 Then
            ptxtRazlika.BackColor = System.Drawing.Color.Pink
        Else
            ptxtRazlika.BackColor = System.Drawing.Color.GreenYellow
        End If
    End Sub

    ''' <summary>
    ''' Runs only for currency postings, and acts only when the edited value is non-zero and differs
    ''' from its value at Enter. It zeroes both credit fields because a line carries either debit or
    ''' credit. From the currency field it converts at the rate: 100 at rate 61.5 gives 6150 before
    ''' Zaokr rounding. From the local field it derives the rate instead: 6150 / 100 = 61.5, rounded
    ''' to 6 decimals, and leaves the rate alone when the currency debit is 0.
    ''' </summary>
    Private Sub ProveriDenIzmDolzi(ByVal OdDev As Boolean)

        If bDaliDev = "D" Then

            Dim Iznos As Decimal

            If OdDev Then
                Iznos = Konv.TxtVoDec(ptxtDolziDev.Text)
            Else
                Iznos = Konv.TxtVoDec(ptxtDolzi.Text)
            End If

            If If(OdDev, bBeseDolziDev, bBeseDolzi) <> Iznos AndAlso Iznos <> 0 Then
                ptxtPobar.Text = (0).ToString(bIznosFormat)
                ptxtPobarDev.Text = (0).ToString(Me.bIznosFormat)
                Dim dev As Decimal = Konv.TxtVoDec(ptxtDolziDev.Text)
                If OdDev Then
                    Dim Kurs As Decimal = Konv.TxtVoDec(ptxtKurs.Text)
                    ptxtDolzi.Text = UnvZaokr.Zaokr(dev * Kurs, Me.bZaokrDevVoDen).ToString(Me.bIznosFormat)
                ElseIf dev <> 0 Then
                    Dim NovKurs As Decimal = Math.Round((Iznos / dev), 6)
                    ptxtKurs.Text = NovKurs.ToString(bKursFormat)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of ProveriDenIzmDolzi for the credit side; it clears the debit fields and converts or
    ''' derives the rate from the credit pair.
    ''' </summary>
    Private Sub ProveriDenIzmPobar(ByVal OdDev As Boolean)

        If bDaliDev = "D" Then

            Dim Iznos As Decimal

            If OdDev Then
                Iznos = Konv.TxtVoDec(ptxtPobarDev.Text)
            Else
                Iznos = Konv.TxtVoDec(ptxtPobar.Text)
            End If

            If If(OdDev, bBesePobarDev, bBesePobar) <> Iznos AndAlso Iznos <> 0 Then
                ptxtDolzi.Text = (0).ToString(bIznosFormat)
                ptxtDolziDev.Text = (0).ToString(Me.bIznosFormat)
                Dim dev As Decimal = Konv.TxtVoDec(ptxtPobarDev.Text)
                If OdDev Then
                    Dim Kurs As Decimal = Konv.TxtVoDec(ptxtKurs.Text)
                    ptxtPobar.Text = UnvZaokr.Zaokr(dev * Kurs, Me.ZaokrDevVoDen).ToString(Me.bIznosFormat)
                ElseIf dev <> 0 Then
                    Dim NovKurs As Decimal = Math.Round((Iznos / dev), 6)
                    ptxtKurs.Text = NovKurs.ToString(bKursFormat)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only a rate that differs from its value at Enter recomputes both local amounts from the
    ''' currency amounts, using the same Zaokr rounding as the per-field conversions.
    ''' </summary>
    Private Sub ProveriKursIzm()

        If bDaliDev = "D" Then
            Dim NovKurs As Decimal = Konv.TxtVoDec(ptxtKurs.Text)
            If NovKurs <> bBeseKurs Then
                ptxtDolzi.Text = UnvZaokr.Zaokr(Konv.TxtVoDec(ptxtDolziDev.Text) * NovKurs, Me.bZaokrDevVoDen).ToString(bIznosFormat)
                ptxtPobar.Text = UnvZaokr.Zaokr(Konv.TxtVoDec(ptxtPobarDev.Text) * NovKurs, Me.bZaokrDevVoDen).ToString(bIznosFormat)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Snapshot compared in ProveriDenIzmDolzi to detect a real change.
    ''' </summary>
    Private Sub ptxtDolzi_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptxtDolzi.Enter
        Me.bBeseDolzi = Konv.TxtVoDec(Me.ptxtDolzi.Text)
    End Sub

    Private Sub ptxtDevDolzi_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptxtDolziDev.Enter
        Me.bBeseDolziDev = Konv.TxtVoDec(Me.ptxtDolziDev.Text)
    End Sub

    ''' <summary>
    ''' When rate suggestion is "D" and the rate is 0 or 1, looks up the rate for the chosen
    ''' currency on the document date. A non-zero result is written into the field and also becomes
    ''' the baseline, so ProveriKursIzm treats it as unchanged unless the user edits it further.
    ''' </summary>
    Private Sub ptxtKurs_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptxtKurs.Enter
        Me.bBeseKurs = Konv.TxtVoDec(Me.ptxtKurs.Text)
        If Me.bGLKPredlKurs = "D" AndAlso (Me.bBeseKurs = 0 OrElse Me.bBeseKurs = 1) Then
            ' Without a currency code there is nothing to look up, so the rate is left as entered.
            If Me.ptxtKojaVal.Text.Trim <> "" Then
                Me.bBeseKurs = BazaKrsVaznost.DajKursZaDatum(Me.ptxtKojaVal.Text, Me.bDatDok, 0, 0, 0)
                If Me.bBeseKurs <> 0 Then Me.ptxtKurs.Text = Me.bBeseKurs.ToString
            End If
        End If
    End Sub

    Private Sub ptxtPobar_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptxtPobar.Enter
        Me.bBesePobar = Konv.TxtVoDec(Me.ptxtPobar.Text)
    End Sub

    Private Sub ptxtDevPobar_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptxtPobarDev.Enter
        Me.bBesePobarDev = Konv.TxtVoDec(Me.ptxtPobarDev.Text)
    End Sub

    ''' <summary>
    ''' Any change here also re-runs the tax check.
    ''' </summary>
    Private Sub ptxtDanokNeOdb_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptxtDanokNeOdb.Validated
        ProveriDanoci()
    End Sub
End Class
