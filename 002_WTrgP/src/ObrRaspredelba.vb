' Loads per-article turnover for a date range, and optionally for one recipient, from the stored
' procedure sp_DajPrometVoOE into a grid. It then splits each row's quantity between two units so
' that the value of the first unit's share comes close to a target amount, and saves the result as
' up to five documents in one SQL transaction. The steps must run in order: cmdPrik_Click fills
' the grid and sets bImaPresmetano, cmdRaspr_Click fills kol1/kol2 and sets bImaRaspredeleno, and
' IzvrsiObrabotka refuses to save unless both flags are set. The Validated handlers compare the
' fields with the values captured when each step ran and clear the matching flag when they differ.
' bPrior2 swaps which unit is treated as first in the labels, the grid headings, DodeliParam and
' the tax sum.
Imports System.Data.SqlClient


''' <summary>
''' Overrides the hooks of ObrOpst: the screen title, layout (NacrtajEkran), load-time setup
''' (DrugoLoad), height, the processing action (IzvrsiObrabotka) and the step after confirmation
''' (NaknPoPotv).
''' </summary>
Public Class ObrRaspredelba
    Inherits ObrOpst


    Public Sub New(ByVal AktMoznost As String)
        ' The base constructor gets an empty first argument and the caller's AktMoznost; the field
        ' initializers, including the TekParam read for bPrior2, have already run by the time
        ' InitializeComponent is called.
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub


    ''' <summary>
    ''' Steps 4, 5 and 6 of OpredeliKolicini run only while the unallocated part of the target
    ''' exceeds this amount; with a target of 10,000 and 9,950 already allocated, the remaining 50
    ''' is not over 100, so those passes are skipped.
    ''' </summary>
    Public GranicaRazlika As Decimal = 100
    ''' <summary>
    ''' Overwritten in DodeliParam from the raspr_minus parameter; only the value "D" enables passes
    ''' 5 and 6, which may allocate more than redkol.
    ''' </summary>
    Private bMozeMinus As String = "N"
    ''' <summary>
    ''' Rows with a procosn above 15 add to viseDDV (lblIznosDDVTek1); rows at exactly 15 or below
    ''' add to manjeDDV (lblIznosDDVTek2).
    ''' </summary>
    Private Const GranicaDDV As Decimal = 15

    ''' <summary>
    ''' bPrior2 is True only when this parameter is exactly "D"; any other value, including an empty
    ''' one, keeps the default order of the two units.
    ''' </summary>
    Private wTempPrior As String = TekParam.ZemiStr("zb_dok_prior_2")
    Private bPrior2 As Boolean = Convert.ToBoolean( _
        IIf(wTempPrior = "D", True, False))

    ''' <summary>
    ''' Passed to txtPrima in its constructor; NacrtajEkran binds it to this form as its
    ''' ContainerControl.
    ''' </summary>
    Private GreskaProv As New ErrorProvider


    ''' <summary>
    ''' Set by Pole_Enter1 when focus enters a grid editor and cleared by Pole_Enter for the header
    ''' fields; MozePreviewNavig and the F4/F7/F10 keys depend on it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' True after cmdPrik_Click has loaded the grid. It is cleared when the dates or the recipient
    ''' change from the captured values, and after a successful save.
    ''' </summary>
    Private bImaPresmetano As Boolean = False
    ''' <summary>
    ''' Snapshots taken in cmdPrik_Click; the Validated handlers of the dates and recipient compare
    ''' against them to detect a change after loading.
    ''' </summary>
    Private bStarDatOd As Date
    Private bStarDatDo As Date
    Private bStarPrima As String
    ''' <summary>
    ''' True after cmdRaspr_Click; cleared when either target amount is changed to a value other
    ''' than the one captured in bStarIznos1/bStariznos2, and after saving.
    ''' </summary>
    Private bImaRaspredeleno As Boolean = False
    ''' <summary>
    ''' Target amounts captured right after a distribution, so that a Validated event that leaves
    ''' the value unchanged does not discard the kol1/kol2 split.
    ''' </summary>
    Private bStarIznos1, bStariznos2 As Decimal

#Region "Polinja za vnes"
    Private lblOrgEd As New Label
    Private WithEvents txtOrgEd As New OpstTextBox
    Private lblOrgEd1 As New Label
    Private WithEvents txtOrgEd1 As New OpstTextBox
    Private lblOrgEd2 As New Label
    Private WithEvents txtOrgEd2 As New OpstTextBox

    Private lblPrima As New Label
    Private lblImePrima As New Label
    Private WithEvents txtPrima As New TugaSifra( _
        "OrgEd", 3, lblImePrima, GreskaProv, True)

    Private lblSifDok As New Label
    Private WithEvents txtSifDok As New OpstTextBox
    Private lblSifDok2 As New Label
    Private WithEvents txtSifDok2 As New OpstTextBox

    ''' <summary>
    ''' These three codes are filled from parameters and read by SmestiStavki and SmestiStornoStavki
    ''' only when a recipient is entered; they are never placed on the screen.
    ''' </summary>
    Private txtSifDokPren As New OpstTextBox
    Private txtSifDokPren2 As New OpstTextBox
    Private txtSifDokStornoPren As New OpstTextBox

    Private lblDatOd As New Label
    Private WithEvents txtDatOd As New DatumTextBox
    Private WithEvents txtDatDo As New DatumTextBox
    Private lblPrazen As New Label
    Private lblVk As New Label
    Private lblVkPromet As New Label

    Private lbl1Mora As New Label
    Private lbl1Moze As New Label
    Private lbl2Mora As New Label
    Private lbl2Moze As New Label

    Private lbl1MoraIzn As New Label
    Private lbl1MozeIzn As New Label
    Private lbl2MoraIzn As New Label
    Private lbl2MozeIzn As New Label

    Private lbl1Saka As New Label
    Private lbl2Saka As New Label
    ''' <summary>
    ''' Target values for the first and second unit. Each one's Validated handler sets the other to
    ''' the loaded total minus itself, so the two always add up to lblVkPromet.
    ''' </summary>
    Private WithEvents txt1SakaIzn As New NumTextBox("0+")
    Private WithEvents txt2SakaIzn As New NumTextBox("0+")
    Private grboxVnes As New GroupBox
    Private WithEvents cmdPrik As New Button
    Private lblRaspr As New Label

    Private WithEvents cmdRaspr As New Button
    Private lblRaspr1 As New Label
    Private lblRaspr2 As New Label

    Private lblIznosDDV1 As New Label
    Private lblIznosDDV2 As New Label
    Private lblIznosDDVTek1 As New Label
    Private lblIznosDDVTek2 As New Label
#End Region


#Region "grid artikli"

    ''' <summary>
    ''' Rows are addressed 1-based through Pole and Stavi using the column keys declared in
    ''' NacrtajEkran; the last row is the empty one added by DodajRedica().
    ''' </summary>
    Private WithEvents lstPromet As NasLstEd

    ''' <summary>
    ''' Each column is bound to one of these editors, so the editor's text holds the value of the
    ''' current row; txtKolic1 and txtKolic2 are also read by the exit callbacks.
    ''' </summary>
    Private txtSifArt As New OpstTextBox
    Private txtImeArt As New OpstTextBox
    Private txtKolic As New NumTextBox
    Private txtCena As New NumTextBox

    Private txtMagVr As New NumTextBox
    Private WithEvents txtKolic1 As New NumTextBox
    Private WithEvents txtKolic2 As New NumTextBox
    Private txtRedVlez As New NumTextBox
    Private txtDrVlez As New NumTextBox
    Private txtRedKolic As New NumTextBox
    Private txtDrKolic As New NumTextBox
    Private txtSifraTar As New OpstTextBox
    Private txtPosn As New OpstTextBox
    Private txtLokacija As New OpstTextBox

#End Region


    Protected Overrides Function ImeObrabotka() As String
        Return "RASPREDELBA NA PROMETOT"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Builds the screen in three parts: the header with recipient, date range, the load button,
    ''' the loaded total and four limit labels; a group with the two targets, the distribute button,
    ''' result labels and tax labels; and the grid.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim TekstFont As New Font(TekProm.fontTekNum, 9)
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)


        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)

        DodPoleOpisMe("p-prima", 3, lblPrima, txtPrima, lblImePrima, 30)
        DodPoleMe("datum", 8, lblDatOd, txtDatOd)
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)
        DodPoleMeDesnoTxt(2, 8, lblDatOd, cmdPrik)
        cmdPrik.Text = resTek.GetStrRob("cmd-presm")

        DodPoleMe("m-vkupenp", 10, lblVk, lblVkPromet)

        ' The resource key is chosen by bPrior2, so the first label always describes the unit
        ' whose share is held in kol1.
        DodPoleMe(IIf(bPrior2, "m-drmora", "m-redmora").ToString, _
                10, lbl1Mora, lbl1MoraIzn)
        DodPoleMeDesno(IIf(bPrior2, "m-redmora", "m-drmora").ToString, _
                10, lbl2Mora, lbl2MoraIzn)

        DodPoleMe(IIf(bPrior2, "m-drmoze", "m-redmoze").ToString, _
                10, lbl1Moze, lbl1MozeIzn)
        DodPoleMeDesno(IIf(bPrior2, "m-redmoze", "m-drmoze").ToString, _
                10, lbl2Moze, lbl2MozeIzn)


        ZavrsiNovBezGroup()


        NovGroup(grboxVnes)

        DodPole(IIf(bPrior2, "m-sakadr", "m-sakared").ToString, _
                    10, lbl1Saka, txt1SakaIzn)
        DodPoleDesno(IIf(bPrior2, "m-sakared", "m-sakadr").ToString, _
                    10, lbl2Saka, txt2SakaIzn)

        DodPole("samoramka", 10, lblRaspr, lblRaspr1)

        ' The button and lblRaspr2 are placed to the right on the same row as lblRaspr1, using
        ' lblRaspr as the reference label.
        DodPoleDesnoBezLbl(10, cmdRaspr, lblRaspr, 27)
        DodPoleDesnoBezLbl(10, lblRaspr2, lblRaspr, 39)
        cmdRaspr.Text = resTek.GetStrRob("cmd-raspr")

        ' The result labels take the fonts of the target boxes so that computed and entered
        ' amounts are displayed alike.
        lblRaspr1.BorderStyle = BorderStyle.FixedSingle
        lblRaspr1.TextAlign = ContentAlignment.MiddleRight
        lblRaspr1.Font = txt1SakaIzn.Font

        lblRaspr2.BorderStyle = BorderStyle.FixedSingle
        lblRaspr2.TextAlign = ContentAlignment.MiddleRight
        lblRaspr2.Font = txt2SakaIzn.Font


        DodPole("m-ddv-tar-red1", 10, lblIznosDDV1, lblIznosDDVTek1)
        DodPoleDesno("m-ddv-tar-red2", 10, lblIznosDDV2, lblIznosDDVTek2)


        lblIznosDDVTek1.BorderStyle = BorderStyle.FixedSingle
        lblIznosDDVTek1.TextAlign = ContentAlignment.MiddleRight
        lblIznosDDVTek1.Font = txt1SakaIzn.Font

        lblIznosDDVTek2.BorderStyle = BorderStyle.FixedSingle
        lblIznosDDVTek2.TextAlign = ContentAlignment.MiddleRight
        lblIznosDDVTek2.Font = txt2SakaIzn.Font


        ZavrsiGroup(590)

        '############################################################

        lstPromet = New NasLstEd("promet", 10, 255, 220, 160, Nothing, True, TekstFont, TekstFont)
        With lstPromet
            .PocniCrtanje()

            ' The values in sArg in cmdPrik_Click are listed in the same order as these columns,
            ' so any column inserted here must also be inserted there at the same position.
            .DodajKolona("art", resTek.GetStrRob("Sifra"), txtSifArt, 65, True)
            .DodajKolona("imeart", resTek.GetStrRob("Ime"), txtImeArt, 180, True)

            .DodajKolona("kolic", resTek.GetStrRob("p-kolicina"), txtKolic, 80, True)
            .DodajKolona("vredart", resTek.GetStrRob("sto"), txtCena, 110, True)
            ' Unlike the other columns, kol1 and kol2 pass False and an exit callback;
            ' txtKolic1_Izlez and txtKolic2_Izlez keep the pair adding up to the row's kolic.
            .DodajKolona("kol1", IIf(bPrior2, "od dr.", "od red.").ToString, _
                txtKolic1, 65, False, AddressOf txtKolic1_Izlez)
            .DodajKolona("kol2", IIf(bPrior2, "od red.", "od dr.").ToString, _
                txtKolic2, 65, False, AddressOf txtKolic2_Izlez)
            .DodajKolona("redkol", IIf(bPrior2, "dr.zal.", "red.zal.").ToString, _
                    txtRedKolic, 65, True)
            .DodajKolona("drkol", IIf(bPrior2, "red.zal.", "dr.zal.").ToString, _
                    txtDrKolic, 65, True)
            ' Width 1 keeps these columns out of view while their values stay in the rows for
            ' OpredeliKolicini, OdrediSumi and the document builders.
            .DodajKolona("redvl", IIf(bPrior2, "dr.vl.", "red.vl.").ToString, _
                    txtRedVlez, 1, True)
            .DodajKolona("drvl", IIf(bPrior2, "red.vl.", "dr.vl.").ToString, _
                    txtDrVlez, 1, True)

            .DodajKolona("sifra_tar", "Tar", txtSifraTar, 1, True)
            .DodajKolona("procosn", "Pr.Osn.", txtPosn, 1, True)
            .DodajKolona("lokacija", "Lok", txtLokacija, 1, True)

            .DodajKolona("magvr", "mag.vr", txtMagVr, 1, True)


            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            lstPromet.PocniBezFokus()

            ' OdiVoNovRed always returns True, so moving to another row is never blocked.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)

            DodajHandleri()

            .Pocni()
        End With


        ' The editors are added to the form's own Controls alongside the grid.
        Me.Controls.AddRange(New Control() {lstPromet, txtSifArt, txtImeArt, txtKolic, _
                                            txtCena, txtKolic1, txtKolic2, txtRedKolic, txtDrKolic, _
                    txtRedVlez, txtDrVlez, txtSifraTar, txtPosn, txtLokacija, txtMagVr})

        NovContainer(pnlDesen)
        DefContainer()

    End Sub


    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub


    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Returns False while a grid editor has focus, and True for header fields.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub DodajHandleri()
        AddHandler txtPrima.Enter, AddressOf Pole_Enter
        AddHandler txtOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtOrgEd1.Enter, AddressOf Pole_Enter
        AddHandler txtOrgEd2.Enter, AddressOf Pole_Enter
        AddHandler txtSifDok.Enter, AddressOf Pole_Enter
        AddHandler txtSifDok2.Enter, AddressOf Pole_Enter
        AddHandler txtDatOd.Enter, AddressOf Pole_Enter
        AddHandler txtDatDo.Enter, AddressOf Pole_Enter
        AddHandler txt1SakaIzn.Enter, AddressOf Pole_Enter
        AddHandler txt2SakaIzn.Enter, AddressOf Pole_Enter

        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtImeArt.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtCena.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic1.Enter, AddressOf Pole_Enter1
        AddHandler txtKolic2.Enter, AddressOf Pole_Enter1
        AddHandler txtRedVlez.Enter, AddressOf Pole_Enter1
        AddHandler txtRedKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtDrVlez.Enter, AddressOf Pole_Enter1
        AddHandler txtDrKolic.Enter, AddressOf Pole_Enter1
        AddHandler txtSifraTar.Enter, AddressOf Pole_Enter1
        AddHandler txtPosn.Enter, AddressOf Pole_Enter1
        AddHandler txtLokacija.Enter, AddressOf Pole_Enter1
        AddHandler txtMagVr.Enter, AddressOf Pole_Enter1
    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' DodeliParam runs first, so the document codes, the unit fields and bMozeMinus hold their
    ''' parameter values before the fields are disabled and any button can be pressed.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        DodeliParam()
        txtSifDok.Enabled = False : txtSifDok2.Enabled = False
        txtOrgEd.Enabled = False : txtOrgEd1.Enabled = False : txtOrgEd2.Enabled = False

        ' Appends the localized "od - do" words so the single date label covers both date boxes.
        lblDatOd.Text &= " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")

        'veednas treba da rabota
        Me.Width = lstPromet.Width + 30

        With TekstPoraki
            .Font = New Font(TekProm.fontTekNum, 9)
            .Height -= 44
            .Top += 37
        End With

        With grboxVnes
            .Top -= 10
        End With

        With lblVkPromet
            .Font = New Font(TekProm.fontTekNum, 11)
            .Width += 80

        End With

        Dim mala As New Font(TekProm.fontTekNum, 10)
        lbl1MoraIzn.Font = mala : lbl1MozeIzn.Font = mala
        lbl2MoraIzn.Font = mala : lbl2MozeIzn.Font = mala

        'veednas treba da rabota
        Me.ActiveControl = txtPrima
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    ''' <summary>
    ''' Saving is allowed only after both steps have run on the current inputs; either Validated
    ''' handler clearing a flag forces that step to run again.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        If Not bImaPresmetano Then
            MsgBox("Prvo pusti PRESMETKA") : Return
        End If

        If Not bImaRaspredeleno Then
            MsgBox("Prvo pusti RASPREDELBA") : Return
        End If


        VnesiDok()
    End Sub

    ''' <summary>
    ''' Sends focus back to the recipient and clears its name label. The existing comment notes that
    ''' the change trigger on the recipient resets the remaining values.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        'do taa rutina, duri i ovaa, triger od promena , ke sredat site vrednosti osven primata
        Me.ActiveControl = txtPrima
        lblImePrima.Text = ""
    End Sub


    ''' <summary>
    ''' Fills kol1 in several passes, each pass preferring a different kind of row, until the value
    ''' allocated to the first unit (vk) approaches the target in txt1SakaIzn. Whatever remains of
    ''' each row's kolic then goes to kol2. OdrediKolicRed decides every single addition and caps it
    ''' so vk never exceeds the target.
    ''' </summary>
    Private Sub OpredeliKolicini()
        Dim i As Integer
        Dim dokWKol, Razlika As Decimal
        Dim vk As Decimal = 0
        Dim SoPrimac As Boolean

        ' SoPrimac is passed on as DaliEPren; with a recipient, rows at location "C" become
        ' eligible.
        If txtPrima.Text.Trim = "" Then
            SoPrimac = False
        Else
            SoPrimac = True
        End If


        '1. postaviti da nema nieden raspren iznos
        NaNulaRaspredelbata()

        Dim NoviSakaRedica As Decimal = Konv.TxtVoDec(txt1SakaIzn.Text)
        Dim NoviSakaDrugi As Decimal = Konv.TxtVoDec(txt2SakaIzn.Text)

        With lstPromet

            '2. Presmetka samo na redici vo razliciot lager
            For i = 1 To .BrojNaRedici
                ' Pass 2 takes only rows whose redvl is positive and whose drvl is zero or
                ' negative.
                If Konv.TxtVoDec(.Pole("redvl", i)) > 0 And _
                    Konv.TxtVoDec(.Pole("drvl", i)) <= 0 Then
                    Dim poslKol = Konv.TxtVoDec(.Pole("kol1", i))
                    'optimalaen
                    OdrediKolicRed(i, False, dokWKol, Razlika, vk, NoviSakaRedica, SoPrimac)
                    If dokWKol > 0 Then
                        vk += Razlika
                        .Stavi("kol1", i, (dokWKol + poslKol).ToString)
                    End If
                End If
            Next

            '3. Presmetka na redici od isto vl . (vo ist lager) kade sto ima kol
            For i = 1 To .BrojNaRedici
                Dim dr As Decimal = Konv.TxtVoDec(.Pole("drkol", i))
                Dim vo As Decimal = Konv.TxtVoDec(.Pole("redkol", i))
                Dim poslKol = Konv.TxtVoDec(.Pole("kol1", i))

                ' Pass 3 takes rows not yet filled whose drkol is zero or negative and whose
                ' redkol is positive.
                If poslKol = 0 And _
                    dr <= 0 And vo > 0 Then
                    OdrediKolicRed(i, False, dokWKol, Razlika, vk, NoviSakaRedica, SoPrimac)
                    If dokWKol > 0 Then
                        vk += Razlika
                        .Stavi("kol1", i, (dokWKol + poslKol).ToString)
                    End If
                End If
            Next

            '4. razlikuvanje - ne zemaj od redica od razl lager ako ima od ist lager
            If (NoviSakaRedica - vk) > GranicaRazlika Then
                For i = 1 To .BrojNaRedici
                    Dim vo As Decimal = Konv.TxtVoDec(.Pole("redkol", i))
                    Dim poslKol = Konv.TxtVoDec(.Pole("kol1", i))

                    If poslKol = 0 And _
                        vo > 0 Then
                        OdrediKolicRed(i, False, dokWKol, Razlika, vk, NoviSakaRedica, SoPrimac)
                        If dokWKol > 0 Then
                            vk += Razlika
                            .Stavi("kol1", i, (dokWKol + poslKol).ToString)
                        End If
                    End If
                Next
            End If


            '5. ako vo minus e dozvoleno
            If bMozeMinus = "D" Then

                If (NoviSakaRedica - vk) > GranicaRazlika Then
                    For i = 1 To .BrojNaRedici
                        Dim vkKol As Decimal = Konv.TxtVoDec(.Pole("kolic", i))
                        Dim poslKol = Konv.TxtVoDec(.Pole("kol1", i))

                        ' Pass 5 tops up redvl-positive rows that still have quantity left; pass 6
                        ' below drops the redvl condition and accepts any row with room.
                        If Konv.TxtVoDec(.Pole("redvl", i)) > 0 And _
                            vkKol > poslKol Then
                            OdrediKolicRed(i, True, dokWKol, Razlika, vk, NoviSakaRedica, SoPrimac)
                            vk += Razlika
                            .Stavi("kol1", i, (dokWKol + poslKol).ToString)
                        End If
                    Next

                End If

                If (NoviSakaRedica - vk) > GranicaRazlika Then

                    '6. od site redici da zema, na koja ima pocokri
                    For i = 1 To .BrojNaRedici
                        Dim vkKol As Decimal = Konv.TxtVoDec(.Pole("kolic", i))
                        Dim poslKol = Konv.TxtVoDec(.Pole("kol1", i))

                        If vkKol > poslKol Then
                            OdrediKolicRed(i, True, dokWKol, Razlika, vk, NoviSakaRedica, SoPrimac)
                            vk += Razlika
                            .Stavi("kol1", i, (dokWKol + poslKol).ToString)
                        End If
                    Next

                End If

            End If

            '7. Opredeli kol2
            For i = 1 To .BrojNaRedici
                Dim vkKol As Decimal = Konv.TxtVoDec(.Pole("kolic", i))
                Dim poslKol = Konv.TxtVoDec(.Pole("kol1", i))

                ' Pass 7: for kolic 10 and kol1 6, kol2 becomes 4. A row fully assigned to kol1
                ' keeps the empty kol2 left by NaNulaRaspredelbata. With kolic -3 and kol1 0, kol2
                ' becomes -3.
                If vkKol <> poslKol Then
                    dokWKol = vkKol - poslKol
                    .Stavi("kol2", i, dokWKol.ToString)
                End If
            Next

        End With

        ' Pushes the values written with Stavi back into the grid display.
        lstPromet.OsveziOdLista()

    End Sub


    ''' <summary>
    ''' Returns, through the ByRef KolicDodaj and IznosDodaj, how much quantity to add to row i's
    ''' kol1 and its value at the row's average price. Example: redkol 8, kolic 10, vredart 500,
    ''' kol1 0 gives price 50, quantity 8, value 400. If VkRed is 9,800 and SakameRed 10,000, then
    ''' 9,800 + 400 exceeds the target, so the quantity becomes Int(200/50) = 4 with value 200.
    ''' </summary>
    Private Sub OdrediKolicRed(ByVal i As Integer, ByVal VoMinus As Boolean, _
                    ByRef KolicDodaj As Decimal, ByRef IznosDodaj As Decimal, _
                    ByVal VkRed As Decimal, ByVal SakameRed As Decimal, ByVal DaliEPren As Boolean)

        KolicDodaj = 0 : IznosDodaj = 0

        With lstPromet
            ' Rows without an article code, such as the trailing empty row, contribute nothing.
            If .Pole("art", i).Trim = "" Then Exit Sub

            Dim kolRed As Decimal = Konv.TxtVoDec(.Pole("redkol", i))
            Dim vkNaMag As Decimal = Konv.TxtVoDec(.Pole("kolic", i))
            Dim vkVrednRed As Decimal = Konv.TxtVoDec(.Pole("vredart", i))
            Dim poslKolic As Decimal = Konv.TxtVoDec(.Pole("kol1", i))
            Dim lokacija As String = .Pole("lokacija", i)

            ' These two exits come before the division, so a zero kolic or zero value never
            ' reaches Cenka.
            If vkNaMag = 0 Then Exit Sub
            If vkVrednRed = 0 Then Exit Sub

            '1. se opredeliuva kolicina za koja treba da se zeme cena
            Dim Cenka As Decimal = vkVrednRed / vkNaMag

            ' lokacija is the first character stored by cmdPrik_Click. With a recipient only "K"
            ' rows are excluded; without one both "K" and "C" are excluded. An excluded row still
            ' goes through the cap below, with quantity 0.
            If DaliEPren AndAlso lokacija = "K" Then
                KolicDodaj = 0
                GoTo KrajNaOdr
            End If

            If Not DaliEPren Then
                If lokacija = "K" OrElse lokacija = "C" Then
                    KolicDodaj = 0
                    GoTo KrajNaOdr
                End If
            End If

            ' With VoMinus the whole remaining kolic is offered. Otherwise the row offers at most
            ' redkol, or kolic when redkol is larger, minus what kol1 already holds.
            If VoMinus Then
                KolicDodaj = vkNaMag - poslKolic

            Else
                If kolRed > vkNaMag Then
                    KolicDodaj = vkNaMag - poslKolic
                Else
                    KolicDodaj = kolRed - poslKolic
                End If

            End If


KrajNaOdr:
            ' For example, kol1 already 8 and redkol 5 gives -3, which is clamped to 0.
            If KolicDodaj < 0 Then KolicDodaj = 0
            IznosDodaj = KolicDodaj * Cenka

            'proverka dali nema prekumen iznos
            If VkRed + IznosDodaj > SakameRed Then
                ' Int truncates to whole units, so the capped value stays within the target. If
                ' even one unit would overshoot, as with a gap of 30 at a price of 50, nothing is
                ' added.
                If (SakameRed - VkRed) / Cenka >= 1 Then
                    KolicDodaj = Int((SakameRed - VkRed) / Cenka)
                Else
                    KolicDodaj = 0
                End If
            End If

            IznosDodaj = KolicDodaj * Cenka


        End With
    End Sub


    ''' <summary>
    ''' Computes the value of kol1 and of kol2 at each row's average price (vredart / kolic),
    ''' rounding each row to 2 decimals. It also extracts the tax contained in the gross value of
    ''' one of the two shares. Example: quantity 2, price 118, procosn 18 gives 236 / 1.18 = 200,
    ''' times 0.18 = 36, which is added to viseDDV because 18 exceeds 15.
    ''' </summary>
    Private Sub OdrediSumi()
        Dim i As Integer
        Dim Cenka, kolic, pocKol, dokKol, PoOsn As Decimal
        Dim sumaRed As Decimal = 0
        Dim sumaDugi As Decimal = 0

        Dim viseDDV As Decimal = 0
        Dim manjeDDV As Decimal = 0

        Dim DDVData As Decimal

        With lstPromet
            For i = 1 To .BrojNaRedici
                If .Pole("art", i).ToString <> "" Then
                    Dim vkVred = Konv.TxtVoDec(.Pole("vredart", i))
                    kolic = Konv.TxtVoDec(.Pole("kolic", i))
                    pocKol = Konv.TxtVoDec(.Pole("kol1", i))
                    dokKol = Konv.TxtVoDec(.Pole("kol2", i))
                    PoOsn = Konv.TxtVoDec(.Pole("procosn", i))

                    If kolic <> 0 Then
                        Cenka = vkVred / kolic
                        sumaRed += Math.Round(pocKol * Cenka, 2)
                        sumaDugi += Math.Round(dokKol * Cenka, 2)


                        ' With the headings swapped by bPrior2, this choice always picks the share
                        ' whose column heading names the "red" unit.
                        If bPrior2 Then
                            DDVData = dokKol
                        Else
                            DDVData = pocKol
                        End If

                        If PoOsn > GranicaDDV Then
                            viseDDV += Math.Round((DDVData * Cenka / (1 + PoOsn / 100) * PoOsn / 100), 2)
                        Else
                            manjeDDV += Math.Round((DDVData * Cenka / (1 + PoOsn / 100) * PoOsn / 100), 2)
                        End If

                    End If
                End If
            Next

        End With

        lblRaspr1.Text = sumaRed.ToString
        lblRaspr2.Text = sumaDugi.ToString


        lblIznosDDVTek1.Text = viseDDV.ToString
        lblIznosDDVTek2.Text = manjeDDV.ToString


    End Sub

    ''' <summary>
    ''' Empties kol1 and kol2 in every row and clears the two sum labels; the tax labels keep their
    ''' last values until OdrediSumi runs again.
    ''' </summary>
    Private Sub NaNulaRaspredelbata()
        Dim i As Integer
        With lstPromet
            For i = 1 To .BrojNaRedici
                .Stavi("kol1", i, "")
                .Stavi("kol2", i, "")
            Next
        End With

        lstPromet.OsveziOdLista()

        lblRaspr1.Text = "" : lblRaspr2.Text = ""

    End Sub

    ''' <summary>
    ''' All five documents are built before the transaction opens, and they are then saved in a
    ''' fixed order. The first failed Zacuvaj rolls back everything saved so far in this run, marks
    ''' the message area red and returns. After the commit, NaknadniObr runs outside the transaction
    ''' for MojDok, MojDok2 and MojDok4 only.
    ''' </summary>
    Private Sub VnesiDok()
        Dim GreskaZac As Greski
        Dim MojDok, MojDok2 As New BazaDokr
        Dim MojDok3, MojDok4 As New BazaDokr
        Dim MojDok5 As New BazaDokr


        Dim ZemiPren, ZemiPren2, ZemiStorno, ZemiStorno2, ZemiPrenStorno As Boolean
        Dim TransDefiniran As Boolean
        Dim Trans As SqlTransaction
        Dim bPrima As Boolean = False
        Dim GreskaOe As Greski

        ' bPrima is True only if the recipient loads and its PosCenaPriPren is "D". It is passed
        ' as PosMagCena, which makes the items take magvr / kolic as their STMagCena.
        If txtPrima.Text.Trim <> "" Then
            Dim mojOe As New BazaOrgEd
            If mojOe.Podigni(txtPrima.Text.Trim, PodigniOpcii.Postoecki, GreskaOe) Then
                If mojOe.PosCenaPriPren = "D" Then
                    bPrima = True
                End If
            End If
        End If

        Try
            ' The documents are: positive kol1 to txtOrgEd1; positive kol2 to txtOrgEd2; rows with
            ' positive kolic from txtOrgEd; negative kol2 to txtOrgEd2 (sign -1); and rows with
            ' negative kolic from txtOrgEd. A builder that finds no qualifying row returns False,
            ' and that document is skipped.
            ZemiPren = SmestiStavki(MojDok, txtOrgEd1.Text, True, txtPrima.Text.Trim, 1, bPrima)
            ZemiPren2 = SmestiStavki(MojDok2, txtOrgEd2.Text, False, txtPrima.Text.Trim, 1, bPrima)
            ZemiStorno = SmestiStornoStavki(MojDok3, txtOrgEd.Text, txtPrima.Text.Trim, 1, bPrima)
            ZemiStorno2 = SmestiStavki(MojDok4, txtOrgEd2.Text, False, txtPrima.Text.Trim, -1, bPrima)
            ZemiPrenStorno = SmestiStornoStavki(MojDok5, txtOrgEd.Text, txtPrima.Text.Trim, -1, bPrima)

            ' TransDefiniran tells the Catch block whether a rollback is still pending; it is
            ' cleared after each explicit rollback and after the commit.
            Trans = cn.BeginTransaction()
            TransDefiniran = True

            If ZemiPren Then
                MojDok.ForsNov = True
                If Not MojDok.Zacuvaj(GreskaZac, Trans) Then
                    ' The rollback sits in its own empty Try so that an error while rolling back
                    ' does not replace the failure being reported. Lines already appended for
                    ' earlier documents stay in the message area even though those saves were
                    ' undone.
                    Try : Trans.Rollback() : Catch : End Try
                    TransDefiniran = False
                    JaviVneseno(False, MojDok)
                    TekstPoraki.BackColor = Color.Red
                    Exit Sub
                Else
                    JaviVneseno(True, MojDok)
                End If
            End If

            If ZemiPren2 Then
                MojDok2.ForsNov = True
                If Not MojDok2.Zacuvaj(GreskaZac, Trans) Then
                    Try : Trans.Rollback() : Catch : End Try
                    TransDefiniran = False
                    JaviVneseno(False, MojDok2)
                    TekstPoraki.BackColor = Color.Red
                    Exit Sub
                Else
                    JaviVneseno(True, MojDok2)
                End If
            End If

            If ZemiStorno Then
                MojDok3.ForsNov = True
                If Not MojDok3.Zacuvaj(GreskaZac, Trans) Then
                    Try : Trans.Rollback() : Catch : End Try
                    TransDefiniran = False
                    JaviVneseno(False, MojDok3)
                    TekstPoraki.BackColor = Color.Red
                    Exit Sub
                Else
                    JaviVneseno(True, MojDok3)
                End If
            End If

            If ZemiStorno2 Then
                MojDok4.ForsNov = True
                If Not MojDok4.Zacuvaj(GreskaZac, Trans) Then
                    Try : Trans.Rollback() : Catch : End Try
                    TransDefiniran = False
                    JaviVneseno(False, MojDok4)
                    TekstPoraki.BackColor = Color.Red
                    Exit Sub
                Else
                    JaviVneseno(True, MojDok4)
                End If
            End If

            If ZemiPrenStorno Then
                MojDok5.ForsNov = True
                If Not MojDok5.Zacuvaj(GreskaZac, Trans) Then
                    Try : Trans.Rollback() : Catch : End Try
                    TransDefiniran = False
                    JaviVneseno(False, MojDok5)
                    TekstPoraki.BackColor = Color.Red
                    Exit Sub
                Else
                    JaviVneseno(True, MojDok5)
                End If
            End If


            Trans.Commit()
            TransDefiniran = False
            ' Clearing both flags means another save needs a new load and a new distribution.
            bImaPresmetano = False : bImaRaspredeleno = False

            If ZemiPren Then
                ' Runs after the commit, so a failure here cannot roll back the saved documents.
                MojDok.NaknadniObr(SostDataObj.DefiniranNov)
                JaviVnesenoNab(True, MojDok)
            End If
            If ZemiPren2 Then
                MojDok2.NaknadniObr(SostDataObj.DefiniranNov)
                JaviVnesenoNab(True, MojDok2)
            End If

            If ZemiStorno2 Then
                MojDok4.NaknadniObr(SostDataObj.DefiniranNov)
                JaviVnesenoNab(True, MojDok4)
            End If


            bImaPresmetano = False : bImaRaspredeleno = False
            ' Empties the amounts and the grid, leaving a single empty row.
            BrisiLista()

        Catch EqxVnes As Exception

            ' A rollback is attempted only for an exception raised between BeginTransaction and
            ' Commit; the error text is appended below any document lines already shown.
            If TransDefiniran Then
                Try : Trans.Rollback() : Catch : End Try
            End If

            TekstPoraki.BackColor = Color.Red : TekstPoraki.ForeColor = Color.Black
            TekstPoraki.Text &= resTek.GetStrRob("neuspesno") & vbNewLine & _
                    EqxVnes.Message
        End Try

    End Sub


    ''' <summary>
    ''' Builds one document from the rows whose kol1 (Red = True) or kol2, multiplied by TekZnak, is
    ''' positive, storing the absolute quantity. For example, a kol2 of -3 with TekZnak -1 gives 3
    ''' &gt; 0, so the row is included with STKolic 3. The document code depends on whether a
    ''' recipient is set, on the sign and on Red. Returns False when no row qualifies or when
    ''' building fails.
    ''' </summary>
    Private Function SmestiStavki(ByVal MojDokr As BazaDokr, ByVal SifOE As String, _
                    ByVal Red As Boolean, ByVal SifraPrima As String, _
                    ByVal TekZnak As Integer, ByVal PosMagCena As Boolean) As Boolean
        Dim cenaStav, SumaBezDDV, SumaSoDDV As Decimal
        Dim DanDokCena, sifraDokRaspr As String

        Dim BrojRedovi, StarBrojRedovi As Integer
        Dim Kolic_Raspr, Kolic_Kolic, PostoOsn As Decimal

        Try
            SumaBezDDV = 0 : SumaSoDDV = 0
            ' The item array starts with 401 slots (0..400) and grows by 100 whenever BrojRedovi
            ' passes the current upper bound.
            StarBrojRedovi = 400

            If SifraPrima.Trim = "" Then
                If TekZnak < 0 Then sifraDokRaspr = txtSifDok2.Text.Trim _
                        Else sifraDokRaspr = txtSifDok.Text.Trim
            Else
                If TekZnak < 0 Then
                    sifraDokRaspr = txtSifDokStornoPren.Text.Trim
                Else

                    If Red Then
                        sifraDokRaspr = txtSifDokPren.Text.Trim
                    Else
                        sifraDokRaspr = txtSifDokPren2.Text.Trim
                    End If


                End If
            End If

            SmestiVoBazaDokr(MojDokr, SifOE, DanDokCena, DanDokCena, _
                 sifraDokRaspr, SifraPrima.Trim)


            BrojRedovi = -1
            Dim KodRashod(StarBrojRedovi) As Stavr

            Dim i As Integer
            For i = 1 To lstPromet.BrojNaRedici
                If Red Then
                    Kolic_Raspr = Konv.TxtVoDec(lstPromet.Pole("kol1", i))
                Else
                    Kolic_Raspr = Konv.TxtVoDec(lstPromet.Pole("kol2", i))
                End If

                Kolic_Kolic = Konv.TxtVoDec(lstPromet.Pole("kolic", i))

                If Kolic_Kolic <> 0 Then

                    ' The unit price is rounded to 4 decimals; for example 1000 / 3 gives
                    ' 333.3333.
                    cenaStav = Math.Round(Konv.TxtVoDec(lstPromet.Pole("vredart", i)) / _
                            Kolic_Kolic, 4)
                    DanDokCena = "D"

                    If (Kolic_Raspr * TekZnak) > 0 Then
                        'zemeno e ppovekje od 0
                        BrojRedovi += 1
                        If BrojRedovi > StarBrojRedovi Then
                            StarBrojRedovi += 100
                            ReDim Preserve KodRashod(StarBrojRedovi)
                        End If

                        With KodRashod(BrojRedovi)
                            PostoOsn = Konv.TxtVoDec(lstPromet.Pole("procosn", i))

                            ' STRBr numbers the items from 1 in the order the grid rows qualify.
                            .STRBr = BrojRedovi + 1
                            .STVlIzl = MojDokr.VlIzl
                            .STSifra_Art = lstPromet.Pole("art", i).Trim
                            .STKolic = Math.Abs(Kolic_Raspr)
                            .STDokCena = cenaStav

                            ' Using the stock value for the stock price only when PosMagCena is
                            ' set; otherwise both prices are the document price.
                            If PosMagCena Then
                                .STMagCena = Math.Round(Math.Abs( _
                                    Konv.TxtVoDec(lstPromet.Pole("magvr", i)) / Kolic_Kolic), 4)
                            Else
                                .STMagCena = cenaStav
                            End If


                            .STNabCena = 0
                            .STPTar = lstPromet.Pole("sifra_tar", i).Trim
                            .STPOsn = PostoOsn
                            .STPOsnPren = PostoOsn
                            .STDobav = "" : .STDanDokCena = DanDokCena
                            .STDanMagCena = DanDokCena

                            .STCenaIznos = "N" : .STKod_Danok = "D"
                            .STKontrSer = "" : .STTros = "" : .STImeMat = "" : .STEdMera = ""
                            .STUces = 0
                        End With
                    End If
                End If

            Next

            ' Trims the array to the items actually filled; with BrojRedovi = -1 this leaves an
            ' empty array, and the function returns False.
            ReDim Preserve KodRashod(BrojRedovi)

            If BrojRedovi >= 0 Then
                MojDokr.Stavki = KodRashod

                MojDokr.NajdiSmestiZbirovi(DanDokCena, DanDokCena, "")
                Return True
            Else
                Return False
            End If


        Catch
            TekstPoraki.Text &= "Greska pri smestuvanje"
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds the same kind of items as SmestiStavki, but uses the whole kolic of each row and
    ''' includes a row when kolic times TekZnak is positive. With no recipient, TekZnak -1 uses
    ''' txtSifDok and +1 uses txtSifDok2. With a recipient, -1 uses txtSifDokPren2 and +1 uses
    ''' txtSifDokStornoPren.
    ''' </summary>
    Private Function SmestiStornoStavki(ByVal MojDokr As BazaDokr, _
                ByVal SifOE As String, ByVal SifraPrima As String, _
                ByVal TekZnak As Integer, ByVal PosMagCena As Boolean) As Boolean
        Dim cenaStav, SumaBezDDV, SumaSoDDV As Decimal
        Dim DanDokCena, sifraDokRaspr As String

        Dim BrojRedovi, StarBrojRedovi As Integer
        Dim Kolic_Kolic, PostoOsn As Decimal

        Try
            SumaBezDDV = 0 : SumaSoDDV = 0
            StarBrojRedovi = 400

            If SifraPrima.Trim = "" Then
                If TekZnak < 0 Then sifraDokRaspr = txtSifDok.Text.Trim _
                        Else sifraDokRaspr = txtSifDok2.Text.Trim
            Else
                If TekZnak < 0 Then
                    sifraDokRaspr = txtSifDokPren2.Text
                Else
                    sifraDokRaspr = txtSifDokStornoPren.Text.Trim
                End If
            End If


            SmestiVoBazaDokr(MojDokr, SifOE, DanDokCena, DanDokCena, _
                 sifraDokRaspr, SifraPrima)


            BrojRedovi = -1
            Dim KodRashod(StarBrojRedovi) As Stavr

            Dim i As Integer
            For i = 1 To lstPromet.BrojNaRedici

                Kolic_Kolic = Konv.TxtVoDec(lstPromet.Pole("kolic", i))

                If Kolic_Kolic <> 0 Then

                    cenaStav = Math.Round(Konv.TxtVoDec(lstPromet.Pole("vredart", i)) / _
                            Kolic_Kolic, 4)
                    DanDokCena = "D"

                    If (Kolic_Kolic * TekZnak) > 0 Then
                        'zemeno e ppovekje od 0
                        BrojRedovi += 1
                        If BrojRedovi > StarBrojRedovi Then
                            StarBrojRedovi += 100
                            ReDim Preserve KodRashod(StarBrojRedovi)
                        End If

                        With KodRashod(BrojRedovi)
                            PostoOsn = Konv.TxtVoDec(lstPromet.Pole("procosn", i))

                            .STRBr = BrojRedovi + 1
                            .STVlIzl = MojDokr.VlIzl
                            .STSifra_Art = lstPromet.Pole("art", i).Trim
                            .STKolic = Math.Abs(Kolic_Kolic)
                            .STDokCena = cenaStav

                            If PosMagCena Then
                                .STMagCena = Math.Round(Math.Abs( _
                                    Konv.TxtVoDec(lstPromet.Pole("magvr", i)) / Kolic_Kolic), 4)
                            Else
                                .STMagCena = cenaStav
                            End If


                            .STNabCena = 0
                            .STPTar = lstPromet.Pole("sifra_tar", i).Trim
                            .STPOsn = PostoOsn
                            .STPOsnPren = PostoOsn
                            .STDobav = "" : .STDanDokCena = DanDokCena
                            .STDanMagCena = DanDokCena

                            .STCenaIznos = "N" : .STKod_Danok = "D"
                            .STKontrSer = "" : .STTros = "" : .STImeMat = "" : .STEdMera = ""
                            .STUces = 0
                        End With
                    End If
                End If

            Next

            ReDim Preserve KodRashod(BrojRedovi)

            If BrojRedovi >= 0 Then
                MojDokr.Stavki = KodRashod
                MojDokr.NajdiSmestiZbirovi(DanDokCena, DanDokCena, "")
                Return True
            Else
                Return False
            End If


        Catch
            TekstPoraki.Text &= "Greska pri smestuvanje"
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Resets the document with Odnovo and fills its header: unit, trimmed code, next number,
    ''' recipient, date and account. Every amount, tax and text field is zeroed or emptied so the
    ''' items alone carry values. Imadodatna is "D" when a recipient is given and a single space
    ''' when it is not.
    ''' </summary>
    Private Sub SmestiVoBazaDokr(ByVal KojDokr As BazaDokr, ByVal OrgEd As String, _
                    ByVal wDanMagCena As String, ByVal wDanDokCena As String, _
                    ByVal TipD As String, ByVal SifraPrim As String)

        With KojDokr
            .Odnovo()
            .ForsNov = True

            .Sifra_oe = OrgEd
            .Sifra_dok = TipD.Trim
            ' SledenBroj is read after the unit and the document code have been assigned.
            .Broj_dok = .SledenBroj

            If SifraPrim.Trim = "" Then
                .Sifra_prim = ""
                .Imadodatna = " "
            Else
                .Sifra_prim = SifraPrim
                .Imadodatna = "D"
            End If

            .Broj_nal = 0
            .Identif_Br = "" : .Ispratnica = ""
            .Opis = ""
            .Sifra_Kup = "" : .Sifra_Obj = ""


            ' Every document is dated with the start of the range, not its end.
            .Datum_dok = txtDatOd.Value
            .Uces = 0 : .Kasa = 0
            .KasaPoDDV = 0

            .Rok = 0 : .Sifra_Pat = "" : .SerBr = ""
            ' The account comes from BazaTipDok.PrvoKonto for the code assigned just above.
            .Kto = BazaTipDok.PrvoKonto(.Sifra_dok)
            .Kurs = 1 : .KojaVal = "" : .Toc200 = 0 : .Marza = 0

            .Magvr = 0 : .MagVrDan = 0

            .Danok1 = 0 : .Danok2 = 0
            .Pdanok1 = 0 : .Pdanok2 = 0
            .PTrosok = 0

            .DanDokCena = wDanDokCena : .DanMagCena = wDanMagCena
            .CenaIznos = ""

            .ProcMarza = 0

            .TekstPosle = "" : .TekstPred = ""

            .Kod_Danok = ""

        End With

    End Sub


    ''' <summary>
    ''' Trims the unit code and resets the message area text and colour.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        txtOrgEd.Text = Trim(txtOrgEd.Text)
        TekstPoraki.Text = ""
        TekstPoraki.BackColor = SystemColors.ControlLightLight
    End Sub


    ''' <summary>
    ''' Requires a loaded grid and non-negative targets, then fills kol1/kol2 and the sums. It
    ''' captures both targets so that a later Validated event without a real change keeps the split.
    ''' Focus moves to the kol1 editor for manual correction.
    ''' </summary>
    Private Sub cmdRaspr_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRaspr.Click
        If Not bImaPresmetano Then
            MsgBox("Prvo pusti PRESMETKA") : Return
        End If
        If Konv.TxtVoDec(txt1SakaIzn.Text) < 0 OrElse _
                    Konv.TxtVoDec(txt2SakaIzn.Text) < 0 Then
            MsgBox("Ne se dozvoleni negativni iznosi") : Return
        End If


        OpredeliKolicini()
        OdrediSumi()

        bImaRaspredeleno = True : bStarIznos1 = Konv.TxtVoDec(txt1SakaIzn.Text)
        bStariznos2 = Konv.TxtVoDec(txt2SakaIzn.Text)

        Me.ActiveControl = txtKolic1
        txtKolic1.SelectAll()
    End Sub

    ''' <summary>
    ''' Runs sp_DajPrometVoOE and rebuilds the grid from its rows. The four output parameters are
    ''' read only after the reader is closed, since ADO.NET returns output values only then. The
    ''' whole total goes into the first target, and the load flag and the dates and recipient it
    ''' used are captured.
    ''' </summary>
    Private Sub cmdPrik_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrik.Click
        Dim Rd As SqlDataReader
        Dim cmd As New SqlClient.SqlCommand

        TekstPoraki.Text = "" : TekstPoraki.BackColor = SystemColors.ControlLightLight

        With cmd
            .Connection = cn
            .CommandText = "sp_DajPrometVoOE"
            .CommandType = CommandType.StoredProcedure

            .Parameters.Clear()
            ' The unit codes and the recipient are converted to integers for the procedure; an
            ' empty recipient is sent as DBNull instead.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt(txtOrgEd.Text)))
            .Parameters.Add(New SqlParameter("@Datum_Od", txtDatOd.Value))
            .Parameters.Add(New SqlParameter("@Datum_Do", txtDatDo.Value))
            .Parameters.Add(New SqlParameter("@OE_Red", Konv.TxtVoInt(txtOrgEd1.Text)))
            .Parameters.Add(New SqlParameter("@OE_Dr", Konv.TxtVoInt(txtOrgEd2.Text)))
            If txtPrima.Text.Trim = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_prim", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_prim", Konv.TxtVoInt(txtPrima.Text)))
            End If


            ' The four Decimal outputs use scale 4, so the procedure can return four decimal
            ' places; they are shown rounded to two below.
            .Parameters.Add(New SqlParameter("@RedMora", SqlDbType.Decimal))
            .Parameters("@RedMora").Direction = ParameterDirection.Output
            .Parameters("@RedMora").Scale = 4

            .Parameters.Add(New SqlParameter("@RedMoze", SqlDbType.Decimal))
            .Parameters("@RedMoze").Direction = ParameterDirection.Output
            .Parameters("@RedMoze").Scale = 4

            .Parameters.Add(New SqlParameter("@DrMora", SqlDbType.Decimal))
            .Parameters("@DrMora").Direction = ParameterDirection.Output
            .Parameters("@DrMora").Scale = 4

            .Parameters.Add(New SqlParameter("@DrMoze", SqlDbType.Decimal))
            .Parameters("@DrMoze").Direction = ParameterDirection.Output
            .Parameters("@DrMoze").Scale = 4

            Rd = .ExecuteReader

        End With


        Dim SumaVkupna As Decimal = 0
        Dim sArg_vo_sifrak As String
        Dim sArg() As String

        With lstPromet
            .PocniCrtanje()
            .BrisiLista()

            While Rd.Read
                sArg_vo_sifrak = Convert.ToString(Rd("lokacija"))
                ' Only the first character of the location is kept, and an empty location becomes
                ' a single space; OdrediKolicRed compares this single character with "K" and "C".
                If sArg_vo_sifrak = "" Then
                    sArg_vo_sifrak = " "
                Else
                    sArg_vo_sifrak = sArg_vo_sifrak.Substring(0, 1)
                End If

                ' The two empty strings land in kol1 and kol2, so a freshly loaded grid has no
                ' split.
                sArg = New String() {Convert.ToString(Rd("Sifra_Art")), _
                    Convert.ToString(Rd("ImeArt")), Convert.ToString(Rd("Kolic")), _
                    Convert.ToString(Rd("Vrednost")), "", "", _
                    Convert.ToString(Rd("Red_Kolic")), Convert.ToString(Rd("Dr_Kolic")), _
                    Convert.ToString(Rd("Red_Vlez")), Convert.ToString(Rd("Dr_Vlez")), _
                    Convert.ToString(Rd("Sifra_tar")), _
                    Convert.ToString(Rd("Procosn")), _
                    sArg_vo_sifrak, _
                    Convert.ToString(Rd("magvr"))}

                .DodajRedica(sArg)

                SumaVkupna += Konv.ObjVoDec(Rd("Vrednost"))
            End While

            Rd.Close() : Rd = Nothing

            ' A trailing empty row is added after the data rows, in the same way as BrisiLista.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()

        End With

        ' The format keeps two decimals and groups thousands; 1234567.5 shows as 1,234,567.50 with
        ' the current culture's separators, and zero shows as ".00".
        lblVkPromet.Text = Format(SumaVkupna, "###,###,###.00")
        lbl1MoraIzn.Text = Format(Konv.ObjVoDec(cmd.Parameters("@RedMora").Value), "###,###,###.00")
        lbl1MozeIzn.Text = Format(Konv.ObjVoDec(cmd.Parameters("@RedMoze").Value), "###,###,###.00")
        lbl2MoraIzn.Text = Format(Konv.ObjVoDec(cmd.Parameters("@DrMora").Value), "###,###,###.00")
        lbl2MozeIzn.Text = Format(Konv.ObjVoDec(cmd.Parameters("@DrMoze").Value), "###,###,###.00")

        ' By default the whole total is targeted to the first unit and the second target is left
        ' empty.
        txt1SakaIzn.Text = lblVkPromet.Text
        txt2SakaIzn.Text = ""

        bImaPresmetano = True : bImaRaspredeleno = False
        bStarDatOd = txtDatOd.Value : bStarDatDo = txtDatDo.Value
        bStarPrima = txtPrima.Text.Trim

        Me.ActiveControl = txt1SakaIzn : txt1SakaIzn.SelectAll()
    End Sub

    Private Sub txt2SakaIzn_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt2SakaIzn.Validated
        ' Keeps the targets adding up to the total: with a total of 10,000 and 2,500 entered here,
        ' the first target becomes 7,500.
        txt1SakaIzn.Text = Convert.ToString(Konv.TxtVoDec(lblVkPromet.Text) - _
                    Konv.TxtVoDec(txt2SakaIzn.Text))

        ' Only a real change from the captured value discards the split, and focus is kept here so
        ' the user notices.
        If bImaRaspredeleno AndAlso bStariznos2 <> Konv.TxtVoDec(txt2SakaIzn.Text) Then
            bImaRaspredeleno = False : NaNulaRaspredelbata()

            Me.ActiveControl = txt2SakaIzn : txt2SakaIzn.SelectAll()
        End If

    End Sub

    Private Sub txt1SakaIzn_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt1SakaIzn.Validated
        ' Mirror of txt2SakaIzn_Validated: the second target becomes the total minus the first.
        txt2SakaIzn.Text = Convert.ToString(Konv.TxtVoDec(lblVkPromet.Text) - _
                    Konv.TxtVoDec(txt1SakaIzn.Text))

        If bImaRaspredeleno AndAlso bStarIznos1 <> Konv.TxtVoDec(txt1SakaIzn.Text) Then
            bImaRaspredeleno = False : NaNulaRaspredelbata()

            Me.ActiveControl = txt1SakaIzn : txt1SakaIzn.SelectAll()
        End If

    End Sub


    ''' <summary>
    ''' Reads the document codes, the main unit and the minus flag from TekParam. It then loads the
    ''' main unit and copies its first and second units into txtOrgEd1/txtOrgEd2, swapped when
    ''' bPrior2 is set. If the unit fails to load, those two fields stay as they were.
    ''' </summary>
    Private Sub DodeliParam()
        txtSifDok.Text = TekParam.ZemiStr("zb_dok_raspr_izlez")
        txtSifDok2.Text = TekParam.ZemiStr("zb_dok_raspr_storno_izlez")
        txtOrgEd.Text = TekParam.ZemiStr("zbiren_mag")

        txtSifDokPren.Text = TekParam.ZemiStr("zb_dok_raspr_pren")
        txtSifDokPren2.Text = TekParam.ZemiStr("zb_dok_raspr_pren2")
        txtSifDokStornoPren.Text = TekParam.ZemiStr("zb_dok_raspr_storno_pren")

        bMozeMinus = TekParam.ZemiStr("raspr_minus")

        Dim mojOe As New BazaOrgEd
        Dim GreskaOe As Greski
        If mojOe.Podigni(txtOrgEd.Text, PodigniOpcii.Postoecki, GreskaOe) Then

            If bPrior2 Then
                txtOrgEd1.Text = mojOe.OeVtora
                txtOrgEd2.Text = mojOe.OePrva
            Else
                txtOrgEd1.Text = mojOe.OePrva
                txtOrgEd2.Text = mojOe.OeVtora
            End If

        End If


    End Sub

    Private Sub txtDatOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatOd.Validated
        ' A changed start date after loading empties the grid and the amounts and returns focus to
        ' the date; the saved distribution flag is not cleared here, but IzvrsiObrabotka checks
        ' the load flag first.
        If bImaPresmetano AndAlso bStarDatOd <> txtDatOd.Value Then
            bImaPresmetano = False : BrisiLista()
            Me.ActiveControl = txtDatOd
        End If
    End Sub

    Private Sub txtDatDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDo.Validated
        If bImaPresmetano AndAlso bStarDatDo <> txtDatDo.Value Then
            bImaPresmetano = False : BrisiLista()
            Me.ActiveControl = txtDatDo
        End If
    End Sub

    Private Sub txtPrima_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrima.Validated
        If bImaPresmetano AndAlso bStarPrima <> txtPrima.Text.Trim Then
            bImaPresmetano = False : BrisiLista()
            Me.ActiveControl = txtPrima
        End If
    End Sub

    ''' <summary>
    ''' Clears the loaded total, the four limits and both targets, then redraws the grid with a
    ''' single empty row.
    ''' </summary>
    Private Sub BrisiLista()
        lblVkPromet.Text = ""
        lbl1MoraIzn.Text = "" : lbl1MozeIzn.Text = ""
        lbl2MoraIzn.Text = "" : lbl2MozeIzn.Text = ""
        txt1SakaIzn.Text = "" : txt2SakaIzn.Text = ""

        With lstPromet
            .PocniCrtanje()
            .BrisiLista()
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()

        End With
    End Sub


    ''' <summary>
    ''' Keeps the current row's kol1 and kol2 adding up to kolic. With a negative kolic, kol1
    ''' becomes 0 and kol2 takes kolic. A kol1 above kolic or below zero resets it: for kolic 10 and
    ''' kol1 12, kol1 becomes 10 and kol2 0. A kol1 above redkol only raises the "pom-zal" message.
    ''' Always returns True.
    ''' </summary>
    Private Function txtKolic1_Izlez() As Boolean
        Dim Kolic1, Kolic2, vkKolic As Decimal

        Kolic1 = Konv.TxtVoDec(txtKolic1.Text.Trim)
        vkKolic = Konv.TxtVoDec(txtKolic.Text.Trim)

        Kolic2 = vkKolic - Kolic1

        Dim kolVl As Decimal = Konv.TxtVoDec(txtRedKolic.Text)

        If vkKolic < 0 Then
            Beep()
            Kolic2 = vkKolic : Kolic1 = 0
        ElseIf Kolic2 < 0 OrElse Kolic2 > vkKolic Then
            Beep()
            Kolic2 = 0 : Kolic1 = vkKolic
        End If

        If Kolic1 > kolVl Then
            Msg.Kazi("pom-zal")
        End If


        txtKolic1.Text = Kolic1.ToString
        txtKolic2.Text = Kolic2.ToString
        Return True
    End Function

    ''' <summary>
    ''' Mirror of txtKolic1_Izlez driven by kol2: kol1 = kolic - kol2. An out-of-range kol2, for
    ''' example 12 against kolic 10, makes kol2 equal kolic and kol1 0.
    ''' </summary>
    Private Function txtKolic2_Izlez() As Boolean
        Dim Kolic2, vkKolic, sumKolic As Decimal

        Kolic2 = Konv.TxtVoDec(txtKolic2.Text.Trim)
        vkKolic = Konv.TxtVoDec(txtKolic.Text.Trim)

        sumKolic = vkKolic - Kolic2

        Dim kolVl As Decimal = Konv.TxtVoDec(txtRedKolic.Text)

        If vkKolic < 0 Then
            Beep()
            Kolic2 = vkKolic : sumKolic = 0

        ElseIf sumKolic < 0 OrElse sumKolic > vkKolic Then
            Beep()
            sumKolic = 0 : Kolic2 = vkKolic
        End If

        If sumKolic > kolVl Then
            Msg.Kazi("pom-zal")
        End If


        txtKolic1.Text = sumKolic.ToString
        txtKolic2.Text = Kolic2.ToString
        Return True
    End Function

    ''' <summary>
    ''' Recalculates both sums and taxes on every row change, so manual edits to kol1/kol2 show up
    ''' as soon as the user leaves the row.
    ''' </summary>
    Private Sub LstPromet_VoNovaRedica(ByVal Kojaredica As Integer) Handles lstPromet.VoNovaRedica
        OdrediSumi()
    End Sub


    ''' <summary>
    ''' Appends one line to the message area with the formatted unit, code and number of the
    ''' document, followed by the saved or not-saved text.
    ''' </summary>
    Private Sub JaviVneseno(ByVal Uspeh As Boolean, ByVal MojDokr As BazaDokr)
        Dim rez As String

        If Uspeh Then
            rez &= resTek.GetStrRob("m-vnesendok")

        Else
            rez &= resTek.GetStrRob("nevneseno")

        End If

        TekstPoraki.Text &= UnvFormat.OeDokBroj(MojDokr.Sifra_oe, _
            MojDokr.Sifra_dok, MojDokr.Broj_dok) & " " & rez & vbNewLine

    End Sub

    Private Sub JaviVnesenoNab(ByVal Uspeh As Boolean, ByVal MojDokr As BazaDokr)
        Dim rez As String

        If Uspeh Then
            rez &= resTek.GetStrRob("m-vnesen-nab")
        Else
            rez &= resTek.GetStrRob("nevnesen-nab")
        End If

        TekstPoraki.Text &= UnvFormat.OeDokBroj(MojDokr.Sifra_oe, _
            MojDokr.Sifra_dok, MojDokr.Broj_dok) & " " & rez & vbNewLine

    End Sub


    ''' <summary>
    ''' Handles keys on the whole form. F4 (without Alt), F7 and F10 act only while a grid editor
    ''' has focus, but they are marked handled in either case.
    ''' </summary>
    Private Sub LstPromet_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F4 AndAlso Not e.Alt Then
            If bGridAktiven Then PrikKartica(sender, Nothing)
            e.Handled = True
        ElseIf e.KeyCode = Keys.F7 Then
            If bGridAktiven Then PrikSiteOeZaliha(sender, Nothing)
            e.Handled = True

        ElseIf e.KeyCode = Keys.F10 Then
            If bGridAktiven Then NajdiArtiklPoSifra()
            e.Handled = True

        End If
    End Sub


    ''' <summary>
    ''' Needs an article code in the current row; otherwise it beeps and opens nothing.
    ''' </summary>
    Private Sub PrikSiteOeZaliha(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sifArt, ImeArt As String
        sifArt = txtSifArt.Text.Trim
        If sifArt = "" Then Beep() : Exit Sub
        ImeArt = txtImeArt.Text.Trim

        Dim mojPrik As New PrikZalSiteOe(sifArt, ImeArt)

        mojPrik.ShowDialog()
    End Sub

    ''' <summary>
    ''' Offers a unit choice defaulting to "100", cancels if the choice is aborted, and falls back
    ''' to "100" when the answer is blank.
    ''' </summary>
    Private Sub PrikKartica(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim StrOE As String = "100"
        If Not Izbor.Opcii("KartArt", "OrgEd", StrOE, "OrgEd", 3) Then Exit Sub

        If StrOE.Trim = "" Then StrOE = "100"

        IzvMater.KarticaArt("E", StrOE, txtSifArt.Text.Trim, "", "", "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)
    End Sub

    Private Sub NajdiArtiklPoSifra()
        Dim PotraganArt, TekArt As String
        Dim red As Integer

        ' The entered code is compared exactly, without trimming, against each row's art value;
        ' the first match reports its row number.
        If Not Izbor.Opcii("prebaraj", "artikl", PotraganArt, "KatArt", 4) Then
            Exit Sub
        End If

        With lstPromet
            For red = 1 To lstPromet.BrojNaRedici
                TekArt = .Pole("art", red)
                If TekArt = PotraganArt Then
                    MsgBox("Redica: " & red.ToString)
                    Exit Sub
                End If
            Next

            MsgBox("Artiklot ne e vo listata")

        End With
    End Sub


End Class
