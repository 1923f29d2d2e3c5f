' A parameter form for a report, derived from PodgOpst, collects a date range, a group or single
' entry code, a numeric value, a sales-type choice, a grouping choice and a checked list of
' document types, then passes them to IzvMater.PreglMesecIzvReal. NacrtajEkran builds the layout,
' DrugoLoad fills defaults and IzvrsiPrikaz turns the control states into one-letter codes for
' that call. Both layout and mapping read sKojIzv: "S" hides several fields and grouping options,
' while "M" adds the transit option and the payment checkbox. So KojIzv has to be set before the
' screen is drawn for it to shape the form.
Option Strict Off
Option Explicit On 
Partial Public Class PodgMesecIzvReal
    Inherits PodgOpst
    Dim GreskaProv As New ErrorProvider
    Dim cPrivFilt As PrivFilt

    ''' <summary>
    ''' Built from the comma-separated TekParam.TipDokProd. DrugoLoad checks these items in the
    ''' list, and they are checked again whenever chUvozenP is cleared.
    ''' </summary>
    Dim sTipDokProd() As String = Split(TekParam.TipDokProd, ",")
    ''' <summary>
    ''' The alternative set of items, checked in the list while chUvozenP is ticked.
    ''' </summary>
    Dim sTipDokCheck() As String = Split(TekParam.TipDokMesReal, ",")
    Dim lblOd As New Label
    Dim lblDo As New Label
    ''' <summary>
    ''' Editing either date clears chSite, because a picked date means a range is wanted.
    ''' </summary>
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox
    Dim lblch As New Label

    Dim lblPatnik As New Label
    Dim lblImePat As New Label
    ''' <summary>
    ''' txtPat and txtGrPat exclude each other: validating a non-empty value in one clears the
    ''' other, so at most one filter is normally sent.
    ''' </summary>
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Dim lblGrPat As New Label
    Dim lblImeGrPat As New Label
    Private WithEvents txtGrPat As New WTrgP.TugaSifra("GrPat", 6, lblImeGrPat, True, Nothing)
    Dim lblKurs As New Label
    Private WithEvents txtKurs As New NumTextBox(HorizontalAlignment.Right, "+0")

    Dim grboxProd As New GroupBox
    Private WithEvents optDoma As New OpstRadioButton
    Private WithEvents optIzvoz As New OpstRadioButton
    Private WithEvents optZaedno As New OpstRadioButton
    Private WithEvents optTranzit As New OpstRadioButton
    Private WithEvents chUvozenP As New OpstCheckBox
    Dim grboxGrupiraj As New GroupBox
    Private WithEvents optPatnici As New OpstRadioButton
    Private WithEvents optPodelba As New OpstRadioButton
    Private WithEvents optArtikal As New OpstRadioButton
    Private WithEvents optUpravnik As New OpstRadioButton
    Private WithEvents optZemja As New OpstRadioButton
    Private WithEvents optKomint As New OpstRadioButton
    Private WithEvents optRegoin As New OpstRadioButton
    Private WithEvents optBrend As New OpstRadioButton
    Private WithEvents chStavki As New OpstCheckBox
    Dim lblTipDokProd As New Label
    Dim lstTipDokProd As New OpstChkListBox
    ''' <summary>
    ''' Report variant code, exposed through KojIzv and read both while drawing and while building
    ''' the call.
    ''' </summary>
    Private sKojIzv As String = ""
    Dim lblPoUplati As New Label
    Dim chPoUplati As New OpstCheckBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        DodPoleMe("m-kurs_evro", 6, lblKurs, txtKurs)
        ' With "S" the txtPat field is never laid out, but IzvrsiPrikaz still passes its Text.
        If sKojIzv <> "S" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
        End If

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-gr_pat"), 5, lblGrPat, txtGrPat, lblImeGrPat, 10)
        ZavrsiNovBezGroup()
        NovGroupRadio(grboxProd, pnlLev, "")
        DodPoleRadio("m-domas_prod", optDoma)
        DodPoleRadio("m-izvoz", optIzvoz)
        If sKojIzv = "M" Then
            DodPoleRadio("tranzit", optTranzit)
        End If

        DodPoleRadio("p-zaedno", optZaedno)
        DodPoleCheckBox("m-uvozp", chUvozenP)
        ZavrsiGroupRadio(190)
        NovGroupRadio(grboxGrupiraj, pnlLev, "p-grp_po")
        DodPoleRadio("m-patnici", optPatnici)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art1"), optPodelba)
        ' With "S" only the first two grouping options exist, so sGrPo can only become "P" or "D".
        If sKojIzv <> "S" Then
            DodPoleRadio("p-art", optArtikal)
            DodPoleRadio("upravnik", optUpravnik)
            DodPoleRadio("m-zemja", optZemja)
            DodPoleRadio("komint", optKomint)
            DodPoleRadio("m-region", optRegoin)
            DodPoleRadio("brend", optBrend)
        End If

        DodPoleCheckBox("p-stavki", chStavki)
        ZavrsiGroupRadio(190)
        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01)
        If sKojIzv = "M" Then
            DodPoleMe("p-poupl", 16, lblPoUplati, chPoUplati)
        End If
        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Dim prom As Boolean = True
        Me.ActiveControl = txtOd
        txtOd.Value = DatVre.PrvDatumMesec(Now())
        txtDo.Value = Date.Today
        chSite.Text = resTek.GetStrRob("p-check")
        optDoma.Checked = True
        optPatnici.Checked = True
        txtKurs.Text = "61.5"
        ' The list is filled from sp_PodigniMatTipDok before the default items are checked, since
        ' checking needs the items to exist.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200
        lstTipDokProd.CekirajOdLista(sTipDokProd)
        ' The final layout moves grboxProd up 12, then sets grboxGrupiraj to the same top and
        ' places it 5 pixels to the right of grboxProd.
        grboxProd.Top -= 12
        grboxGrupiraj.Top -= 20
        grboxGrupiraj.Top = grboxProd.Top
        grboxGrupiraj.Left = grboxProd.Left + grboxProd.Width + 5
        ' When TekParam.FLXGAkt is true, btnEkran starts checked.
        If TekParam.FLXGAkt = prom Then
            btnEkran.Checked = True
        End If
        PostaviPrivFilt()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim sDatumD, sDatumDo, sProd, sGrPo As String
        Dim sStavki As DaNe
        Dim sPoUplati As DaNe
        ' This local shadows the field of the same name and holds the items checked at run time as
        ' returned by DajCekiraniPoNovo.
        Dim sTipDokProd As String = lstTipDokProd.DajCekiraniPoNovo()
        sStavki = DaNe.Ne
        ' Each grouping option maps to one letter: patnici P, podelba D, artikal A, upravnik U,
        ' zemja Z, komint K, region R, brend B.
        If optPatnici.Checked Then
            sGrPo = "P"
        ElseIf optPodelba.Checked Then
            sGrPo = "D"
        ElseIf optArtikal.Checked Then
            sGrPo = "A"
        ElseIf optUpravnik.Checked Then
            sGrPo = "U"
        ElseIf optZemja.Checked Then
            sGrPo = "Z"
        ElseIf optKomint.Checked Then
            sGrPo = "K"
        ElseIf optRegoin.Checked Then
            sGrPo = "R"
        ElseIf optBrend.Checked Then
            sGrPo = "B"
        End If

        ' Domestic maps to "N", export to "D", and the combined option to an empty string.
        If optDoma.Checked Then
            sProd = "N"
        ElseIf optIzvoz.Checked Then
            sProd = "D"
        ElseIf optZaedno.Checked Then
            sProd = ""
        End If
        ' Transit applies only in the "M" variant. It overrides sProd with "T" and replaces the
        ' checked list with the fixed "17,106", whatever the user checked.
        If sKojIzv = "M" Then
            If optTranzit.Checked Then
                sProd = "T"
                sTipDokProd = "17,106"
            End If
        End If

        ' With chSite ticked, both dates are sent as empty strings. Otherwise each date is turned
        ' to text with Convert.ToString, so its format follows the current culture.
        If Not chSite.Checked Then
            sDatumD = Convert.ToString(txtOd.Value)
            sDatumDo = Convert.ToString(txtDo.Value)
        Else
            sDatumD = ""
            sDatumDo = ""
        End If

        If chStavki.Checked = True Then
            sStavki = DaNe.Da
        End If
        If chPoUplati.Checked Then
            sPoUplati = DaNe.Da
        Else
            sPoUplati = DaNe.Ne
        End If

        ' When TekParam.FLXGAkt is true and KadeIzv is "G", the chosen grouping is replaced by
        ' "F".
        If TekParam.FLXGAkt = True Then
            If KadeIzv = "G" Then sGrPo = "F"

        End If

        ' The argument after sStavki is always DaNe.Da. Only the trimmed text of txtGrPat and
        ' txtKurs is passed, while txtPat is passed untrimmed.
        IzvMater.PreglMesecIzvReal(KadeIzv, sDatumD, sDatumDo, txtGrPat.Text.Trim, KojIzv, sGrPo, txtKurs.Text.Trim, sProd, txtPat.Text, sTipDokProd, sStavki, _
                                   DaNe.Da, sPoUplati, Me)

    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    Private Sub txtPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated
        If txtPat.Text <> "" Then
            txtGrPat.Text = ""
        End If
    End Sub

    Private Sub txtGrPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrPat.Validated
        If txtGrPat.Text <> "" Then
            txtPat.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Every repaint re-applies the remembered check states to the list before the base paint runs.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        lstTipDokProd.CekirajPoZapameteno()
        MyBase.OnPaint(e)

    End Sub

    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
    ''' <summary>
    ''' The filter name is set on txtGrPat first, then a new PrivFilt applies RazresiPrivil to the
    ''' whole form for AktMoznost.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        txtGrPat.PrivFiltIme = PrivFilt.IminjaPrivil.Sif_GrPat
        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)
    End Sub
    ''' <summary>
    ''' Ticking checks the items from TipDokMesReal, and clearing checks the TipDokProd items again,
    ''' so toggling swaps between the two preset selections.
    ''' </summary>
    Private Sub chUvozenP_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chUvozenP.CheckedChanged
        Dim trueprom As Boolean = True
        If chUvozenP.Checked = trueprom Then
            lstTipDokProd.CekirajOdLista(sTipDokCheck)
        Else
            lstTipDokProd.CekirajOdLista(sTipDokProd)
        End If
    End Sub

End Class
