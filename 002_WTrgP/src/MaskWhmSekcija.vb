''' <summary>
''' Edits one BazaWhmSekcija record: organisational unit, ID, name, description, barcode, active
''' flag, and min/max pairs for the X, Y and Z coordinates, plus W when TekParam.Whm_4Dimenzija is
''' set. Each field's Validated handler writes its text into the object, and coordinate fields are
''' first normalised by SrediKoordinati. The object's DodeliOdObj event flows the other way,
''' refilling every field from the object. When built with a preset unit and ID, DrugoLoad feeds
''' them through the key handlers, and the first refill afterwards calls
''' PostaviCepnatKogaVekeMoras(True) and clears the preset so it happens once. DrugoProveriAkc
''' blocks acceptance until every coordinate pair passes ProveriPar.
''' </summary>
Public Class MaskWhmSekcija
    Inherits MaskOpst
    ''' <summary>
    ''' WithEvents is what lets MojaSekcija_DodeliOdObj run whenever the object raises DodeliOdObj.
    ''' </summary>
    Private WithEvents MojaSekcija As BazaWhmSekcija
    ''' <summary>
    ''' Preset key from the first constructor; with the second constructor they stay Nothing, which
    ''' VB compares equal to "", so both mean no preset.
    ''' </summary>
    Private sOrgEd, sID As String
    ''' <summary>
    ''' Backs BarKod: it takes the barcode of a record loaded from the database, or the trimmed
    ''' field text once the object is past Nedefiniran.
    ''' </summary>
    Private sBarKOd As String = ""
    Dim MojFontNum As New System.Drawing.Font(TekProm.fontTekNum, 10)

    ''' <summary>
    ''' Opens the form on a given unit and ID, which DrugoLoad loads straight away.
    ''' </summary>
    Sub New(ByVal LokObj As BazaWhmSekcija, ByVal AktMoznost As String, ByVal wOrgEd As String, ByVal wID As String)
        MyBase.New(LokObj, False, AktMoznost)
        InitializeComponent()
        MojaSekcija = LokObj
        sOrgEd = wOrgEd
        sID = wID
    End Sub

    Sub New(ByVal LokObj As BazaWhmSekcija, ByVal AktMoznost As String)
        MyBase.New(LokObj, False, AktMoznost)
        InitializeComponent()
        MojaSekcija = LokObj
    End Sub

    ''' <summary>
    ''' Each max box is given the same label as its min box, so each axis shows as one labelled row
    ''' with two boxes; the W row is laid out only in four-dimension mode.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-sostav", 500, TekProm.fontTekNum, 9, 610)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("m-oe", 3, lblOrgEd, txtOrgEd, lblImeOrg, 30)
        DodPole("m-sekcid", 12, lblSolsalixID, txtSolsalixID)
        ZavrsiGroup(540)

        NovBezGroup()
        DodPoleMe("m-sekcime", 24, lblSolsalixIme, txtSolsalixIme)
        DodPoleMe("m-sekcopis", 24, lblSolsalixOpis, txtSolsalixOpis)
        DodPoleMe("m-barkod", 12, lblSolsalixBarkod, txtSolsalixBarkod)
        DodPoleMe("m-aktiven", 2, lblAktiven, txtAktiven, lblDodAktiven, "m-dod-dane")

        DodPoleMe("m-xkoord", 5, lblXMin, txtXMin)
        DodPoleMeDesnoTxt(1, 5, lblXMin, txtXMax)
        DodPoleMe("m-ykoord", 5, lblYMin, txtYMin)
        DodPoleMeDesnoTxt(1, 5, lblYMin, txtYMax)
        DodPoleMe("m-zkoord", 5, lblZMin, txtZMin)
        DodPoleMeDesnoTxt(1, 5, lblZMin, txtZMax)

        If TekParam.Whm_4Dimenzija Then
            DodPoleMe("m-wkoord", 5, lblWMin, txtWMin)
            DodPoleMeDesnoTxt(1, 5, lblWMin, txtWMax)
        End If

        ZavrsiNovBezGroup()

        txtOrgEd.DelOdKluc = True
        txtSolsalixID.DelOdKluc = True
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Both preset keys must be non-empty; the Validated handlers are called directly so the
        ' object receives the key exactly as if the user had typed it, then Tab moves focus on.
        If sOrgEd <> "" AndAlso sID <> "" Then
            txtOrgEd.Text = sOrgEd
            txtSolsalixID.Text = sID
            txtOrgEd_Validated(Nothing, Nothing)
            txtSolsalixID_Validated(Nothing, Nothing)
            SendKeys.Send(vbTab)
        Else
            Me.ActiveControl = txtOrgEd
            ' A new entry starts out active as "D".
            txtAktiven.Text = "D"
        End If

        ' Fonts are set on both paths, including the W boxes even when their row was not laid out.
        txtSolsalixID.Font = MojFontNum
        txtSolsalixBarkod.Font = MojFontNum
        txtXMin.Font = MojFontNum
        txtXMax.Font = MojFontNum
        txtYMin.Font = MojFontNum
        txtYMax.Font = MojFontNum
        txtZMin.Font = MojFontNum
        txtZMax.Font = MojFontNum
        txtWMin.Font = MojFontNum
        txtWMax.Font = MojFontNum
    End Sub

    ''' <summary>
    ''' Resets the object, refills the fields from it explicitly, then focuses the unit field if it
    ''' can take input, otherwise the name.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojaSekcija.Odnovo()
        MojaSekcija_DodeliOdObj()
        If txtOrgEd.Visible = True And txtOrgEd.Enabled = True Then
            Me.ActiveControl = txtOrgEd
        Else
            Me.ActiveControl = txtSolsalixIme
        End If
    End Sub

    Private Sub MojaSekcija_DodeliOdObj() Handles MojaSekcija.DodeliOdObj
        txtOrgEd.Text = MojaSekcija.Sifra_OE
        txtSolsalixID.Text = MojaSekcija.Solsalix_ID
        txtSolsalixIme.Text = MojaSekcija.Solsalix_Ime.Trim
        txtSolsalixBarkod.Text = MojaSekcija.Solsalix_Barkod
        ' Only a record loaded from the database updates sBarKOd, so a reset object does not blank
        ' the value BarKod returns.
        If MojaSekcija.SostObj = SostDataObj.DefiniranOdBaza Then sBarKOd = MojaSekcija.Solsalix_Barkod
        txtSolsalixOpis.Text = MojaSekcija.Solsalix_Opis
        txtAktiven.Text = MojaSekcija.Solsalix_Akt
        txtXMax.Text = MojaSekcija.X_Max
        txtXMin.Text = MojaSekcija.X_Min
        txtYMax.Text = MojaSekcija.Y_Max
        txtYMin.Text = MojaSekcija.Y_Min
        txtZMax.Text = MojaSekcija.Z_Max
        txtZMin.Text = MojaSekcija.Z_Min
        txtWMax.Text = MojaSekcija.W_Max
        txtWMin.Text = MojaSekcija.W_Min
        ' The preset is consumed here: after the first refill the flag is set once and later
        ' refills skip this block.
        If sOrgEd <> "" AndAlso sID <> "" Then
            MojaSekcija.PostaviCepnatKogaVekeMoras(True)
            sOrgEd = ""
            sID = ""
        End If
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        DrugoProveriAkc = ProveriStavki()
    End Function

    ''' <summary>
    ''' Checks X, Y, Z, then W (only in four-dimension mode); the first failing pair puts focus on
    ''' its min box and returns False, so later pairs are not checked.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        If ProveriPar(txtXMin.Text, txtXMax.Text) Then
            If ProveriPar(txtYMin.Text, txtYMax.Text) Then
                If ProveriPar(txtZMin.Text, txtZMax.Text) Then
                    If TekParam.Whm_4Dimenzija Then
                        If ProveriPar(txtWMin.Text, txtWMax.Text) = True Then
                            ProveriStavki = True
                        Else
                            Me.ActiveControl = txtWMin
                            ProveriStavki = False
                        End If
                    Else
                        ProveriStavki = True
                    End If
                Else
                    Me.ActiveControl = txtZMin
                    ProveriStavki = False
                End If
            Else
                Me.ActiveControl = txtYMin
                ProveriStavki = False
            End If
        Else
            Me.ActiveControl = txtXMin
            ProveriStavki = False
        End If
    End Function

    ''' <summary>
    ''' Passes when both are all digits (without comparing them), when both are empty, or when both
    ''' are non-empty, neither is all digits, and Max &gt;= Min by string comparison. For example
    ''' "A1"/"B2" passes, "B"/"A" fails, "5"/"" fails and "5"/"A" fails.
    ''' </summary>
    Private Function ProveriPar(ByVal Min As String, ByVal Max As String) As Boolean
        If eNumericki(Min) And eNumericki(Max) Then
            Return True
        Else
            If Min <> "" And Not eNumericki(Min) And Max <> "" And Not eNumericki(Max) And (Max >= Min) Then
                ProveriPar = True
            ElseIf Min = "" And Max = "" Then
                ProveriPar = True
            Else
                ProveriPar = False
            End If
        End If
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        MozeKopceNavig = False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        MozeKopcePregled = True
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        MozePreviewNavig = True
    End Function

    ''' <summary>
    ''' F12 opens frmMatic for the unit typed so far; Sifra is read before Dispose, and only a
    ''' non-empty result is trimmed into the ID, followed by Enter.
    ''' </summary>
    Private Sub TxtSolsalixId_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSolsalixID.KeyDown
        If e.KeyCode = Keys.F12 Then
            Dim frmMatic As New frmMatic("WHMSEKCIJA", txtOrgEd.Text, "S")
            frmMatic.ShowDialog()
            Dim sIdMatic As String = frmMatic.Sifra
            frmMatic.Dispose()
            If sIdMatic <> "" Then
                txtSolsalixID.Text = sIdMatic.Trim
                SendKeys.Send(vbCr)
            End If
        End If
    End Sub

    Private Sub txtSolsalixID_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSolsalixID.Validated
        ' Not on closing: loading the record again would drop what was typed (Mono).
        If bVoZatvoranje Then Exit Sub
        txtSolsalixID.Text.ToUpper()
        MojaSekcija.Solsalix_ID = txtSolsalixID.Text
        ' Reading back from the object makes the field show exactly what the Solsalix_ID setter
        ' stored.
        txtSolsalixID.Text = MojaSekcija.Solsalix_ID
    End Sub

    ''' <summary>
    ''' Also skipped while closing, so the key already loaded is kept.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If bVoZatvoranje Then Exit Sub
        MojaSekcija.Sifra_OE = txtOrgEd.Text
    End Sub

    ''' <summary>
    ''' Unlike the key fields, this and the later handlers have no bVoZatvoranje check and run on
    ''' closing too.
    ''' </summary>
    Private Sub txtSolsalixIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSolsalixIme.Validated
        MojaSekcija.Solsalix_Ime = txtSolsalixIme.Text.Trim
    End Sub

    Private Sub txtSolsalixBarkod_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSolsalixBarkod.Validated
        ' The last validated barcode is also kept for the BarKod property, but not the empty field
        ' of a screen reset after a save (Mono validates every field on closing).
        If MojaSekcija.SostObj <> SostDataObj.Nedefiniran Then sBarKOd = txtSolsalixBarkod.Text.Trim
        MojaSekcija.Solsalix_Barkod = txtSolsalixBarkod.Text.Trim
    End Sub

    Private Sub txtSolsalixOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSolsalixOpis.Validated
        MojaSekcija.Solsalix_Opis = txtSolsalixOpis.Text.Trim
    End Sub

    Private Sub txtAktiven_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAktiven.Validated
        MojaSekcija.Solsalix_Akt = txtAktiven.Text.Trim
    End Sub

    ''' <summary>
    ''' Each coordinate handler normalises the box text, shows the result, then stores that same
    ''' string, so screen and object always agree; the length comes from the TekParam setting for
    ''' that axis.
    ''' </summary>
    Private Sub txtXMax_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtXMax.Validated
        txtXMax.Text = SrediKoordinati(txtXMax.Text.Trim, TekParam.WHM_X_Dolz)
        MojaSekcija.X_Max = txtXMax.Text
    End Sub

    Private Sub txtXMin_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtXMin.Validated
        txtXMin.Text = SrediKoordinati(txtXMin.Text.Trim, TekParam.WHM_X_Dolz)
        MojaSekcija.X_Min = txtXMin.Text
    End Sub

    Private Sub txtYMax_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtYMax.Validated
        txtYMax.Text = SrediKoordinati(txtYMax.Text.Trim, TekParam.WHM_Y_Dolz)
        MojaSekcija.Y_Max = txtYMax.Text
    End Sub

    Private Sub txtyMin_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtYMin.Validated
        txtYMin.Text = SrediKoordinati(txtYMin.Text.Trim, TekParam.WHM_Y_Dolz)
        MojaSekcija.Y_Min = txtYMin.Text
    End Sub

    Private Sub txtZMax_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZMax.Validated
        txtZMax.Text = SrediKoordinati(txtZMax.Text.Trim, TekParam.WHM_Z_Dolz)
        MojaSekcija.Z_Max = txtZMax.Text
    End Sub

    Private Sub txtZMin_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZMin.Validated
        txtZMin.Text = SrediKoordinati(txtZMin.Text.Trim, TekParam.WHM_Z_Dolz)
        MojaSekcija.Z_Min = txtZMin.Text
    End Sub

    Private Sub txtWMax_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWMax.Validated
        txtWMax.Text = SrediKoordinati(txtWMax.Text.Trim, TekParam.WHM_W_Dolz)
        MojaSekcija.W_Max = txtWMax.Text
    End Sub

    Private Sub txtWMin_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWMin.Validated
        txtWMin.Text = SrediKoordinati(txtWMin.Text.Trim, TekParam.WHM_W_Dolz)
        MojaSekcija.W_Min = txtWMin.Text
    End Sub

    ''' <summary>
    ''' If the trimmed text is all digits, it is left-padded with zeros to iDolz, otherwise it is
    ''' returned upper-cased. For example " 7 " with iDolz 3 gives "007", "12A" stays "12A", and
    ''' "12345" stays "12345", since PadLeft never truncates. Empty input skips the loop and returns
    ''' "".
    ''' </summary>
    Function SrediKoordinati(ByVal sBaraj As String, ByVal iDolz As Integer) As String
        sBaraj = sBaraj.Trim.ToUpper
        Dim cTest As Char
        Dim Sr As String = ""
        Dim i As Integer
        Dim jNum As Boolean = False
        For i = 0 To sBaraj.Length - 1
            cTest = sBaraj.Chars(i)
            ' On the first non-digit the loop stops with jNum False, so partially numeric text is
            ' treated as non-numeric.
            If cTest >= "0" And cTest <= "9" Then
                Sr &= cTest
                jNum = True
            Else
                jNum = False
                Exit For
            End If
        Next
        If jNum = True Then
            sBaraj = Sr.PadLeft(iDolz, "0"c)
        Else
            sBaraj = sBaraj.ToUpper
        End If
        SrediKoordinati = sBaraj
    End Function

    ''' <summary>
    ''' True only for a non-empty string of the digits 0 to 9, so "" gives False (the loop never
    ''' runs), and "-5" or "1.5" also give False.
    ''' </summary>
    Function eNumericki(ByVal sBaraj As String) As Boolean
        Dim cTest As Char
        Dim i As Integer
        Dim jNum As Boolean = False
        For i = 0 To sBaraj.Length - 1
            cTest = sBaraj.Chars(i)
            If cTest >= "0" And cTest <= "9" Then
                jNum = True
            Else
                jNum = False
                Exit For
            End If
        Next
        eNumericki = jNum
    End Function

    ''' <summary>
    ''' Lets callers read the barcode kept in sBarKOd, which can differ from the current field text
    ''' before that field is validated.
    ''' </summary>
    Public ReadOnly Property BarKod() As String
        Get
            Return sBarKOd
        End Get
    End Property

End Class
