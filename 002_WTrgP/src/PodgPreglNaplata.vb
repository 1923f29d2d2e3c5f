''' <summary>
''' Collects filters for a payment listing and hands them to IzvKomerc.PreglNapl. NacrtajEkran lays
''' out two document-type code fields, a date range with an all-dates checkbox and a document-type
''' checklist on the left, and a Patnici code field with a Patnici checklist on the right. DrugoLoad
''' fills both checklists and sets the defaults. IzvrsiPrikaz merges the two codes, applies the date
''' choice and picks one Patnici filter. The event handlers make editing a date clear the all-dates
''' box, and keep the Patnici code and the Patnici checklist from being used at the same time.
''' </summary>
Public Class PodgPreglNaplata
    Inherits WTrgP.PodgOpst

#Region "Declarations"

    Dim GreskaProv As New ErrorProvider
#End Region

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Labeli"
    Private lblDatNalOd As New Label
    Private lblDatNalDo As New Label
    Private WithEvents txtDatDokOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDokDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private chSite1 As New OpstCheckBox
    Private lblch1 As New Label

    Private lblTipDok As New Label
    Private lblImeTipDok As New Label
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok, Nothing, True)
    Private lblTipDok2 As New Label
    Private lblImeTipDok2 As New Label
    Private WithEvents txtTipDok2 As New TugaSifra("TipDok", 6, lblImeTipDok2, Nothing, True)
    Private lblTipDokProd As New Label
    Private lstTipDokProd As New OpstChkListBox

    Private lblPat As New Label
    Private lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 3, lblImePat, Nothing)
    Private lblLstPat As New Label
    Private WithEvents lstPat As New OpstChkListBox
    Private grboxPat As New GroupBox

#End Region

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        'postavuvanje na parametrite za formata
        OpstiPodatociForma("meni-brutobilans", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Sredna)
        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.1)

        DodPoleOpisMe("p-tip_upl", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleOpisMe("p-tip_upl2", 6, lblTipDok2, txtTipDok2, lblImeTipDok2, 10)

        DodPoleMe("m-datdok", 8, lblDatNalOd, txtDatDokOd)
        DodPoleMeDesnoTxt(1, 8, lblDatNalOd, txtDatDokDo)
        DodPoleMe("prazen", 10, lblch1, chSite1)

        DodPoleMe("meni-TD", 16, lblTipDokProd, lstTipDokProd)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        NovGroup(grboxPat, pnlDesen, "prazen")

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komerc"), 5, lblPat, txtPat, lblImePat, 10)
        DodPole("p-po_izbor", 10, lblLstPat, lstPat)
        NadoluTekMe(3)
        ZavrsiGroup(390)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtTipDok
        ' The checkbox is ticked after the start date is set, so it stays ticked even if assigning
        ' the date raises ValueChanged, which clears it.
        chSite1.Text = resTek.GetStrRob("p-check")
        'stavanje na dat od da bide prviot dat od godinata a dat do e segasniot dat
        txtDatDokOd.Value = DatVre.PrvDatumGod(Now)
        chSite1.CheckState = CheckState.Checked


        ' The checklist is filled from a stored procedure, passing "sifra_za" and "1".
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniTipDok", "sifra_za", "1")

        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200

        lstPat.Height = 120
        lstPat.Width = 200
        lstPat.PopolniLista("Patnici")

    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtTipDok
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.3)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim Dat1 As String
        Dim Dat2 As String
        ' The checked items come back as one string from each list and are passed on unchanged.
        Dim StrTipDokProd As String = lstTipDokProd.DajCekiraniPoNovo
        Dim StrTipDok As String = txtTipDok.Text
        Dim StrTipDok2 As String = txtTipDok2.Text
        Dim StrPat As String = lstPat.DajCekiraniPoNovo

        'dodadeno slucaj ce e prazen string gi prevzema vrednostite vo tipDok2
        If StrTipDok = "" Then
            StrTipDok = StrTipDok2
        ElseIf StrTipDok2 <> "" Then
            StrTipDok = StrTipDok & "," & StrTipDok2
        End If
        'ako i po ovaa postapka ostane null 
        If StrTipDok.Trim = "" Then
            Msg.Por("VnUpl")
            Exit Sub
        End If
        ' When the all-dates box is ticked, Dat1 and Dat2 are never assigned and reach PreglNapl
        ' as Nothing.
        If chSite1.Checked = False Then
            Dat1 = Convert.ToString(txtDatDokOd.Value)
            Dat2 = Convert.ToString(txtDatDokDo.Value)
        End If
        'dodadeno za opcija patnici
        If txtPat.Text <> "" Then
            StrPat = txtPat.Text
        End If

        IzvKomerc.PreglNapl(KadeIzv, Dat1, Dat2, StrTipDok, StrTipDokProd, StrPat)

    End Sub

    Private Sub txtDatDokOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDokOd.ValueChanged
        ' Any edit of either date means a range was chosen, so the all-dates box is cleared.
        chSite1.Checked = False
    End Sub

    Private Sub txtDatDokDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDokDo.ValueChanged
        chSite1.Checked = False
    End Sub

    Private Sub txtPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated
        ' Entering a Patnici code clears the checklist, so only one of the two Patnici filters is
        ' set.
        If txtPat.Text <> "" Then
            lstPat.Decekiraj()
        End If
    End Sub

    Private Sub lstPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPat.Validated
        Dim boolVar As Boolean = True
        ' Once anything is checked in the list, the typed code is cleared.
        If lstPat.DaliECekirano = boolVar Then
            txtPat.Text = ""
        End If
    End Sub
End Class
