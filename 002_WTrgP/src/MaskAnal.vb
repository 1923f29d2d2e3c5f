' A data-entry form for one analytic account record held in a BazaAnal object, built on the shared
' MaskOpst form. The constructor keeps the record object and creates the key field tied to the
' navigation buttons, and NacrtajEkran lays out three group boxes, some of whose fields appear
' only when parameters enable them. Data flows both ways: the DodeliOdObj event copies the
' record's properties into the boxes, and each box's Validated handler writes its text back to the
' matching property. OdPocetok restarts the record with Odnovo, refreshes the boxes and returns
' focus to the key field.
Partial Public Class MaskAnal
    Inherits MaskOpst

#Region "Deklaracija na tekstboxovi na formata"

    ''' <summary>
    ''' Created in the constructor rather than at declaration because it needs MoiAKonta, which is
    ''' assigned only there.
    ''' </summary>
    Private WithEvents txtSifra As Kluc

    Public Sub New(ByVal LokObj As BazaAnal, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MoiAKonta = LokObj
        ' Must stay after InitializeComponent and after MoiAKonta is assigned; moved earlier, the
        ' key control would receive Nothing instead of the record object.
        txtSifra = New Kluc("Anal", 10, MoiAKonta, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

#End Region

    ''' <summary>
    ''' One error provider shared by nearly every text box below; its ContainerControl is set in
    ''' NacrtajEkran. txtRaspPoArt is the only box built with Nothing instead.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Read once per form instance and used only to size txtIme; it is declared above that box, so
    ''' it is already set when the box's initializer runs.
    ''' </summary>
    Private bDolzKtoIme As Integer = TekParam.ZemiInt("Dolz_Kto_Ime")

#Region "Deklaracija na labeli i grupacija"

    Private lblSifra As New Label
    Private lblIme As New Label
    Private lblIme2 As New Label
    Private lblSIme As New Label
    Private lblSIme2 As New Label
    Private lblDaliOrg As New Label
    Private lblDaliKupuv As New Label
    Private lblDaliDev As New Label

    Private lblOtvPrenos As New Label
    Private lblMozeTrans As New Label
    Private lblDetalDiv As New Label
    Private lblSoTrosok As New Label
    Private lblODaliOrg As New Label
    Private lblODaliKupuv As New Label
    Private lblODaliDev As New Label
    Private lblOOtvPrenos As New Label
    Private lblOMozeTrans As New Label
    Private lblODetalDIv As New Label
    Private lblOSoTrosok As New Label
    Private lblPrenosPoOE, lblOPrenosPoOE As New Label
    Private lblDanMaskGlk, lblODanMask As New Label
    Private lblVoDDVPrijava As New Label
    Private lblRaspPoArt, lblORaspPoArt As New Label

    Private lblSufiks_Avt As New Label

    ''' <summary>
    ''' Maximum length is the larger of the parameter and 40: a parameter of 60 gives 60, while 30
    ''' or 0 gives 40.
    ''' </summary>
    Private WithEvents txtIme As New StrTextBox(CInt(IIf(bDolzKtoIme > 40, bDolzKtoIme, 40)), "", False, GreskaProv)
    Private WithEvents txtIme2 As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtSIme As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtSIme2 As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtDaliOrg As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtDaliKupuv As New StrTextBox(1, "DKN", False, GreskaProv)
    Private WithEvents txtDaliDev As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtDetalDiv As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtSoTrosok As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtOtvPrenos As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtMozeTrans As New StrTextBox(1, "ND", False, GreskaProv)
    Private WithEvents txtPrenos_PoOE As New StrTextBox(1, "ND", False, GreskaProv)
    Private WithEvents txtDanMaskGlk As New StrTextBox(1, "ND", False, GreskaProv)
    Private WithEvents txtSufiks_Avt As New StrTextBox(6, "", True, GreskaProv)
    ''' <summary>
    ''' Unlike the other one-character boxes, this one is optional (third argument True) and reports
    ''' to no error provider.
    ''' </summary>
    Private WithEvents txtRaspPoArt As New StrTextBox(1, "12345 ", True, Nothing)
    Private WithEvents txtVoDDVPrijava As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 2)

    Private grboxOsn As New GroupBox
    Private grboxGlavni As New GroupBox
    Private grboxDrugi As New GroupBox

    ''' <summary>
    ''' Both cost flags are trimmed here and later compared with "D" to decide whether their fields
    ''' are drawn at all.
    ''' </summary>
    Private bDaliNorrelorVidTros As String = TekParam.ZemiStr("Anal_VidTros").Trim()
    Private bDaliNorrelorDrugiTros As String = TekParam.ZemiStr("Anal_DrugiTros").Trim()
    Private lblVidTros As New Label
    Private lblOpisVidTros As New Label
    Private WithEvents txtVidTros As New StrTextBox(1, "DN", False, GreskaProv)

    Private lblDrugiTros As New Label
    Private lblOpisDrugiTros As New Label
    Private WithEvents txtDrugiTros As New StrTextBox(1, "DN", False, GreskaProv)

    Private lblStrKto As New Label
    Private WithEvents txtStrKto As New OpstTextBox

#End Region

    Private WithEvents MoiAKonta As BazaAnal
    ''' <summary>
    ''' Compared with "D" without trimming, unlike the two cost flags above.
    ''' </summary>
    Private ImaProizKalkArt As String = TekParam.ZemiStr("ImaProizKalkArt")

#Region " Overrides "

    ''' <summary>
    ''' Builds the layout in order. Each group is opened with NovGroup, filled with DodPole or
    ''' DodPoleDesno, and closed with ZavrsiGroup(624) before the next one opens, so the calls must
    ''' stay in this sequence.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        ' Set before any field is added so validation errors from the shared provider are shown on
        ' this form.
        Me.GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-anal", 580, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("m-kto_anal", 9, lblSifra, txtSifra)
        DodPole("m-imeanal", 38, lblIme, txtIme)
        DodPole("m-imeanal2", 38, lblIme2, txtIme2)
        DodPole("m-strime", 38, lblSIme, txtSIme)
        DodPole("prazen", 38, lblSIme2, txtSIme2)
        DodPole("p-str-konto", 8, lblStrKto, txtStrKto)

        ZavrsiGroup(624)

        NovGroup(grboxGlavni)

        DodPole("m-daliorg", 2, lblDaliOrg, txtDaliOrg, lblODaliOrg, "m-dod-dane")
        DodPole("m-dalikupuv", 2, lblDaliKupuv, txtDaliKupuv, lblODaliKupuv, "m-analdkn")
        DodPole("m-dalidev", 2, lblDaliDev, txtDaliDev, lblODaliDev, "m-dod-dane")

        ' The division and cost fields exist on screen only for these two DivizSpec values. Their
        ' Text is still assigned in MoiAKonta_DodeliOdObj when they are not drawn.
        If TekParam.DivizSpec = "D" OrElse TekParam.DivizSpec = "T" Then
            DodPole(AltIm.NajdiOpcImeMaska("detal-div"), 2, lblDetalDiv, txtDetalDiv, lblODetalDIv, "m-dod-dane")

            ' Alternates placement of the optional cost fields: each enabled one goes right when
            ' LeviDesni is True, then flips it. With all three flags on, they go right, left,
            ' right; with only AnalMestoTros and DrugiTros on, SoTrosok goes right and DrugiTros
            ' left.
            Dim LeviDesni As Boolean = True 'moze da ima i pove4e sporedni troshocni mesta
            If TekParam.AnalMestoTros = "D" Then
                If LeviDesni = True Then
                    DodPoleDesno(AltIm.NajdiOpcImeMaska("m-imetrosm"), 2, lblSoTrosok, txtSoTrosok, lblOSoTrosok, "m-dod-dane")
                    ' Moving the label 30 left and widening it by 30 keeps its right edge (Left +
                    ' Width) fixed, giving longer captions room on the right-hand column.
                    lblSoTrosok.Left -= 30
                    lblSoTrosok.Width += 30
                Else
                    DodPole(AltIm.NajdiOpcImeMaska("m-imetrosm"), 2, lblSoTrosok, txtSoTrosok, lblOSoTrosok, "m-dod-dane")
                End If
                LeviDesni = Not LeviDesni
            End If
            If bDaliNorrelorVidTros = "D" Then
                If LeviDesni = True Then
                    DodPoleDesno(AltIm.NajdiOpcImeMaska("m-imetrosv"), 2, lblVidTros, txtVidTros, lblOpisVidTros, "m-dod-dane")
                    lblVidTros.Left -= 30
                    lblVidTros.Width += 30
                Else
                    DodPole(AltIm.NajdiOpcImeMaska("m-imetrosv"), 2, lblVidTros, txtVidTros, lblOpisVidTros, "m-dod-dane")
                End If
                LeviDesni = Not LeviDesni
            End If
            If bDaliNorrelorDrugiTros = "D" Then
                If LeviDesni = True Then
                    DodPoleDesno(AltIm.NajdiOpcImeMaska("ime4tros"), 2, lblDrugiTros, txtDrugiTros, lblOpisDrugiTros, "m-dod-dane")
                    lblDrugiTros.Left -= 30
                    lblDrugiTros.Width += 30
                Else
                    DodPole(AltIm.NajdiOpcImeMaska("ime4tros"), 2, lblDrugiTros, txtDrugiTros, lblOpisDrugiTros, "m-dod-dane")
                End If
                LeviDesni = Not LeviDesni
            End If
        End If

        ZavrsiGroup(624)

        NovGroup(grboxDrugi)

        DodPole("m-otvprenos", 2, lblOtvPrenos, txtOtvPrenos, lblOOtvPrenos, "m-dod-dane")
        DodPole("m-mozetrans", 2, lblMozeTrans, txtMozeTrans, lblOMozeTrans, "m-dod-neda-sir")
        DodPole("m-NorrelorDanok", 2, lblDanMaskGlk, txtDanMaskGlk, lblODanMask, "m-dod-neda-sir")

        ' Placed with DodPoleDesno, like txtVoDDVPrijava below, rather than DodPole.
        DodPoleDesno("m-prenospooe", 2, lblPrenosPoOE, txtPrenos_PoOE, lblOPrenosPoOE, "m-dod-neda-sir")
        DodPole("m-Sufiks_Avt", 6, lblSufiks_Avt, txtSufiks_Avt)

        DodPoleDesno("m-VoDDVPrijava", 3, lblVoDDVPrijava, txtVoDDVPrijava)

        ' The distribution field is added only when the ImaProizKalkArt parameter is exactly "D".
        If ImaProizKalkArt = "D" Then
            DodPole("m-RaspPoArt", 2, lblRaspPoArt, txtRaspPoArt, lblORaspPoArt, "m-dod-rasppoart")
        End If

        ZavrsiGroup(624)

    End Sub

    ''' <summary>
    ''' Gives the key field first focus and sets the two short-name boxes to the fontTekNum family
    ''' at size fontGol.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        txtSIme.Font = New Font(TekProm.fontTekNum, TekProm.fontGol)
        txtSIme2.Font = New Font(TekProm.fontTekNum, TekProm.fontGol)
    End Sub

    Protected Overrides Sub OdPocetok()
        MoiAKonta.Odnovo() 'Go bara prviot zapis preku baraj func
        ' Called directly so the boxes reflect the record's state after Odnovo.
        MoiAKonta_DodeliOdObj()
        ' Focus moves only when the key box can take it. Assigning focus to a hidden or disabled
        ' control would fail.
        If Me.txtSifra.Visible = True And Me.txtSifra.Enabled = True Then
            Me.ActiveControl = txtSifra
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Copies all twenty record properties into their boxes, including fields not drawn on this
    ''' layout. Setting Text here does not write back to the record, because write-back happens only
    ''' in the Validated handlers below.
    ''' </summary>
    Private Sub MoiAKonta_DodeliOdObj() Handles MoiAKonta.DodeliOdObj
        With MoiAKonta
            Me.txtSifra.Text = .Kto_Anal
            Me.txtIme.Text = .ImeAnal
            Me.txtIme2.Text = .ImeAnal2
            Me.txtSIme.Text = .SImeAnal
            Me.txtSIme2.Text = .SImeAnal2
            Me.txtDaliOrg.Text = .DaliOrg
            Me.txtDaliKupuv.Text = .DaliKupuv
            Me.txtDaliDev.Text = .DaliDev
            Me.txtOtvPrenos.Text = .OtvPrenos
            Me.txtMozeTrans.Text = .MozeTrans
            Me.txtPrenos_PoOE.Text = .Prenos_PoOE
            Me.txtDanMaskGlk.Text = .DanMaskGlk
            Me.txtSufiks_Avt.Text = .Sufiks_Avt
            Me.txtDetalDiv.Text = .DetalDiv
            Me.txtVoDDVPrijava.Text = .VoDDVPrijava
            Me.txtSoTrosok.Text = .SoTrosok
            Me.txtVidTros.Text = .DaliVidTros
            Me.txtDrugiTros.Text = .DaliRazniTros
            Me.txtStrKto.Text = .Str_Kto
            Me.txtRaspPoArt.Text = .RaspPoArt
        End With
    End Sub

    ''' <summary>
    ''' Each Validated handler pushes one box's text into the record once the box loses focus and
    ''' passes validation, so the record is updated field by field as the user moves through the
    ''' form.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtIme.Validated
        MoiAKonta.ImeAnal = Me.txtIme.Text
    End Sub

    Private Sub txtIme2_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtIme2.Validated
        MoiAKonta.ImeAnal2 = Me.txtIme2.Text
    End Sub

    Private Sub txtSIme_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSIme.Validated
        MoiAKonta.SImeAnal = Me.txtSIme.Text
    End Sub

    Private Sub txtSIme2_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSIme2.Validated
        MoiAKonta.SImeAnal2 = Me.txtSIme2.Text
    End Sub

    Private Sub txtDaliOrg_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtDaliOrg.Validated
        MoiAKonta.DaliOrg = Me.txtDaliOrg.Text
    End Sub

    Private Sub txtDaliKupuv_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtDaliKupuv.Validated
        MoiAKonta.DaliKupuv = Me.txtDaliKupuv.Text
    End Sub

    Private Sub txtDaliDev_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtDaliDev.Validated
        MoiAKonta.DaliDev = Me.txtDaliDev.Text
    End Sub

    ''' <summary>
    ''' Fires only when this box is on screen, which NacrtajEkran allows only for DivizSpec "D" or
    ''' "T".
    ''' </summary>
    Private Sub txtDetalDiv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDetalDiv.Validated
        MoiAKonta.DetalDiv = txtDetalDiv.Text
    End Sub

    Private Sub txtOtvPrenos_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOtvPrenos.Validated
        MoiAKonta.OtvPrenos = txtOtvPrenos.Text
    End Sub

    Private Sub txtMozeTrans_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMozeTrans.Validated
        MoiAKonta.MozeTrans = txtMozeTrans.Text
    End Sub

    Private Sub txtPrenos_PoOE_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPrenos_PoOE.Validated
        MoiAKonta.Prenos_PoOE = txtPrenos_PoOE.Text
    End Sub

    ''' <summary>
    ''' Copies the text unchanged; only txtVoDDVPrijava, txtRaspPoArt and txtStrKto are trimmed
    ''' before storing.
    ''' </summary>
    Private Sub txtDanMaskGlk_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDanMaskGlk.Validated
        MoiAKonta.DanMaskGlk = txtDanMaskGlk.Text
    End Sub

#Region " Meni "

    ''' <summary>
    ''' Returns the keys for the left-side menu, in display order. The fourth entry is an empty
    ''' string.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-ktoan", "a-sint", "a-klas", "", _
                               "a-pregkto", "a-preg_klas", "a-preg_sint", "h-F8p", "h-F12"}
    End Function

#End Region

    Private Sub txtSufiks_Avt_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSufiks_Avt.Validated
        MoiAKonta.Sufiks_Avt = txtSufiks_Avt.Text
    End Sub


    ''' <summary>
    ''' Trimmed before storing, so padding in the numeric box never reaches the record.
    ''' </summary>
    Private Sub txtVoDDVPrijava_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVoDDVPrijava.Validated
        MoiAKonta.VoDDVPrijava = txtVoDDVPrijava.Text.Trim
    End Sub

    Private Sub txtRaspPoArt_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRaspPoArt.Validated
        ' Trimmed, so a lone space typed in this box is stored as an empty value.
        MoiAKonta.RaspPoArt = txtRaspPoArt.Text.Trim
    End Sub

    Private Sub txtSoTrosok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSoTrosok.Validated
        MoiAKonta.SoTrosok = txtSoTrosok.Text
    End Sub

    ''' <summary>
    ''' Fires only when this box is drawn, which needs the Anal_VidTros parameter to be "D" as well
    ''' as a DivizSpec of "D" or "T".
    ''' </summary>
    Private Sub txtVidTros_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVidTros.Validated
        MoiAKonta.DaliVidTros = txtVidTros.Text
    End Sub

    Private Sub txtDrugiTros_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDrugiTros.Validated
        MoiAKonta.DaliRazniTros = txtDrugiTros.Text
    End Sub

    ''' <summary>
    ''' Trimmed like the other free-form values before being stored in Str_Kto.
    ''' </summary>
    Private Sub txtStrKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStrKto.Validated
        MoiAKonta.Str_Kto = txtStrKto.Text.Trim
    End Sub


End Class
