''' <summary>
''' Builds and runs a parameter form for a compensation analysis report, with two panels: due dates,
''' partner code range and buyer/supplier account lists on the left, and buyer document dates,
''' balance option, level, org unit, cities, regions and sort order on the right. NacrtajEkran lays
''' out the fields, and DrugoLoad then sizes and fills the lists and sets the defaults. IzvrsiPrikaz
''' reads every field, turns the checkboxes and the sort list into arguments, and passes them to
''' IzvFin.AnalZaKompenz. The buyer date pickers and the chDatDokKup checkbox share state: changing
''' either date clears the checkbox.
''' </summary>
Public Class PodgZaKompenz
  Private GreskaProv As New System.Windows.Forms.ErrorProvider

  Public Sub New(ByVal AktMoznost As String)
    MyBase.New("", AktMoznost)
    '
    ' Required for Windows Form Designer support
    '
    InitializeComponent()
  End Sub


  'Vrakja stringovna vrednost na imeInterno
  Protected Overloads Overrides Function ImeInterno() As String
    ' The result depends on the logged-in user's name, so the internal name differs between users
    ' with different names.
    Return modPrv.ImeNaUserot & "AnalKomp"
  End Function


  'Vrakja string vo koj go dava imeto na izvestajot (prv del)
  Protected Overloads Overrides Function ImeIzvestaj() As String
    Return ""
  End Function

  Protected Overloads Overrides Sub NacrtajEkran()
    GreskaProv.ContainerControl = Me
    OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
    SetirajParamForma(TekProm.TipoviMaski.Sredna)
    NovContainer(pnlLev)
    NovBezGroup()
    NadoluTekMe(0.05) 'malku ponagore od vo sredina

    DodPoleMe("p-dat_dosp_kup", 8, lblDatDokOd, txtDatDokOd)


    DodPoleMe("p-dat_dosp_dob", 8, lblDatDokDo, txtDatDokDo)
    DodPoleOpisMe("p-kom_od", 6, lblSifra, txtSifraOd, lblImeKomOd, 15)
    DodPoleOpisMe("p-kom_do", 6, lblSifraDo, txtSifraDo, lblImeKomDo, 15)
    DodPoleMe("p-konto_kup", 12, lblKonta, lstKonta)
    ' This extra step down after a list field keeps room for the list, whose height is set later
    ' in DrugoLoad; keep the two in step if either changes.
    NadoluTekMe(2.5)
    DodPoleMe("p-konto_dob", 12, lblKontaDob, lstKontaDob)

    ZavrsiNovBezGroup()
    NovContainer(pnlDesen)
    NovBezGroup()
    NadoluTekMe(0.01)

    DodPoleMe("m-datdok", 8, lblDatDokKupOd, txtDatDokKupOd)
    DodPoleMeDesnoTxt(1, 8, lblDatDokKupOd, txtDatDokKupDo)
    DodPoleMe("prazen", 10, lblCh, chDatDokKup)  'za check za aktuelna sostojba
    DodPoleMe("prazen", 15, lblSoSaldoKupDob, chSoSaldoKupDob)
    DodPoleOpisMe("m-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
    DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
    DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 12, lblGradovi, lstGradovi) 'listata za p-grad
    NadoluTekMe(2.3)
    DodPoleMe("m-region", 12, lblReg, lstReg) 'za da stane vo container-ot
    NadoluTekMe(2.3)
    DodPoleMe("p-podr", 11, lblPodr, lstPodr)
    ZavrsiNovBezGroup()

    DefContainer()

  End Sub 'NacrtajEkran

  Protected Overloads Overrides Sub DrugoLoad()
    Me.ActiveControl = txtDatDokOd
    With lstGradovi
      .Height = 80
      .Width = 200
      .PopolniLista("Grad")

    End With
    With lstReg
      .Height = 80
      .Width = 200
      .PopolniLista("Gregion")

    End With
    With lstKonta
      ' Both account lists come from the same procedure; only the DaliKupuv value differs, "K"
      ' here and "D" for lstKontaDob.
      .PopolLstOdProcedura("sp_ListBoxKta", "DaliKupuv", "K")
      .Height = 110
      .Width = 200
    End With
    With lstKontaDob
      .PopolLstOdProcedura("sp_ListBoxKta", "DaliKupuv", "D")
      .Height = 110
      .Width = 200
    End With
    With lstPodr
      .Height += 5
    End With
    ' Setting this value can raise txtDatDokKupOd_ValueChanged, which clears chDatDokKup, so the
    ' checkbox is checked only after this line.
    txtDatDokKupOd.Value = DatVre.PrvDatumGod(Now)
    chDatDokKup.Text = modPrv.resTek.GetStrRob("p-check")
    chDatDokKup.Checked = True
    With lblDatDokKupOd
      .Text += vbCrLf & "(" & LCase(modPrv.resTek.GetStrRob("m-kupuvac")) & ")"
      .Height += 10
    End With
    chSoSaldoKupDob.Text = LCase(modPrv.resTek.GetStrRob("saldo-i-kup-i-dob"))
    chSoSaldoKupDob.Checked = True
    IminjataPostavi()
    PopolniListi()
  End Sub
  Private Sub IminjataPostavi()
    txtOrgEd.Name = "tOrgEd"
    txtSifraOd.Name = "tSifraOd"
    txtSifraDo.Name = "tSifraDo"
    txtNivo.Name = "tNivo"
    lstPodr.Name = "olbPodr"
  End Sub
  Private Sub PopolniListi()
    ' The order of these four items fixes the SelectedIndex values that IzvrsiPrikaz maps to a
    ' Podreduvanje value, so reordering them changes the sort.
    Dim stavki As New ArrayList()
    lstPodr.Font = New Font(TekProm.fontTekNum, 9)
    With stavki
      .Add(New ArrListBox(modPrv.resTek.GetStrRob("Sifra"), ""))
      .Add(New ArrListBox(modPrv.resTek.GetStrRob("Ime"), ""))
      .Add(New ArrListBox(modPrv.resTek.GetStrRob("p-grad"), ""))
      .Add(New ArrListBox(modPrv.resTek.GetStrRob("m-region"), ""))
    End With
    With lstPodr
      .DataSource = stavki
      .DisplayMember = "getIme"
      .ValueMember = "getKod"
    End With
  End Sub
  Protected Overloads Overrides Function TocnaVisina() As Integer
    Return Me.ZgolemenaVisina(2.6)
  End Function
  Protected Overloads Overrides Sub NaknPoPotv()
    Me.ActiveControl = txtDatDokOd
  End Sub
  'Vo ovaa funkcija mora da se kodira sekoj izve?taj koj se povikuva od ovaa klasa
  'i soodvetniot slu?aj ?to treba da se napravi
  Protected Overrides Sub IzvrsiPrikaz()
    ' sDatKupOd and sDatKupDo stay Nothing while chDatDokKup is checked, and they reach
    ' AnalZaKompenz that way.
    Dim sDo, sOd, sDatKupOd, sDatKupDo As String
    Dim sGrad As String = lstGradovi.DajCekiraniPoNovo()
    Dim sReg As String = lstReg.DajCekiraniPoNovo()
    Dim sKont As String = lstKonta.DajCekiraniPoNovo()
    Dim sKontDob As String = lstKontaDob.DajCekiraniPoNovo()
    Dim nazKol As Podreduvanje = Podreduvanje.PoSifra
    Dim SampoDati As DaNe = DaNe.Da

    sOd = Convert.ToString(txtDatDokOd.Value)
    sDo = Convert.ToString(txtDatDokDo.Value)


    ' A checked box means the buyer document date range is not passed; the range is sent only when
    ' the box is unchecked.
    If Not chDatDokKup.Checked Then
      sDatKupOd = Convert.ToString(txtDatDokKupOd.Value)
      sDatKupDo = Convert.ToString(txtDatDokKupDo.Value)
    End If
    ' SampoDati starts as Da and turns to Ne only when the balance checkbox is cleared.
    If Not chSoSaldoKupDob.Checked Then
      SampoDati = DaNe.Ne
    End If


    ' Index 0 (Sifra) and no selection (-1) keep the PoSifra default. For example, index 3, the
    ' region item, gives PoLokacija rather than a region value.
    If lstPodr.SelectedIndex = 1 Then
      nazKol = Podreduvanje.PoIme
    ElseIf lstPodr.SelectedIndex = 2 Then
      nazKol = Podreduvanje.PoGrad
    ElseIf lstPodr.SelectedIndex = 3 Then
      nazKol = Podreduvanje.PoLokacija
    End If

    IzvFin.AnalZaKompenz(KadeIzv, txtOrgEd.Text, sOd, sDo, txtSifraOd.Text, txtSifraDo.Text, txtNivo.Text, sGrad, sReg, sKont, sKontDob, nazKol, sDatKupOd, sDatKupDo, SampoDati)



  End Sub 'IzvrsiPrikaz

  ''' <summary>
  ''' Any edit to the buyer date range unchecks the box, so the typed range is used without a
  ''' separate click.
  ''' </summary>
  Private Sub txtDatDokKupOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDokKupOd.ValueChanged
    chDatDokKup.Checked = False
  End Sub

  Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDokKupDo.ValueChanged
    chDatDokKup.Checked = False
  End Sub

  'Vraka niza so zborovi koi da se prikaat vo meni levo vo prozorecot za ova editiranje V

  Protected Overrides Function DefMeniLevo() As String()
    Dim arrNiza() As String = {"", "a-kartdob", "a-kartkup", "a-pregkomint", "a-analfindok"}

    Return arrNiza
  End Function 'DefMeniLevo

End Class
