' Edits one location record held in a BazaWhmLokacija object. NacrtajEkran lays out the fields,
' and MojaLokacija_DodeliOdObj copies the object into them whenever the object raises DodeliOdObj.
' Each field's Validated handler writes its text back into the object. An organisation and ID
' passed to the first constructor are put into the key fields on load and cleared the first time
' the object fills the form. Coordinates are normalised by SrediKoordinati before being stored,
' and DrugoProveriAkc can refuse a record whose barcode differs from its ID.
Option Strict Off
Option Explicit On 

Public Class MaskWhmLokacija
  Inherits MaskOpst

  ''' <summary>
  ''' Keeps wOrgEd and wID for DrugoLoad. If either is empty, the form starts as for a new record.
  ''' </summary>
  Public Sub New(ByVal LokObj As BazaWhmLokacija, ByVal AktMoznost As String, ByVal wOrgEd As String, ByVal wID As String)
    MyBase.New(LokObj, False, AktMoznost)
    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call

    MojaLokacija = LokObj
    sOrgEd = wOrgEd
    sID = wID
  End Sub
  ''' <summary>
  ''' sOrgEd and sID stay Nothing here, which compares equal to "", so DrugoLoad takes the
  ''' new-record path.
  ''' </summary>
  Public Sub New(ByVal LokObj As BazaWhmLokacija, ByVal AktMoznost As String)
    MyBase.New(LokObj, False, AktMoznost)
    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call

    MojaLokacija = LokObj
  End Sub

  ''' <summary>
  ''' These are emptied in MojaLokacija_DodeliOdObj after their first use, so later fills do not
  ''' call PostaviCepnatKogaVekeMoras again.
  ''' </summary>
  Private sOrgEd, sID As String
  ''' <summary>
  ''' These hold the last barcode and Solsalix ID taken from the object, returned by the BarKod and
  ''' SolsalixId properties.
  ''' </summary>
  Private sBarKod As String = ""
  Private sSolsalixId As String = ""
  ''' <summary>
  ''' Read once per form instance. Any value other than "D" makes DrugoProveriAkc require the
  ''' barcode to match the ID.
  ''' </summary>
  Private DozvRazlIdBar As String = TekParam.ZemiStr("wms_dozv_razl_id_bar")
  Private MojFontNum As New Font(TekProm.fontTekNum, 10)
  Protected Overrides Sub NacrtajEkran()

    GreskaProv.ContainerControl = Me

    OpstiPodatociForma("meni-sostav", 500, TekProm.fontTekNum, 9, 610)

    SetirajParamForma(TekProm.TipoviMaski.Gusta)

    NovGroup(grboxOsn)
    DodPoleOpis("m-oe", 3, lblOrgEd, txtOrgEd, lblImeOrg, 30)
    DodPole("m-lokcid", 12, lblLokacID, txtLokacID)
    ZavrsiGroup(540)
    NovBezGroup()
    DodPoleMe("m-lokacime", 24, lblLokacIme, txtLokacIme)
    DodPoleMe("m-lokacopis", 24, lblLokacOpis, txtLokacOpis)
    NadoluTekMe(1)
    DodPoleMe("m-sekcid", 12, lblSolsalixID, txtSolsalixID)
    NadoluTekMe(1)
    DodPoleMe("m-barkod", 12, lblLokacBarkod, txtLokacBarkod)

    DodPoleMe("m-aktiven", 2, lblAktiven, txtAktiven, lblDodAktiven, "m-dod-dane")
    DodPoleMe("x-koord", 5, lbllokacX, txtlokacX)
    DodPoleMe("y-koord", 5, lbllokacY, txtlokacY)
    DodPoleMe("z-koord", 5, lbllokacZ, txtlokacZ)
    ' The W field is added only under this parameter, and DrugoLoad adds 50 to Height under the
    ' same test, so the two must stay in step.
    If TekParam.Whm_4Dimenzija Then
      DodPoleMe("w-koord", 5, lbllokacW, txtlokacW)
    End If

    DodPoleMe("m-lokacpovart", 2, lblLokac_DaliPovekeArt, txtlokac_DaliPovekeArt, lblDodAktiven, "m-dod-dane")
    DodPoleMe("m-lokacpovlot", 2, lblLokac_DaliPovekeLot, txtLokac_DaliPovekeLot, lblDodAktiven, "m-dod-dane")
    DodPoleMe("m-lokacpick", 2, lblLokac_Pick, txtLokac_Pick, lblDodAktiven2, "m-dod-dane")
    ZavrsiNovBezGroup()

    ' Only the two key fields placed in grboxOsn are marked DelOdKluc.
    txtOrgEd.DelOdKluc = True
    txtLokacID.DelOdKluc = True

  End Sub

  Protected Overrides Sub DrugoLoad()
    If sOrgEd <> "" AndAlso sID <> "" Then
      txtOrgEd.Text = sOrgEd
      txtLokacID.Text = sID
      ' The handlers are called directly because setting Text raises no Validated event. The
      ' organisation is stored before the ID, the same order a user filling the fields would
      ' follow.
      txtOrgEd_Validated(Nothing, Nothing)
      txtLokacID_Validated(Nothing, Nothing)
      ' Queues a Tab keystroke, which is processed after loading returns and moves focus on as if
      ' the user had left the field.
      System.Windows.Forms.SendKeys.Send("" & vbTab)
    Else
      ActiveControl = txtOrgEd
      ' A new record starts with the active flag set to D.
      txtAktiven.Text = "D"
    End If
    ' txtlokacW gets the font even when it was not added to the layout.
    txtLokacBarkod.Font = MojFontNum
    txtSolsalixID.Font = MojFontNum
    txtLokacID.Font = MojFontNum
    txtlokacX.Font = MojFontNum
    txtlokacY.Font = MojFontNum
    txtlokacZ.Font = MojFontNum
    txtlokacW.Font = MojFontNum
    If TekParam.Whm_4Dimenzija Then Height += 50
  End Sub
  Protected Overrides Sub OdPocetok()
    ' Clears the object, then refills every field from it by calling the handler directly.
    MojaLokacija.Odnovo()
    MojaLokacija_DodeliOdObj()
    ' Focus goes to the organisation field only if it is both visible and enabled; otherwise it
    ' goes to the name field.
    If txtOrgEd.Visible And txtOrgEd.Enabled Then
      ActiveControl = txtOrgEd
    Else
      ActiveControl = txtLokacIme
    End If

  End Sub
  Private WithEvents MojaLokacija As BazaWhmLokacija
  Private Sub MojaLokacija_DodeliOdObj() Handles MojaLokacija.DodeliOdObj
    txtOrgEd.Text = MojaLokacija.Sifra_OE
    txtLokacID.Text = MojaLokacija.Lokac_ID
    txtSolsalixID.Text = MojaLokacija.Solsalix_Id
    ' Only a record loaded from the database updates the kept value here. The Validated handlers
    ' use the looser test of any state other than Nedefiniran.
    If MojaLokacija.SostObj = SostDataObj.DefiniranOdBaza Then sSolsalixId = MojaLokacija.Solsalix_Id
    ' The name is trimmed for display but stored untrimmed by txtLokacIme_Validated.
    txtLokacIme.Text = MojaLokacija.Lokac_Ime.Trim
    txtLokacOpis.Text = MojaLokacija.Lokac_Opis
    txtAktiven.Text = MojaLokacija.Lokac_Akt

    txtlokacX.Text = MojaLokacija.Lokac_X
    txtlokacY.Text = MojaLokacija.Lokac_Y
    txtlokacZ.Text = MojaLokacija.Lokac_Z
    txtlokacW.Text = MojaLokacija.Lokac_W

    txtLokacBarkod.Text = MojaLokacija.Lokac_Barkod
    If MojaLokacija.SostObj = SostDataObj.DefiniranOdBaza Then sBarKod = MojaLokacija.Lokac_Barkod
    txtlokac_DaliPovekeArt.Text = MojaLokacija.Lokac_DaliPovekeArt
    txtLokac_DaliPovekeLot.Text = MojaLokacija.Lokac_DaliPovekeLot
    txtLokac_Pick.Text = MojaLokacija.Lokac_Pick

    ' This holds only on the fill that follows the preset key values from the first constructor.
    If sOrgEd <> "" AndAlso sID <> "" Then
      MojaLokacija.PostaviCepnatKogaVekeMoras(True)
      sOrgEd = ""
      sID = ""
    End If
  End Sub

  Protected Overrides Function DrugoProveriAkc() As Boolean
    ' Both sides are trimmed and uppercased before comparing, so an ID of "a01 " with barcode
    ' "A01" passes, while "A01" with "A02" shows the message and blocks acceptance.
    If DozvRazlIdBar <> "D" Then
      If MojaLokacija.Lokac_ID.ToUpper.Trim <> MojaLokacija.Lokac_Barkod.ToUpper.Trim Then
        MsgBox("Lokaciskiot BarKod mora da e identicen so ID-to na lokacijata")
        Return False
      End If
    End If
    Return True
  End Function

  ''' <summary>
  ''' These overrides give fixed answers to the base form; only the first one returns False.
  ''' </summary>
  Protected Overrides Function MozeKopceNavig() As Boolean
    Return False
  End Function
  Protected Overrides Function MozeKopcePregled() As Boolean
    Return True
  End Function
  Protected Overrides Function MozePreviewNavig() As Boolean
    Return True
  End Function
  Private Sub txtSolsalixID_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSolsalixID.Validated
    ' The text is read back from the object so the field shows whatever form the object kept. It
    ' is also kept for the SolsalixId property, but not the empty field of a screen reset after a
    ' save (Mono validates every field on closing).
    MojaLokacija.Solsalix_Id = txtSolsalixID.Text
    txtSolsalixID.Text = MojaLokacija.Solsalix_Id
    If MojaLokacija.SostObj <> SostDataObj.Nedefiniran Then sSolsalixId = MojaLokacija.Solsalix_Id
  End Sub

  Private Sub txtLokacID_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLokacID.Validated
    ' Not on closing: loading the record again would drop what was typed (Mono).
    If bVoZatvoranje Then Exit Sub
    MojaLokacija.Lokac_ID = txtLokacID.Text
    txtLokacID.Text = MojaLokacija.Lokac_ID
  End Sub

  Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
    ' Skipped on closing, like the ID field.
    If bVoZatvoranje Then Exit Sub
    MojaLokacija.Sifra_OE = txtOrgEd.Text
  End Sub

  Private Sub txtLokacBarKod_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLokacBarkod.Validated
    ' The value is read back from the object and kept for the BarKod property, but not the empty
    ' field of a screen reset after a save (Mono validates every field on closing).
    MojaLokacija.Lokac_Barkod = txtLokacBarkod.Text
    txtLokacBarkod.Text = MojaLokacija.Lokac_Barkod
    If MojaLokacija.SostObj <> SostDataObj.Nedefiniran Then sBarKod = MojaLokacija.Lokac_Barkod
  End Sub
  Private Sub txtLokacIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLokacIme.Validated
    MojaLokacija.Lokac_Ime = txtLokacIme.Text
  End Sub
  Private Sub txtLokacOpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLokacOpis.Validated
    MojaLokacija.Lokac_Opis = txtLokacOpis.Text.Trim
  End Sub
  Private Sub txtAktiven_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAktiven.Validated
    MojaLokacija.Lokac_Akt = txtAktiven.Text.Trim
  End Sub
  Private Sub txtLokacX_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtlokacX.Validated
    ' The text is normalised first, so the field and the object hold the same padded value.
    txtlokacX.Text = SrediKoordinati(txtlokacX.Text.Trim, TekParam.WHM_X_Dolz)
    MojaLokacija.Lokac_X = txtlokacX.Text
  End Sub
  Private Sub txtLokacY_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtlokacY.Validated
    txtlokacY.Text = SrediKoordinati(txtlokacY.Text.Trim, TekParam.WHM_Y_Dolz)
    MojaLokacija.Lokac_Y = txtlokacY.Text
  End Sub
  Private Sub txtLokacZ_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtlokacZ.Validated
    txtlokacZ.Text = SrediKoordinati(txtlokacZ.Text.Trim, TekParam.WHM_Z_Dolz)
    MojaLokacija.Lokac_Z = txtlokacZ.Text
  End Sub
  Private Sub txtLokacW_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtlokacW.Validated
    txtlokacW.Text = SrediKoordinati(txtlokacW.Text.Trim, TekParam.WHM_W_Dolz)
    MojaLokacija.Lokac_W = txtlokacW.Text
  End Sub

  Private Sub txtLokac_DaliPovekeArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtlokac_DaliPovekeArt.Validated
    MojaLokacija.Lokac_DaliPovekeArt = txtlokac_DaliPovekeArt.Text.Trim
  End Sub
  Private Sub txtLokac_Pick_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLokac_Pick.Validated
    MojaLokacija.Lokac_Pick = txtLokac_Pick.Text
  End Sub

  Private Sub txtLokac_DaliPovekeLot_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLokac_DaliPovekeLot.Validated
    MojaLokacija.Lokac_DaliPovekeLot = txtLokac_DaliPovekeLot.Text.Trim
  End Sub

  Private Sub TxtLokacId_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtLokacID.KeyDown
    If e.KeyCode = Keys.F12 Then
      ' F12 opens frmMatic for the current organisation as a modal dialog, and its Sifra is read
      ' before the dialog is disposed.
      Dim frm As New frmMatic("WHMLOKACIJA", txtOrgEd.Text, "S")
      frm.ShowDialog()
      Dim sEnt As String = frm.Sifra
      frm.Dispose()
      If sEnt <> "" Then
        txtLokacID.Text = sEnt.Trim
        ' Sends Enter so the chosen value leaves the field the same way typed input would. An
        ' empty Sifra leaves the field unchanged.
        System.Windows.Forms.SendKeys.Send("" & vbCr)
      End If
    End If
  End Sub

  Private Sub TxtSolsalixId_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtSolsalixID.KeyDown
    If e.KeyCode = Keys.F12 Then
      ' Same lookup as the ID field, but frmMatic is opened with "WHMSEKCIJA".
      Dim frm As New frmMatic("WHMSEKCIJA", txtOrgEd.Text, "S")
      frm.ShowDialog()
      Dim sEnt As String = frm.Sifra
      frm.Dispose()
      If sEnt <> "" Then
        txtSolsalixID.Text = sEnt.Trim
        System.Windows.Forms.SendKeys.Send("" & vbCr)
      End If
    End If
  End Sub
  ''' <summary>
  ''' The input is trimmed and uppercased. If every character is a digit, it is left-padded with
  ''' zeros to iDolz; otherwise the uppercased text is returned as is. For example, "7" with 3 gives
  ''' "007", "a7" gives "A7", and "" gives "" because the loop never runs.
  ''' </summary>
  Public Function SrediKoordinati(ByVal sBaraj As String, ByVal iDolz As Integer) As String
    Dim Pom As Char
    Dim Ciste As String = ""
    Dim PomI As Integer
    Dim isCiste As Boolean = False
    sBaraj = sBaraj.Trim.ToUpper

    For PomI = 0 To sBaraj.Length - 1
      Pom = sBaraj.Chars(PomI)
      ' The scan stops at the first non-digit and clears isCiste, so "7A" is returned as "7A"
      ' rather than padded.
      If Pom >= "0" And Pom <= "9" Then
        Ciste += Pom
        isCiste = True
      Else
        isCiste = False
        Exit For
      End If
    Next
    If isCiste Then
      ' PadLeft never truncates, so "12345" with a length of 3 stays "12345".
      sBaraj = Ciste.PadLeft(iDolz, "0")
    Else
      sBaraj = sBaraj.ToUpper
    End If
    Return sBaraj
  End Function
  Public ReadOnly Property BarKod() As String
    Get
      Return sBarKod
    End Get
  End Property
  Public ReadOnly Property SolsalixId() As String
    Get
      Return sSolsalixId
    End Get
  End Property
End Class
