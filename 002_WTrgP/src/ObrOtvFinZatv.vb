' A screen for clearing the closing (settlement) entries of one financial document. The user
' enters the organisational unit, document type and document number. Each time one of those fields
' is validated, Dodeli looks the document up through BazaFinDok and fills the partner, date, due
' date, amount and closed-amount labels, plus the lstStavki grid of closing items. Running the
' process calls BrisiSamoZatv on that document and then OdPocetok, which clears the same labels
' and grid that Dodeli fills.
Imports System.Data.SqlClient

Partial Public Class ObrOtvFinZatv
  Inherits ObrOpst

  ''' <summary>
  ''' These grid editors back the lstStavki columns. Each is created in the constructor and bound to
  ''' a column by DodajKolona in NacrtajEkran.
  ''' </summary>
  Private Shadows WithEvents BrDok As OpstTextBox
  Private Shadows WithEvents DatDok As OpstTextBox
  Private WithEvents lstStavki As NasLstEd
  Private WithEvents IznDok As OpstTextBox
  Private WithEvents IznZaZatv As NumTextBox
  Private WithEvents IznNeZatv As OpstTextBox
  Private WithEvents CtrlOk As OpstTextBox
  Private GreskaProv As New ErrorProvider
#Region "Deklaracii"
  Dim grboxOsn As New GroupBox
  Dim lblOrgEd, lblImeOrgEd As New Label
  Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
  Dim lblSifDok, lblImeDok As New Label
  Private WithEvents txtSifDok As New TugaSifra("TipDok", 3, lblImeDok, GreskaProv, True)
  Dim lblBrDok As New Label
  Private WithEvents txtBrDok As New NumTextBox(True)
  Dim lblKomint, lblSifkom, lblImeKom As New Label
  Dim lblDatDok, lblDDatDok As New Label
  Dim lblDatDosp, lblDDatDosp As New Label
  Dim lblIznDok, lblIznos As New Label
  Dim lblZatv, lblZatvIzn As New Label
  Dim DatDosp As OpstTextBox
#End Region

  ''' <summary>
  ''' The column editors are instantiated here because NacrtajEkran passes these exact instances to
  ''' DodajKolona and adds them to Me.Controls.
  ''' </summary>
  Public Sub New(ByVal AktMoznost As String)
    MyBase.New("", AktMoznost)
    CtrlOk = New OpstTextBox
    BrDok = New OpstTextBox
    DatDok = New OpstTextBox
    IznDok = New OpstTextBox
    IznNeZatv = New OpstTextBox
    IznZaZatv = New NumTextBox(HorizontalAlignment.Right)
    DatDosp = New OpstTextBox
    InitializeComponent()
  End Sub

#Region "Overrides"

  Protected Overrides Function ImeObrabotka() As String
    Return ""
  End Function
  Protected Overrides Function ImaDodOpc() As Boolean
    Return False
  End Function
  Protected Overrides Sub NacrtajEkran()
    Dim MojFontNum As New Font(TekProm.fontTekNum, 10)
    Dim MojFont As New Font(TekProm.fontTek, 10)
    GreskaProv.ContainerControl = Me
    OpstiPodatociForma("meni-otvkniz", TocnaVisina, TekProm.fontTekNum, 9, 880)
    SetirajParamForma(TekProm.TipoviMaski.Gusta)
    NovContainer(pnlLev)
    NovGroup(grboxOsn)
    DodPoleOpis("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
    DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 20)
    DodPole("m-brdok", 8, lblBrDok, txtBrDok)
    ZavrsiGroup(624)
    DodPoleOpisMe("m-komint", 6, lblKomint, lblSifkom, lblImeKom, 20)
    DodPoleMe("m-datdok", 10, lblDatDok, lblDDatDok)
    DodPoleMe("m-datdosp", 10, lblDatDosp, lblDDatDosp)
    DodPoleMe("m-iznos", 10, lblIznDok, lblIznos)
    DodPoleMeDesno("zatvoren", 10, lblZatv, lblZatvIzn)
    ' The grid is placed 30 pixels below lblZatvIzn, so it has to be built after DodPoleMeDesno
    ' has positioned that label.
    lstStavki = New NasLstEd(resTek.GetStrRob("m-stavzazatv"), 5, lblZatvIzn.Top + 30, 640, 114, Nothing, False, MojFontNum, MojFont)
    With lstStavki
      .PocniCrtanje()
      ' The columns are declared in the same order as the seven values that DodeliStavki puts in
      ' each row: marker, document, date, due date, amount, unclosed amount, amount to close.
      .DodajKolona("ok", "", CtrlOk, 20, False, Nothing)
      .DodajKolona("brdok", resTek.GetStrRob("m-brdok"), BrDok, 130, True, Nothing)
      .DodajKolona("datum", resTek.GetStrRob("datum"), DatDok, 70, True, Nothing)
      .DodajKolona("dosp", resTek.GetStrRob("m-datdosp"), DatDosp, 70, True, Nothing)
      .DodajKolona("izndok", resTek.GetStrRob("m-iznos"), IznDok, 90, True, Nothing)
      .DodajKolona("nezatv", resTek.GetStrRob("m-nezatvizn"), IznNeZatv, 100, True, Nothing)
      .DodajKolona("iznzazatv", resTek.GetStrRob("m-iznzazatv"), IznZaZatv, 100, False, Nothing)
      .DodajRedica()
      .ZavrsiCrtanje()
      .Pocni()
    End With
    ' The ok column only ever receives the one-character "+" marker from DodeliStavki.
    CtrlOk.MaxLength = 1
    Me.Controls.AddRange(New Control() {lstStavki, CtrlOk, BrDok, DatDok, IznDok, IznNeZatv, IznZaZatv})
    NovContainer(pnlDesen)
    DefContainer()
  End Sub
  Protected Overrides Sub DrugoLoad()
    ' The form width follows the group box that ZavrsiGroup(624) sized, plus a margin.
    Me.Width = grboxOsn.Width + 80
    With TekstPoraki
      .Font = New Font(TekProm.fontTekNum, 9)
      .Height -= 100
      .Top += 20
    End With
    TekstPoraki.Name = "tekstporaki"
    Me.ActiveControl = txtOrgEd
  End Sub

  Protected Overrides Function TocnaVisina() As Integer
    Return 540
  End Function

  Protected Overrides Sub IzvrsiObrabotka()
    ' All three key fields must be filled, otherwise only a prompt is shown. Focus returns to
    ' txtOrgEd on every path.
    If txtOrgEd.Text = "" OrElse txtSifDok.Text = "" OrElse txtBrDok.Text = "" Then
      TekstPoraki.Text = resTek.GetStrRob("vnesidok")
    ElseIf ProveriDok() Then
      ' BrisiZatv reports no result, so OdPocetok clears the screen even when the document was not
      ' found or the deletion threw.
      BrisiZatv()
      OdPocetok()
    End If
    Me.ActiveControl = txtOrgEd
  End Sub
  Private Sub BrisiZatv()
    Dim MojBDokFin As New BazaFinDok
    Dim PomBool, PrebShema As Boolean
    Dim PomCmd As SqlCommand
    PrebShema = False
    PomBool = False
    PomCmd = New SqlCommand
    Try
      With MojBDokFin
        .Odnovo()
        .Sifra_OE = txtOrgEd.Text
        .Sifra_Dok = txtSifDok.Text
        .Broj_dok = txtBrDok.Text
        ' Only a document that the three keys resolved to a stored record is processed. Any other
        ' state stops with a not-found message before BrisiSamoZatv runs.
        If .SostObj <> SostDataObj.DefiniranOdBaza Then
          TekstPoraki.Text = resTek.GetStrRob("nema-takov-dok")
          Exit Sub
        End If
        .BrisiSamoZatv()
      End With
      TekstPoraki.Text = resTek.GetStrRob("uspesno")
    Catch Exc As Exception
      TekstPoraki.Text = resTek.GetStrRob("neuspesno")
      TekstPoraki.BackColor = Color.Red
      TekstPoraki.ForeColor = Color.Black
      MessageBox.Show(Exc.Message)
    End Try
  End Sub

  ''' <summary>
  ''' This always clears the message and returns True, so IzvrsiObrabotka relies only on the
  ''' empty-field check.
  ''' </summary>
  Private Function ProveriDok() As Boolean
    TekstPoraki.Text = ""
    Return True
  End Function

#End Region
  Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
    txtOrgEd.Text = Trim(txtOrgEd.Text)
    TekstPoraki.BackColor = SystemColors.ControlLightLight
    ' Every key field's Validated handler trims its text and calls Dodeli, so the display
    ' refreshes whenever any key changes.
    Dodeli()
  End Sub
  Private Sub Dodeli()
    Dim MojaBDok As New BazaFinDok
    Dim MojaBKom As New BazaKomint
    Dim Greski As Greski
    ' Lookup happens only once all three keys are non-empty. Until then, the labels keep whatever
    ' they last showed.
    If txtOrgEd.Text <> "" And txtSifDok.Text <> "" And txtBrDok.Text <> "" Then
      With MojaBDok
        .Sifra_OE = txtOrgEd.Text
        .Sifra_Dok = txtSifDok.Text
        .Broj_dok = txtBrDok.Text
        If .SostObj = SostDataObj.DefiniranOdBaza Then
          lblSifkom.Text = .Sifra_Kup
          lblImeKom.Text = ""
          ' The partner name stays blank if Podigni cannot load the partner code.
          If MojaBKom.Podigni(lblSifkom.Text, PodigniOpcii.Postoecki, Greski) Then lblImeKom.Text = MojaBKom.ImeKup
          lblDDatDok.Text = Format(.Datum_Dok, "dd/MM/yyyy")
          ' The due date is Datum_Dok plus Rok days, so a Rok of 30 shows a date 30 days after the
          ' document date.
          lblDDatDosp.Text = Format(DateAdd(DateInterval.Day, .Rok, .Datum_Dok), "dd/MM/yyyy")
          ' The amount is Dolzi + Pobaruva. With this pattern, 1234.5 displays as "1,234.50" and
          ' 0.5 as ".50", because "#" prints no leading zero.
          lblIznos.Text = Format(.Dolzi + .Pobaruva, "##,###,###,###.00")
          lblZatvIzn.Text = Format(.PlatDolzi + .PlatPobar, "##,###,###,###.00")
          DodeliStavki(MojaBDok)
        Else
          lblSifkom.Text = ""
          lblImeKom.Text = ""
          lblDDatDok.Text = ""
          lblDDatDosp.Text = ""
          lblIznos.Text = ""
          lblZatvIzn.Text = ""
          lstStavki.BrisiLista()
        End If
      End With
    End If
  End Sub
  Private Sub OdPocetok()
    txtOrgEd.Text = ""
    txtSifDok.Text = ""
    txtBrDok.Text = ""
    lblSifkom.Text = ""
    lblImeKom.Text = ""
    lblDDatDok.Text = ""
    lblDDatDosp.Text = ""
    lblIznos.Text = ""
    lblZatvIzn.Text = ""
    lstStavki.BrisiLista()
    CtrlOk.Text = ""
    BrDok.Text = ""
    DatDok.Text = ""
    IznDok.Text = ""
    IznNeZatv.Text = ""
    IznZaZatv.Text = ""
  End Sub

  ''' <summary>
  ''' The items are copied into a local array first. A Nothing array gives PomBr = -1, so the loop
  ''' body never runs and only the blank row is added.
  ''' </summary>
  Private Sub DodeliStavki(ByVal MojFinDok As BazaFinDok)
    Dim x, PomBr As Integer
    Dim PomStav As FinZatv()
    With MojFinDok
      If MojFinDok.StavkiZatv Is Nothing Then
        PomStav = Nothing
        PomBr = -1
      Else
        PomBr = UBound(.StavkiZatv)
        ReDim PomStav(PomBr)
        Array.Copy(.StavkiZatv, PomStav, PomBr + 1)
      End If
    End With
    lstStavki.PocniCrtanje()
    lstStavki.BrisiLista()
    For x = 0 To PomBr
      Dim Prefix, PomStr As String
      Dim y As Integer
      ' Only items with a non-empty Sifra_OE and a non-zero IznZaZatv get a row. For example, an
      ' item with IznZaZatv 0 is skipped even if it has an unclosed amount.
      If PomStav(x).Sifra_OE <> "" Then
        If PomStav(x).IznZaZatv <> 0 Then
          Prefix = "+"
          y = x
          ' The document column shows EkstBrDok followed by the formatted unit/type/number in
          ' parentheses, trimmed when the external number is empty.
          PomStr = PomStav(y).EkstBrDok & "   " & "(" & UnvFormat.OeDokBroj(PomStav(y).Sifra_OE, (PomStav(y).Sifra_Dok), PomStav(y).Broj_Dok.ToString) & ")"
          Dim arrParams() As String = {Prefix, PomStr.Trim, Format(PomStav(x).Datum, "dd/MM/yy").ToString, Format(DateAdd(DateInterval.Day, PomStav(x).Rok, PomStav(x).Datum), "dd/MM/yy").ToString, PomStav(x).IznDok.ToString, PomStav(x).NezatvIzn.ToString, PomStav(x).IznZaZatv.ToString}
          lstStavki.DodajRedica(arrParams)
        End If
      End If
    Next
    ' A trailing empty row is always appended after the item rows, matching the single DodajRedica
    ' call used when the grid was first drawn.
    lstStavki.DodajRedica()
    lstStavki.ZavrsiCrtanjeBezFokus()
    lstStavki.PocniBezFokus()
  End Sub
  Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
    txtSifDok.Text = txtSifDok.Text.Trim
    Dodeli()

  End Sub

  Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
    ' Trimming before Dodeli keeps stray spaces out of the document lookup key.
    txtBrDok.Text = txtBrDok.Text.Trim
    Dodeli()
  End Sub
End Class
