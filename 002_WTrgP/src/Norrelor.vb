' Several small parameter forms and three sort comparers are defined here. Each form overrides
' NacrtajEkran to lay out its fields and DrugoLoad to set fonts, formats and focus afterwards.
' NorrelorDiviz's DrugoLoad reads the row array that its NacrtajEkran fills, so layout must run
' first. The division form spreads a booked amount across divisions, recalculates the distributed
' and remaining totals whenever a field validates, and lets '*' fill the focused field with the
' amount that balances the total. The comparers order items by a text field, object arrays by
' typed key pairs, and column styles by an ordinal string.
Imports WTrgP.Konv


Public Class NorrelorDiviz

    ''' <summary>
    ''' One on-screen row per division; index i of bacPodatoci matches index i of bacDivizii.
    ''' </summary>
    Private Structure lblTxtParovi
        Dim lbl As Label
        Dim txt As NumTextBox
        Dim Sifra_Div As String
    End Structure

    Private bIznosFormat As String

    ''' <summary>
    ''' Arrays are reference types, so this is the caller's own array, and VrednPoDivizii writes the
    ''' edited amounts back into it.
    ''' </summary>
    Private bacDivizii() As BazaDivizii.DivizStr
    Private bacPodatoci() As lblTxtParovi
    Private bKolkuDiv As Integer
    ''' <summary>
    ''' Target total that the division amounts must add up to; the remainder is measured against it.
    ''' </summary>
    Private bKnizeno As Decimal

    Public Sub New(ByVal AktMoznost As String, ByVal wacDivizii() As BazaDivizii.DivizStr, ByVal wKnizeno As Decimal)

        'This call is required by the Windows Form Designer.
        MyBase.New("", AktMoznost)
        InitializeComponent()
        bacDivizii = wacDivizii
        bKolkuDiv = bacDivizii.Length
        bKnizeno = wKnizeno


    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()

        Const VisTekPole = 8

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 720, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        lblOpisHelp.Text = "izramni preku tekovno pole"
        lblOpisHelp.Font = New System.Drawing.Font(fontTek, 10, FontStyle.Regular)

        DodPoleMe("kniz-vo-nalog", VisTekPole, lblZadadeno, lbltxtZadadeno)
        DodPoleMeDesno("raspredeleno", VisTekPole, lblZbir, lbltxtZbir)

        DodLabelaMe("prazen", lblHelp)
        lblHelp.BorderStyle = BorderStyle.FixedSingle
        lblHelp.Font = New System.Drawing.Font(fontTek, 11, FontStyle.Regular)
        lblHelp.Text = "so * (yvezda) izramni preku tekovno pole"

        DodPoleMeDesno("neraspredeleno", VisTekPole, lblOstatok, lbltxtOstatok)

        ' Sized to one entry per division before the loop fills each slot with its label, box and
        ' code.
        ReDim bacPodatoci(bKolkuDiv - 1)

        For i As Integer = 0 To bKolkuDiv - 1
            Dim lblLab As New Label
            Dim txtVred As New NumTextBox
            Dim ImeSif As String = BazaDivizii.DajIme(bacDivizii(i).Sifra_Div)
            ' Label text is PrefixNeKod, the division code, a space and the trimmed division name.
            DodPoleMe(PrefixNeKod + bacDivizii(i).Sifra_Div + " " & _
                    ImeSif.Trim(), _
                    12, _
                    lblLab, _
                    txtVred)
            ' Unformatted at this point; DrugoLoad rewrites it with bIznosFormat once that format
            ' is available.
            txtVred.Text = bacDivizii(i).IznosDiv.ToString

            With lblLab
                ' The label grows by 150 and the box moves right by the same 150, so the wider
                ' label does not overlap the box.
                .Width += 150
            End With

            With txtVred
                .Left += 150
            End With

            ' Leaving a field after validation recalculates the distributed sum and remainder.
            AddHandler txtVred.Validated, AddressOf Pole_Validiraj
            With bacPodatoci(i)
                .Sifra_Div = bacDivizii(i).Sifra_Div
                .txt = txtVred
                .lbl = lblLab
            End With
        Next

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()


    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 720
    End Function

    Protected Overrides Sub DrugoLoad()
        Dim tfSitni As New Font(fontTek, 10)
        Dim tfSitniNum As New Font(fontTekNum, 10)
        Me.Width += 180

        ' bIznosFormat is passed here before any amount below is formatted with it, so this call
        ' must stay ahead of those lines.
        lbltxtZbir.PostaviFormat(0, 2, 1000000000, bIznosFormat)

        ForsirajNajlevoNajgore()
        For i As Integer = 0 To bKolkuDiv - 1
            With bacPodatoci(i)
                .txt.Font = tfSitniNum
                .lbl.Font = tfSitni
                .txt.Text = bacDivizii(i).IznosDiv.ToString(bIznosFormat)
            End With
        Next

        ' The three summary boxes only show computed values, so they are read-only and skipped by
        ' Tab.
        With lbltxtZadadeno
            .ReadOnly = True
            .TabStop = False
        End With
        lblZadadeno.Font = tfSitni

        With lbltxtZbir
            .ReadOnly = True
            .TabStop = False
        End With
        lblZbir.Font = tfSitni

        With lbltxtOstatok
            .ReadOnly = True
            .TabStop = False
        End With
        lblOstatok.Font = tfSitni

        lbltxtZadadeno.Text = bKnizeno.ToString(bIznosFormat)
        ' Fills the summary boxes for the initial amounts before the user edits anything.
        CistoPresmetaj()
        Me.ActiveControl = bacPodatoci(0).txt



    End Sub

    Private Sub Pole_Validiraj(ByVal sender As Object, ByVal e As System.EventArgs)
        CistoPresmetaj()
    End Sub

    ''' <summary>
    ''' Sums every row with ObjVoDec and shows remainder = booked − sum; green only when it is
    ''' exactly zero. Example: booked 1000, rows 600 and 300 → distributed 900, remainder 100, pink.
    ''' </summary>
    Private Sub CistoPresmetaj()
        Dim vpKol As Decimal
        For i As Integer = 0 To bKolkuDiv - 1
            vpKol += Konv.ObjVoDec(bacPodatoci(i).txt.Text)
        Next
        lbltxtZbir.Text = vpKol.ToString(bIznosFormat)


        Dim Vred As Decimal
        Vred = bKnizeno - vpKol
        With lbltxtOstatok
            .Text = Vred.ToString(bIznosFormat)
            If Vred = 0 Then
                .BackColor = Color.GreenYellow
            Else
                .BackColor = Color.Pink
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reading this property has a side effect: each box's text is parsed with TxtVoDec into
    ''' IznosDiv of the stored array, and that same array is returned.
    ''' </summary>
    Public ReadOnly Property VrednPoDivizii() As BazaDivizii.DivizStr()
        Get
            For i As Integer = 0 To bKolkuDiv - 1
                bacDivizii(i).IznosDiv = Konv.TxtVoDec(bacPodatoci(i).txt.Text)
            Next
            Return bacDivizii

        End Get
    End Property

    ''' <summary>
    ''' Builds "b", then code:text pairs joined by "a", then "b". Example: codes 01 and 02 showing
    ''' 600 and 400 give "b01:600a02:400b"; the text is taken exactly as displayed in each box.
    ''' </summary>
    Public ReadOnly Property SerVrednPoDivizii() As String
        Get
            Dim Prvput As Boolean
            Dim Vred As String = "b"
            Prvput = True
            For i As Integer = 0 To bKolkuDiv - 1
                If Prvput = False Then
                    Vred &= "a"
                Else
                    Prvput = False
                End If
                Vred &= bacPodatoci(i).Sifra_Div & ":" & bacPodatoci(i).txt.Text
            Next
            Return Vred & "b"
        End Get
    End Property

    Private Sub NorrelorDiviz_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' '*' acts only when the focused control's type name is exactly "NumTextBox"; any
        ' exception inside is swallowed, so a failed fill leaves the values unchanged.
        If e.KeyChar = "*" Then
            'ima vo produkcija nepredvidena greska ke vidam dali ke postojam
            Try
                If Me.ActiveControl.GetType.Name = "NumTextBox" Then
                    Dim txt As NumTextBox = Me.ActiveControl
                    Nadopolni(txt)
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sets the given field to booked minus the sum of all other rows, which brings the remainder
    ''' to zero. Example: booked 1000, other rows 600 → field becomes 400.
    ''' </summary>
    Private Sub Nadopolni(ByVal txtOrig As NumTextBox)
        Dim vpKol As Decimal
        For i As Integer = 0 To bKolkuDiv - 1
            ' Compares by reference to skip the row being filled, whatever its current text.
            If Not bacPodatoci(i).txt Is txtOrig Then
                vpKol += Konv.ObjVoDec(bacPodatoci(i).txt.Text)
            End If
        Next

        Dim Vred As Decimal
        Vred = bKnizeno - vpKol
        ' Written without bIznosFormat, unlike the rest of the form's amounts.
        txtOrig.Text = Vred.ToString

        CistoPresmetaj()
        ' After the fill, focus moves to cmdPrikazi, ready for confirmation.
        Me.ActiveControl = Me.cmdPrikazi
    End Sub

End Class

Public Class NorrelorDevKalkAnaliza

    Public Sub New(ByVal AktMoznost As String)

        'This call is required by the Windows Form Designer.
        MyBase.New("", AktMoznost)
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Two-decimal format shared by every amount this form displays and parses back.
    ''' </summary>
    Private bFormat As String = "0.00"

    Protected Overrides Function ImeIzvestaj() As String
        Return "Proverka na kalkulacija"
    End Function

    Protected Overrides Sub NacrtajEkran()

        Const VisTekPole = 15

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 250, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Mala)
        Dim SiteFont As New Font(fontTekNum, 12)

        NovContainer(pnlLev)
        NovBezGroup()

        ' Three fields compare the amount per article with the amount per document and show their
        ' difference; after a gap, three more do the same for the "car" amounts.
        NadoluTekMe(0.01)
        DodPoleMe("dizn-poartikli", VisTekPole, lblPoMatDok, txtPoMatDok)
        With txtPoMatDok
            .TextAlign = ContentAlignment.MiddleRight
            .BorderStyle = BorderStyle.FixedSingle
            .Font = SiteFont
        End With

        DodPoleMe("dizn-podok", VisTekPole, lblPoFinDok, txtPoFinDok)
        With txtPoFinDok
            .TextAlign = ContentAlignment.MiddleRight
            .BorderStyle = BorderStyle.FixedSingle
            .Font = SiteFont
        End With

        DodPoleMe("dizn-razl", VisTekPole, lblRazlika, txtRazlika)
        With txtRazlika
            .TextAlign = ContentAlignment.MiddleRight
            .BorderStyle = BorderStyle.FixedSingle
            .Font = SiteFont
        End With

        NadoluTekMe(1)
        DodPoleMe("dizn-car-poartikli", VisTekPole, lblCarPoMatDok, txtCarPoMatDok)
        With txtCarPoMatDok
            .TextAlign = ContentAlignment.MiddleRight
            .BorderStyle = BorderStyle.FixedSingle
            .Font = SiteFont
        End With

        DodPoleMe("dizn-car-podok", VisTekPole, lblCarPoFinDok, txtCarPoFinDok)
        With txtCarPoFinDok
            .TextAlign = ContentAlignment.MiddleRight
            .BorderStyle = BorderStyle.FixedSingle
            .Font = SiteFont
        End With

        DodPoleMe("dizn-car-razl", VisTekPole, lblCarRazlika, txtCarRazlika)
        With txtCarRazlika
            .TextAlign = ContentAlignment.MiddleRight
            .BorderStyle = BorderStyle.FixedSingle
            .Font = SiteFont
        End With


        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 450
    End Function

    ''' <summary>
    ''' Each setter formats its value and recomputes both differences, so the four values can be set
    ''' in any order; a box not yet set is parsed from its current text.
    ''' </summary>
    Public WriteOnly Property PoMatDok() As Decimal
        Set(ByVal Value As Decimal)
            txtPoMatDok.Text = Value.ToString(bFormat)
            PresmRazl()
        End Set
    End Property

    Public WriteOnly Property PoFinDok() As Decimal
        Set(ByVal Value As Decimal)
            txtPoFinDok.Text = Value.ToString(bFormat)
            PresmRazl()
        End Set
    End Property


    Public WriteOnly Property CarPoMatDok() As Decimal
        Set(ByVal Value As Decimal)
            txtCarPoMatDok.Text = Value.ToString(bFormat)
            PresmRazl()
        End Set
    End Property

    Public WriteOnly Property CarPoFinDok() As Decimal
        Set(ByVal Value As Decimal)
            txtCarPoFinDok.Text = Value.ToString(bFormat)
            PresmRazl()
        End Set
    End Property

    Private Sub PresmRazl()
        'presmetka i obojuvanje na razlikata
        Dim Razlika As Decimal

        ' The difference is taken from the displayed text, so it uses values already rounded to
        ' two decimals.
        Razlika = TxtVoDec(txtPoMatDok.Text) - TxtVoDec(txtPoFinDok.Text)
        txtRazlika.Text = Razlika.ToString(bFormat)
        ' An absolute difference below 1 counts as a match: 100.40 vs 100.00 gives 0.40, green;
        ' 101.00 vs 100.00 gives 1.00, pink.
        If Math.Abs(Razlika) < 1 Then
            txtRazlika.BackColor = Color.LightGreen
        Else
            txtRazlika.BackColor = Color.LightPink
        End If

        Dim CarRazlika As Decimal

        CarRazlika = TxtVoDec(txtCarPoMatDok.Text) - TxtVoDec(txtCarPoFinDok.Text)
        txtCarRazlika.Text = CarRazlika.ToString(bFormat)
        ' Same tolerance of less than 1 applied to the "car" pair.
        If Math.Abs(CarRazlika) < 1 Then
            txtCarRazlika.BackColor = Color.LightGreen
        Else
            txtCarRazlika.BackColor = Color.LightPink
        End If

    End Sub
End Class

''' <summary>
''' Asks for a from-date and a to-date, with focus starting on the from-date.
''' </summary>
Public Class NorrelorDatOdDo

    Public Sub New(ByVal AktMoznost As String)

        'This call is required by the Windows Form Designer.
        MyBase.New("", AktMoznost)
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()

        Const VisTekPole = 8

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 250, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01)
        DodPoleMe("m-datod", VisTekPole, lblDatumOd, txtDatumOd)
        DodPoleMe("m-datdo", VisTekPole, lblDatumDo, txtDatumDo)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtDatumOd
    End Sub
End Class


Public Class NorrelorDat

    Public Sub New(ByVal AktMoznost As String)

        'This call is required by the Windows Form Designer.
        MyBase.New("", AktMoznost)
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Label key for the single date field; NacrtajEkran reads it, so it must be set before layout
    ''' runs.
    ''' </summary>
    Public ImeDatum As String = "trajnost"

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overrides Sub NacrtajEkran()
        Const VisTekPole = 8

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 250, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01)
        DodPoleMe(ImeDatum, VisTekPole, lblDatumOd, txtDatumOd)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 300
    End Function

    Protected Overrides Sub DrugoLoad()
        ' The window caption is fixed here regardless of ImeDatum.
        Me.Text = "PODATOCI PONUDA"
        Me.ActiveControl = txtDatumOd
    End Sub

End Class

''' <summary>
''' Two code fields, each with a description label beside it; focus starts on the first.
''' </summary>
Public Class NorrelorBojaVel

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Function TocnaVisina() As Integer
        Return 250
    End Function

    Protected Overrides Sub NacrtajEkran()
        Const VisTekPole = 8

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 250, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01)
        DodPoleOpisMe("p-art", VisTekPole, lblArt, txtArt, lblImeArt, 10)
        DodPoleOpisMe("boja", 5, lblSifBoja, txtSifBoja, lblImeBoja, 30)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.Width += 50
        Me.ActiveControl = txtArt
    End Sub
End Class

Public Class PodrPoRbr
    Implements IComparer
    Public Function Compare(ByVal o1 As Object, ByVal o2 As Object) As Integer Implements System.Collections.IComparer.Compare

        ' Nothing sorts after any item, and two Nothing values are equal.
        If o1 Is Nothing And o2 Is Nothing Then
            Return 0
        End If
        If o1 Is Nothing Then
            Return 1
        End If
        If o2 Is Nothing Then
            Return -1
        End If

        Dim s1 As clGStavUI = o1
        Dim s2 As clGStavUI = o2

        ' CompareMethod.Text compares sRbrNalog case-insensitively.
        Return StrComp(s1.Stavki.sRbrNalog, s2.Stavki.sRbrNalog, CompareMethod.Text)

    End Function
End Class

Public Class PodrediMultiPole
    Implements IComparer

    ''' <summary>
    ''' Each item is an object array of alternating type tag and value: "N" compares decimals, "D"
    ''' dates, and anything else strings. The first unequal pair decides. Example: {"N",5,"S","b"}
    ''' vs {"N",5,"S","a"} → the 5s are equal, then "b" &gt; "a" gives a positive result.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim vArrX As Object() = x
        Dim vArrY As Object() = y
        ' The pair count and tags come from x only, so y must have the same layout.
        Dim KolPodred As Integer = vArrX.Length
        Dim Vrednost As Integer = 0
        For Podred As Integer = 0 To KolPodred - 1 Step 2
            Select Case ObjVoStr(vArrX(Podred))
                Case "N"
                    Dim vrX As Decimal = ObjVoDec(vArrX(Podred + 1))
                    Dim vrY As Decimal = ObjVoDec(vArrY(Podred + 1))
                    Vrednost = vrX.CompareTo(vrY)
                    If Vrednost <> 0 Then
                        Return Vrednost
                    End If
                Case "D"
                    Dim DateX As Date = ObjVoDate(vArrX(Podred + 1))
                    Dim DateY As Date = ObjVoDate(vArrY(Podred + 1))
                    Vrednost = DateX.CompareTo(DateY)
                    If Vrednost <> 0 Then
                        Return Vrednost
                    End If
                Case Else
                    Dim StrX As String = ObjVoStr(vArrX(Podred + 1))
                    Dim StrY As String = ObjVoStr(vArrY(Podred + 1))
                    Vrednost = StrX.CompareTo(StrY)
                    If Vrednost <> 0 Then
                        Return Vrednost
                    End If
            End Select
        Next
        ' Reached only when every pair is equal, so the result is 0.
        Return Vrednost
    End Function
End Class

Public Class PodrediCol
    Implements IComparer


    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim Col1 As DataGridMojColumnStyle = x
        Dim Col2 As DataGridMojColumnStyle = y
        ' Ordinal comparison orders Podredlivo by character code, so case matters and culture does
        ' not.
        Return String.CompareOrdinal(Col1.Podredlivo, Col2.Podredlivo)

    End Function 'IComparer.Compare
End Class
