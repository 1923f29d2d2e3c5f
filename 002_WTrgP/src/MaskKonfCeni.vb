''' <summary>
''' Edits one price-configuration record held in a BazaKonfCeni object: a document/OE/prim code
''' combination, three D/N flags and two strings of price-type codes. Values move from the object to
''' the controls in MoiNalozi_DodeliOdObj, which runs when the object raises DodeliOdObj and when
''' OdPocetok calls it after Odnovo. Values move back through each control's Validated handler, so
''' the object sees a change only after that control is validated. Each price type has a three-state
''' box in the first column, encoded into KojaCena, and a plain box in the second column that acts
''' as a radio group and feeds KojaCenaM.
''' </summary>
Public Class MaskKonfCeni
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' Declared WithEvents so that MoiNalozi_DodeliOdObj runs whenever this object raises
    ''' DodeliOdObj; it is the same object the base form receives.
    ''' </summary>
    Private WithEvents MoiKonfCeni As WTrgP.BazaKonfCeni

    Public Sub New(ByVal LokObj As BazaKonfCeni, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        ' Until this assignment the DodeliOdObj handler is not connected, so events raised during
        ' the base constructor or InitializeComponent are not handled here.
        MoiKonfCeni = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-konfceni", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        Me.NovGroup(grboxOsn)
        DodLabela("prazen", lblKojaOpcija)
        Me.DodPoleOpis("m-SifDok", 3, Me.lblSifDok, Me.txtSifDok, Me.lblImeDok, 30)
        Me.DodPoleOpis("m-SifOE", 3, Me.lblSifOe, Me.txtSifOe, Me.lblImeOe, 30)
        Me.DodPoleOpis("m-SifPrim", 3, Me.lblSifPrim, Me.txtSifPrim, Me.lblImePrim, 30)
        Me.ZavrsiGroup(624)
        Me.NovGroup(Me.grboxDrugo, "m-dozvceni")
        ' Each price row has a caption built from PrefixNeKod and a price title from parameters, a
        ' three-state box, and a description label; the second-column box is then placed to the
        ' right of that row's caption.
        Me.DodPole(PrefixNeKod & TekParam.CenaNaslov0, 2, Me.lblNabcena, Me.chkNabCena, Me.lblOpisNabcena, "prazen")
        DodPoleDesnoBezLbl(2, chkNabCenaM, lblNabcena, 30)
        Me.DodPole(PrefixNeKod & TekParam.CenaNaslov1, 2, Me.lblDogCena, Me.chkDogCena, Me.lblOpisDogCena, "prazen")
        DodPoleDesnoBezLbl(2, chkDogCenaM, lblDogCena, 30)
        Me.DodPole(PrefixNeKod & TekParam.CenaNaslov2, 2, Me.lblMalCena, Me.chkMalCena, Me.lblOpisMalCena, "prazen")
        DodPoleDesnoBezLbl(2, chkMalCenaM, lblMalCena, 30)
        Me.DodPole(PrefixNeKod & TekParam.CenaNaslov3, 2, Me.lblGotCena, Me.chkGotCena, Me.lblOpisGotCena, "prazen")
        DodPoleDesnoBezLbl(2, chkGotCenaM, lblGotCena, 30)
        Me.DodPole(PrefixNeKod & TekParam.CenaNaslovSpe, 2, Me.lblSpeCena, Me.chkSpeCena, Me.lblOpisSpeCena, "prazen")
        DodPoleDesnoBezLbl(2, chkSpeCenaM, lblSpeCena, 30)
        Me.DodPole(PrefixNeKod & MaskDokrStavki.FixImeNabcKata, 2, Me.lblKatNabCena, Me.chkKatNabCena, Me.lblOpisKatNabCena, "prazen")
        DodPoleDesnoBezLbl(2, chkKatNabCenaM, lblKatNabCena, 30)
        ' The invoice-price row is laid out only when the parameter is "D", but chkFakturna and
        ' chkFakturnaM still get handlers and still contribute code "9" to both strings.
        If TekParam.FakturnaSifrovnik = "D" Then
            DodPole(PrefixNeKod & TekParam.ZemiStr("cena_naslov_fakt"), 2, Me.lblFakturna, Me.chkFakturna, Me.lblOpisFakturna, "prazen")
            DodPoleDesnoBezLbl(2, chkFakturnaM, lblFakturna, 30)
        End If
        Me.ZavrsiGroup(624)
        Me.NovBezGroup()
        DodPoleMe("m-dozv-rab", 8, Me.lblDaliMoze, Me.chkDaliMoze)
        DodPoleMe("m-dozv-cena", 8, Me.lblVleziCena, Me.chkVleziCena)
        DodPoleMe("m-dozv-pcena", 8, Me.lblVleziCenaM, Me.chkVleziCenaM)

        txtSifDok.DelOdKluc = True
        txtSifOe.DelOdKluc = True
        txtSifPrim.DelOdKluc = True
    End Sub

    ''' <summary>
    ''' Hooks read by the base form: navigation buttons are disabled and the preview button is
    ''' enabled for this screen.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifDok
        ' All seven first-column boxes share one handler that rebuilds the whole KojaCena string,
        ' so validating any single box recomputes the full value.
        AddHandler chkNabCena.Validated, AddressOf chkNekojaCena_Validated
        AddHandler chkDogCena.Validated, AddressOf chkNekojaCena_Validated
        AddHandler chkMalCena.Validated, AddressOf chkNekojaCena_Validated
        AddHandler chkGotCena.Validated, AddressOf chkNekojaCena_Validated
        AddHandler chkSpeCena.Validated, AddressOf chkNekojaCena_Validated
        AddHandler chkKatNabCena.Validated, AddressOf chkNekojaCena_Validated
        AddHandler chkFakturna.Validated, AddressOf chkNekojaCena_Validated
        AddHandler chkNabCena.CheckStateChanged, AddressOf chkNekoj_CheckStateChanged
        AddHandler chkDogCena.CheckStateChanged, AddressOf chkNekoj_CheckStateChanged
        AddHandler chkMalCena.CheckStateChanged, AddressOf chkNekoj_CheckStateChanged
        AddHandler chkGotCena.CheckStateChanged, AddressOf chkNekoj_CheckStateChanged
        AddHandler chkSpeCena.CheckStateChanged, AddressOf chkNekoj_CheckStateChanged
        AddHandler chkKatNabCena.CheckStateChanged, AddressOf chkNekoj_CheckStateChanged
        AddHandler chkFakturna.CheckStateChanged, AddressOf chkNekoj_CheckStateChanged

        ' The second-column boxes get their own pair of handlers: one rebuilds KojaCenaM, the
        ' other enforces that checking a box unchecks its siblings.
        AddHandler chkNabCenaM.Validated, AddressOf chkNekojaCena_ValidatedM
        AddHandler chkDogCenaM.Validated, AddressOf chkNekojaCena_ValidatedM
        AddHandler chkMalCenaM.Validated, AddressOf chkNekojaCena_ValidatedM
        AddHandler chkGotCenaM.Validated, AddressOf chkNekojaCena_ValidatedM
        AddHandler chkSpeCenaM.Validated, AddressOf chkNekojaCena_ValidatedM
        AddHandler chkKatNabCenaM.Validated, AddressOf chkNekojaCena_ValidatedM
        AddHandler chkFakturnaM.Validated, AddressOf chkNekojaCena_ValidatedM
        AddHandler chkNabCenaM.CheckStateChanged, AddressOf chkNekoj_CheckStateChangedM
        AddHandler chkDogCenaM.CheckStateChanged, AddressOf chkNekoj_CheckStateChangedM
        AddHandler chkMalCenaM.CheckStateChanged, AddressOf chkNekoj_CheckStateChangedM
        AddHandler chkGotCenaM.CheckStateChanged, AddressOf chkNekoj_CheckStateChangedM
        AddHandler chkSpeCenaM.CheckStateChanged, AddressOf chkNekoj_CheckStateChangedM
        AddHandler chkKatNabCenaM.CheckStateChanged, AddressOf chkNekoj_CheckStateChangedM
        AddHandler chkFakturnaM.CheckStateChanged, AddressOf chkNekoj_CheckStateChangedM

        Dim wFont As Font
        ' One Font instance, with family TekProm.fontTek and lblNabcena's current size, is shared
        ' by all fourteen price labels.
        wFont = New System.Drawing.Font(TekProm.fontTek, lblNabcena.Font.Size)
        Me.lblNabcena.Font = wFont
        Me.lblDogCena.Font = wFont
        Me.lblMalCena.Font = wFont
        Me.lblGotCena.Font = wFont
        Me.lblSpeCena.Font = wFont
        Me.lblKatNabCena.Font = wFont
        Me.lblFakturna.Font = wFont
        Me.lblOpisNabcena.Font = wFont
        Me.lblOpisDogCena.Font = wFont
        Me.lblOpisMalCena.Font = wFont
        Me.lblOpisGotCena.Font = wFont
        Me.lblOpisSpeCena.Font = wFont
        Me.lblOpisKatNabCena.Font = wFont
        Me.lblOpisFakturna.Font = wFont

        Me.lblKojaOpcija.Font = New System.Drawing.Font(TekProm.fontTek, 12)
        ' The caption reflects the mode in TekParam.KonfICeni; any value other than C, K or D
        ' shows the not-activated text.
        Dim wOpc As String = TekParam.KonfICeni
        Select Case wOpc
            Case "C"
                Me.lblKojaOpcija.Text = "Predlog-Ceni"
            Case "K"
                Me.lblKojaOpcija.Text = "Kombinacii dok/org/prima"
            Case "D"
                Me.lblKojaOpcija.Text = "Kombinacii dok/org/prima i Predlog-Ceni"
            Case Else
                Me.lblKojaOpcija.Text = "NE E AKTIVIRANO"
        End Select

    End Sub

    Protected Overrides Sub OdPocetok()
        ' The fill routine is called directly after Odnovo, so the controls show the object's
        ' state whether or not Odnovo raises DodeliOdObj.
        Me.MoiKonfCeni.Odnovo()
        Me.MoiNalozi_DodeliOdObj()
        If txtSifDok.Visible And txtSifDok.Enabled Then Me.ActiveControl = txtSifDok
    End Sub

    ''' <summary>
    ''' Each flag box is checked only when its field is exactly "D"; "N", an empty string or any
    ''' other value leaves it unchecked.
    ''' </summary>
    Private Sub MoiNalozi_DodeliOdObj() Handles MoiKonfCeni.DodeliOdObj
        With Me.MoiKonfCeni
            Me.txtSifDok.Text = Convert.ToString(.Sifra_Dok)
            Me.txtSifOe.Text = Convert.ToString(.Sifra_Oe)
            Me.txtSifPrim.Text = Convert.ToString(.Sifra_Prim)
            If .DaliMoze = "D" Then
                chkDaliMoze.Checked = True
            Else
                chkDaliMoze.Checked = False
            End If
            If .VleziCena = "D" Then
                chkVleziCena.Checked = True
            Else
                chkVleziCena.Checked = False
            End If
            If .VleziCenaM = "D" Then
                chkVleziCenaM.Checked = True
            Else
                chkVleziCenaM.Checked = False
            End If
            NapolniCeni()
            NapolniCeniM()
        End With
    End Sub

    ''' <summary>
    ''' The three code fields write back on Validated, so the object keeps the old code until focus
    ''' leaves the field after validation.
    ''' </summary>
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        Me.MoiKonfCeni.Sifra_Dok = txtSifDok.Text
    End Sub

    Private Sub txtSifOe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOe.Validated
        Me.MoiKonfCeni.Sifra_Oe = txtSifOe.Text
    End Sub

    Private Sub txtSifPrim_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifPrim.Validated
        Me.MoiKonfCeni.Sifra_Prim = txtSifPrim.Text
    End Sub

    Private Sub chkDaliMoze_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDaliMoze.Validated
        ' Write-back always stores "D" or "N", so any other value loaded from the object is
        ' replaced once this box is validated.
        If chkDaliMoze.Checked Then Me.MoiKonfCeni.DaliMoze = "D" Else Me.MoiKonfCeni.DaliMoze = "N"
    End Sub

    Private Sub chkVleziCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkVleziCena.Validated
        If chkVleziCena.Checked Then Me.MoiKonfCeni.VleziCena = "D" Else Me.MoiKonfCeni.VleziCena = "N"
    End Sub

    Private Sub chkVleziCenaM_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkVleziCenaM.Validated
        If chkVleziCenaM.Checked Then Me.MoiKonfCeni.VleziCenaM = "D" Else Me.MoiKonfCeni.VleziCenaM = "N"
    End Sub

    Dim sPoraka As String = ""

    ''' <summary>
    ''' Checked boxes are prepended and indeterminate boxes are appended in call order. Example: Nab
    ''' indeterminate and Mal checked give "0 ", then "2 0 ", trimmed to "2 0", which Napolni_1_Ceni
    ''' reads back as Mal checked and Nab indeterminate. An all-unchecked column stores an empty
    ''' string.
    ''' </summary>
    Private Sub chkNekojaCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sToken As String = ""
        Dodaj_1_Ceni("0", sToken, chkNabCena, lblOpisNabcena)
        Dodaj_1_Ceni("1", sToken, chkDogCena, lblOpisDogCena)
        Dodaj_1_Ceni("2", sToken, chkMalCena, lblOpisMalCena)
        Dodaj_1_Ceni("3", sToken, chkGotCena, lblOpisGotCena)
        Dodaj_1_Ceni("7", sToken, chkSpeCena, lblOpisSpeCena)
        Dodaj_1_Ceni("8", sToken, chkKatNabCena, lblOpisKatNabCena)
        Dodaj_1_Ceni("9", sToken, chkFakturna, lblOpisFakturna)

        Me.MoiKonfCeni.KojaCena = sToken.Trim
    End Sub


    ''' <summary>
    ''' The second-column boxes are only ever set through Checked, so each selected code is
    ''' prepended. Because checking one box clears the others, the result is usually a single code
    ''' such as "7", or empty.
    ''' </summary>
    Private Sub chkNekojaCena_ValidatedM(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sToken As String = ""
        Dodaj_1_Ceni("0", sToken, chkNabCenaM, Nothing)
        Dodaj_1_Ceni("1", sToken, chkDogCenaM, Nothing)
        Dodaj_1_Ceni("2", sToken, chkMalCenaM, Nothing)
        Dodaj_1_Ceni("3", sToken, chkGotCenaM, Nothing)
        Dodaj_1_Ceni("7", sToken, chkSpeCenaM, Nothing)
        Dodaj_1_Ceni("8", sToken, chkKatNabCenaM, Nothing)
        Dodaj_1_Ceni("9", sToken, chkFakturnaM, Nothing)

        Me.MoiKonfCeni.KojaCenaM = sToken.Trim
    End Sub
    ''' <summary>
    ''' Unchecks chkSredi unless it is the box that triggered the change.
    ''' </summary>
    Private Sub AdjCheck(ByVal chkNekoj As OpstCheckBox, ByVal chkSredi As OpstCheckBox)
        If chkSredi Is chkNekoj Then Return
        chkSredi.Checked = False
    End Sub

    ''' <summary>
    ''' Only refreshes the description labels from the current box states; the object is updated
    ''' separately when a box is validated.
    ''' </summary>
    Private Sub chkNekoj_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDogCena.CheckStateChanged
        SrediOpis(chkNabCena, lblOpisNabcena)
        SrediOpis(chkDogCena, lblOpisDogCena)
        SrediOpis(chkMalCena, lblOpisMalCena)
        SrediOpis(chkGotCena, lblOpisGotCena)
        SrediOpis(chkSpeCena, lblOpisSpeCena)
        SrediOpis(chkKatNabCena, lblOpisKatNabCena)
        SrediOpis(chkFakturna, lblOpisFakturna)

    End Sub

    ''' <summary>
    ''' When one second-column box becomes checked, every other one is set to unchecked. A box
    ''' that becomes unchecked changes nothing else. AdjCheck skips the sender itself.
    ''' </summary>
    Private Sub chkNekoj_CheckStateChangedM(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim chkAktivno As OpstCheckBox = DirectCast(sender, OpstCheckBox)
        ' Unchecking a box leaves the others alone, so the column may end with none checked.
        ' Clearing a sibling raises its own CheckStateChanged, which returns here because that box
        ' is now unchecked, so the handler does not recurse.
        If Not chkAktivno.Checked Then Return
        AdjCheck(chkAktivno, chkNabCenaM)
        AdjCheck(chkAktivno, chkDogCenaM)
        AdjCheck(chkAktivno, chkMalCenaM)
        AdjCheck(chkAktivno, chkGotCenaM)
        AdjCheck(chkAktivno, chkSpeCenaM)
        AdjCheck(chkAktivno, chkKatNabCenaM)
        AdjCheck(chkAktivno, chkFakturnaM)
    End Sub
    ''' <summary>
    ''' Supplies the two menu keys that the base form shows in its left menu for this screen.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim sRes() As String
        ReDim sRes(1)
        sRes(0) = "a-orged"
        sRes(1) = "a-tipdok"
        Return sRes
    End Function


    ''' <summary>
    ''' Restores each first-column box from its code's position in KojaCena and refreshes the
    ''' matching description label.
    ''' </summary>
    Private Sub NapolniCeni()
        With Me.MoiKonfCeni
            Dim wPred As String = .KojaCena

            Napolni_1_Ceni("0", wPred, chkNabCena, lblOpisNabcena)
            Napolni_1_Ceni("1", wPred, chkDogCena, lblOpisDogCena)
            Napolni_1_Ceni("2", wPred, chkMalCena, lblOpisMalCena)
            Napolni_1_Ceni("3", wPred, chkGotCena, lblOpisGotCena)

            Napolni_1_Ceni("7", wPred, chkSpeCena, lblOpisSpeCena)
            Napolni_1_Ceni("8", wPred, chkKatNabCena, lblOpisKatNabCena)
            Napolni_1_Ceni("9", wPred, chkFakturna, lblOpisFakturna)
        End With
    End Sub

    ''' <summary>
    ''' Once DrugoLoad has attached the exclusivity handler, setting a later box checked clears any
    ''' earlier one. If KojaCenaM holds "0 2", Nab is checked first and then cleared when Mal is
    ''' checked, so only Mal stays checked.
    ''' </summary>
    Private Sub NapolniCeniM()
        With Me.MoiKonfCeni
            Dim wPred As String = .KojaCenaM

            Napolni_1_CeniM("0", wPred, chkNabCenaM)
            Napolni_1_CeniM("1", wPred, chkDogCenaM)
            Napolni_1_CeniM("2", wPred, chkMalCenaM)
            Napolni_1_CeniM("3", wPred, chkGotCenaM)

            Napolni_1_CeniM("7", wPred, chkSpeCenaM)
            Napolni_1_CeniM("8", wPred, chkKatNabCenaM)
            Napolni_1_CeniM("9", wPred, chkFakturnaM)
        End With
    End Sub

    Private Sub Napolni_1_Ceni(ByVal wOznaka As String, ByVal wToken As String, ByVal chkEdno As OpstCheckBox, ByVal lblOpis As Label)
        ' The code's position decides the state: index 0 means Checked, any later index means
        ' Indeterminate, and -1 means Unchecked. For "2 0", code "2" is Checked, "0" is
        ' Indeterminate and "3" is Unchecked. The codes are single distinct digits, so one code
        ' cannot match inside another.
        Dim iRes As Integer = wToken.IndexOf(wOznaka)
        If iRes = 0 Then
            chkEdno.CheckState = CheckState.Checked
        ElseIf iRes > 0 Then
            chkEdno.CheckState = CheckState.Indeterminate
        Else
            chkEdno.CheckState = CheckState.Unchecked
        End If
        SrediOpis(chkEdno, lblOpis)
    End Sub


    Private Sub Napolni_1_CeniM(ByVal wOznaka As String, ByVal wToken As String, ByVal chkEdno As OpstCheckBox)
        ' Unlike the first column, any position counts as selected, because these boxes have no
        ' indeterminate meaning.
        Dim iRes As Integer = wToken.IndexOf(wOznaka)
        If iRes >= 0 Then
            chkEdno.Checked = True
        Else
            chkEdno.Checked = False
        End If
    End Sub


    Private Sub SrediOpis(ByVal chkEdno As OpstCheckBox, ByVal lblOpis As Label)
        ' A Nothing label is allowed because the second-column boxes have no description label.
        If lblOpis Is Nothing Then Return
        If chkEdno.CheckState = CheckState.Checked Then
            lblOpis.Text = "Osnovna"
        ElseIf chkEdno.CheckState = CheckState.Indeterminate Then
            lblOpis.Text = "Dodatna opcija"
        Else
            lblOpis.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The token is passed ByRef and grows over successive calls; a Checked code goes to the front
    ''' and an Indeterminate code goes to the back, each followed by a space that the caller's Trim
    ''' removes at the end.
    ''' </summary>
    Private Sub Dodaj_1_Ceni(ByVal wOznaka As String, ByRef wToken As String, ByVal chkEdno As OpstCheckBox, ByVal lblOpis As Label)
        If chkEdno.CheckState = CheckState.Checked Then
            wToken = wOznaka & " " & wToken
        ElseIf chkEdno.CheckState = CheckState.Indeterminate Then
            wToken = wToken & wOznaka & " "
        End If
        SrediOpis(chkEdno, lblOpis)
    End Sub



End Class
