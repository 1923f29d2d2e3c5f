' Builds a parameter form that exports up to seven data sets to .xls files, one for each entry
' checked in a list. NacrtajEkran lays out the date range, the chSite checkbox, the checklist and
' the filter fields, and DrugoLoad fills the list and sets the defaults. IzvrsiPrikaz counts the
' checked entries and then runs one IzvExcel call per entry, in list order. ExcelOK and ExcelKO
' report each result in lblPoraka1. The fields k and BrCekirani are shared by these three methods,
' so each export block must advance k exactly once.
Imports WBaza.modGlobal, WBaza.Tabeli, X.modPrv, X.Tabeli

Partial Public Class PodgExcel
    Private GreskaProv As New ErrorProvider
    Private lblOd, lblDo, lblCh As New Label
    ''' <summary>
    ''' Start and end of the date range. A value change in either box unchecks chSite through the
    ''' handlers at the end of the class.
    ''' </summary>
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblPoraka, lblPoraka1 As New Label
    Private lblExcel As New Label
    Private lstExcel As New CheckedListBox
    ''' <summary>
    ''' Entry names in the same order as the checklist. ExcelOK and ExcelKO index it by k to label
    ''' each result line.
    ''' </summary>
    Private sKojExcel(6) As String
    ''' <summary>
    ''' k is the position of the checklist entry being handled. BrCekirani is the number of checked
    ''' entries not yet reported.
    ''' </summary>
    Private k, BrCekirani As Integer
    ''' <summary>
    ''' Message of the latest failed export, which ExcelKO appends to its result line.
    ''' </summary>
    Private Greska As String
    Private lblGOrgEd, lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblArt, lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo, lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Private lblTipDokVlez As New Label
    Private WithEvents txtTipDokVlez As New OpstTextBox
    Private lblTipFinDok As New Label
    Private WithEvents txtTipFinDok As New OpstTextBox


    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    Protected Overrides Function ImeIzvestaj() As String
        Return "EKSPORTIRAWE VO DOKUMENT"
    End Function
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "Storic"
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("p-kniganasl", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Sredna)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblCh, chSite)
        DodPoleMe("prazen", 15, lblExcel, lstExcel)
        NadoluTekMe(1.5)
        DodPoleMe("prazen", 35, lblPoraka, lblPoraka1)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        DodPoleMe("p-tipdok_vl", 8, lblTipDokVlez, txtTipDokVlez)
        DodPoleMe("p-dok_findok", 8, lblTipFinDok, txtTipFinDok)

        ZavrsiNovBezGroup()
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOd
        chSite.Top = chSite.Top - 10
        chSite.Text = resTek.GetStrRob("p-check")
        ' Defaults the start date to the value DatVre.PrvDatumGod gives for the current moment.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        lblPoraka1.Height = 200
        lblPoraka1.Font = New Font(fontTekNum, 9)
        lblPoraka1.Left = 10
        lblPoraka.Top = lblPoraka.Top - 50
        cmdPrikazi.Image = Image.FromFile(PatekaExe & "excel55.gif")
        cmdPrikazi.Text = ">>>>"

        lstExcel.Height = 100
        lstExcel.Width = 140
        lstExcel.Font = New Font(fontTekNum, 9)
        ' The list must be filled here, because IzvrsiPrikaz reads it by position from 0 to 6.
        Dodaj()
        IminjataPostavi()

    End Sub
    ''' <summary>
    ''' Adds the seven entries, all checked at first. Their order must match sKojExcel and the order
    ''' of the export blocks in IzvrsiPrikaz.
    ''' </summary>
    Private Sub Dodaj()
        Const PoCek As Boolean = True
        lstExcel.Items.Add("Items", PoCek)
        lstExcel.Items.Add("Input_LC", PoCek)
        lstExcel.Items.Add("Customer", PoCek)
        lstExcel.Items.Add("Stock", PoCek)
        lstExcel.Items.Add("Inventor", PoCek)
        lstExcel.Items.Add("Town", PoCek)
        lstExcel.Items.Add("Agents", PoCek)
    End Sub
    Private Sub IminjataPostavi()
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtTipDokVlez.Name = "tTipDokVlez"
        txtTipFinDok.Name = "tTipFinDok"
    End Sub
    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.3)
    End Function
    ''' <summary>
    ''' Clears the previous messages, so each run shows only its own results.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Const PoCek As Boolean = True
        lblPoraka1.Text = ""
        Dim Vo1, Vo2 As String
        ' When chSite is checked, Vo1 and Vo2 are never assigned and go to the dated exports as
        ' Nothing. Vo2 holds the start date and is passed before Vo1.
        If Not chSite.Checked Then
            Vo2 = Convert.ToString(txtOd.Value)
            Vo1 = Convert.ToString(txtDo.Value)
        End If
        ' Refilled on every run, so the message labels always line up with the list positions.
        ReDim sKojExcel(6)
        sKojExcel(0) = "Items"
        sKojExcel(1) = "Input_LC"
        sKojExcel(2) = "Customer"
        sKojExcel(3) = "Stock"
        sKojExcel(4) = "Inventor"
        sKojExcel(5) = "Town"
        sKojExcel(6) = "Agents"

        BrCekirani = 0
        ' Checked entries are counted before any export runs, so ExcelOK and ExcelKO can count
        ' down to the last one.
        For k = 0 To lstExcel.Items.Count - 1
            If lstExcel.GetItemChecked(k) = PoCek Then BrCekirani = BrCekirani + 1
        Next

        ' Each block below handles list entry k. If the entry is checked, the export runs and
        ' ExcelOK or ExcelKO advance k; otherwise the Else branch advances it. For example, with
        ' only Customer checked, k moves from 0 to 1 to 2, the Customer call runs, and ExcelOK
        ' labels it sKojExcel(2).
        k = 0
        If lstExcel.GetItemChecked(k) = PoCek Then
            Try
                ' Items is the only export that takes the financial document type. Input and
                ' Customer take the incoming document type instead.
                IzvExcel.Items(KadeIzv, Vo2, Vo1, txtTipFinDok.Text, txtArtOd.Text, txtArtDo.Text, txtGOrgEd.Text)
                ExcelOK()
            Catch exI As Exception
                Greska = exI.Message
                ExcelKO()
            End Try
        Else
            k = k + 1
        End If

        If lstExcel.GetItemChecked(k) = PoCek Then
            Try
                IzvExcel.Input(KadeIzv, Vo2, Vo1, txtArtOd.Text, txtArtDo.Text, txtGOrgEd.Text, txtTipDokVlez.Text)
                ExcelOK()
            Catch exI As Exception
                Greska = exI.Message
                ExcelKO()
            End Try
        Else
            k = k + 1
        End If

        If lstExcel.GetItemChecked(k) = PoCek Then
            Try
                IzvExcel.Customer(KadeIzv, Vo2, Vo1, txtArtOd.Text, txtArtDo.Text, txtGOrgEd.Text, txtTipDokVlez.Text)
                ExcelOK()
            Catch exI As Exception
                Greska = exI.Message
                ExcelKO()
            End Try
        Else
            k = k + 1
        End If

        ' Stock and Inventor both go through IzvExcel.Inventor and differ only in the name
        ' argument. Both take the end date straight from txtDo, even when chSite is checked.
        If lstExcel.GetItemChecked(k) = PoCek Then
            Try
                IzvExcel.Inventor(KadeIzv, Convert.ToString(txtDo.Value), "Stock", txtArtOd.Text, txtArtDo.Text, txtGOrgEd.Text)
                ExcelOK()
            Catch exI As Exception
                Greska = exI.Message
                ExcelKO()
            End Try
        Else
            k = k + 1
        End If

        If lstExcel.GetItemChecked(k) = PoCek Then
            Try
                IzvExcel.Inventor(KadeIzv, Convert.ToString(txtDo.Value), "Inventor", txtArtOd.Text, txtArtDo.Text, txtGOrgEd.Text)
                ExcelOK()
            Catch exI As Exception
                Greska = exI.Message
                ExcelKO()
            End Try
        Else
            k = k + 1
        End If

        ' Town and Agents get only KadeIzv and two fixed names, with no dates or filters.
        If lstExcel.GetItemChecked(k) = PoCek Then
            Try
                IzvExcel.Matic(KadeIzv, "Grad", "Town")
                ExcelOK()
            Catch exI As Exception
                Greska = exI.Message
                ExcelKO()
            End Try
        Else
            k = k + 1
        End If

        If lstExcel.GetItemChecked(k) = PoCek Then
            Try
                IzvExcel.Matic(KadeIzv, "Patnici", "Agents")
                ExcelOK()
            Catch exI As Exception
                Greska = exI.Message
                ExcelKO()
            End Try
        Else
            k = k + 1
        End If

    End Sub
    ''' <summary>
    ''' Appends a success line for sKojExcel(k), then moves k on to the next entry. If no entry is
    ''' checked, BrCekirani starts at 0, neither reporter runs, and the closing line never appears.
    ''' </summary>
    Private Sub ExcelOK()
        lblPoraka1.Text = lblPoraka1.Text & sKojExcel(k) & ".xls e eksportiran" & ControlChars.NewLine
        k = k + 1
        ' BrCekirani counts the checked entries still to run. For example, with all seven
        ' checked, the message shows after the seventh block.
        BrCekirani = BrCekirani - 1
        If BrCekirani = 0 Then lblPoraka1.Text = lblPoraka1.Text & ControlChars.NewLine & "EKSPORTIRANJETO E ZAVRSENO !"
    End Sub
    ''' <summary>
    ''' Reports a failure for sKojExcel(k) with the text held in Greska. It then advances k and the
    ''' countdown just as ExcelOK does, so a failed export still counts toward the closing line.
    ''' </summary>
    Private Sub ExcelKO()
        lblPoraka1.Text = lblPoraka1.Text & ControlChars.NewLine & sKojExcel(k) & ".xls ne e eksportiran"
        lblPoraka1.Text = lblPoraka1.Text & "  " & Greska & ControlChars.NewLine
        k = k + 1
        BrCekirani = BrCekirani - 1
        If BrCekirani = 0 Then lblPoraka1.Text = lblPoraka1.Text & ControlChars.NewLine & "EKSPORTIRANJETO E ZAVRSENO !"
    End Sub
    ''' <summary>
    ''' Choosing a start date unchecks chSite, so the next run passes the typed range.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Same as for the start date: editing the end date unchecks chSite.
    ''' </summary>
    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Returns seven menu keys, the first of them empty.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String(6) {"", _
                              "a-ispfakt", _
                              "a-kalk", _
                              "a-pregtipnal", _
                              "a-pregkomint", _
                              "a-pregart", _
                              "a-pregtipdok"}
    End Function

End Class
