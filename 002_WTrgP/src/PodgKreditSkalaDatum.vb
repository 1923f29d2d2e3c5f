' Builds the parameter form for a report on credits grouped into day scales up to a given date,
' then passes the user's choices to IzvEdnost.PreglKreditSkalaDatum. NacrtajEkran lays out the
' date, user, unit and credit-number fields, a scale checklist with four radio options, and status
' and reminder-type lists; DrugoLoad then fills and sizes those lists. The scale can come from
' checked list items, one of the radio options, or a day count typed into txtNadPodX. Typing a
' count clears the list and the radios, checking a list item clears the radios, and checking a
' radio clears the list. IzvrsiPrikaz fixes the scale through KojaSkala before making the report
' call.
Partial Public Class PodgKreditSkalaDatum : Inherits PodgOpst
  ''' <summary>
  ''' sKojaSkala holds the chosen scale as text that always ends in a comma; MaxSkala is the last
  ''' value in that text, with commas and spaces removed.
  ''' </summary>
  Private sKojaSkala, MaxSkala As String
  Public Sub New(ByVal AktMoznost As String)
    MyBase.New("", AktMoznost, True)
    InitializeComponent()
  End Sub
  Protected Overrides Function ImeInterno() As String
    ' The internal name is the user's name followed by "PreglRes".
    Return ImeNaUserot & "PreglRes"
  End Function
  Protected Overrides Sub NacrtajEkran() ' Vo slucaj na moznost da korisnicki option vo KreirajPostavi
    GreskaProv.ContainerControl = Me
    OpstiPodatociForma("", 550, fontTekNum, 9, 880)
    SetirajParamForma(TipoviMaski.Gusta)
    '--------- lev panel   /obicen a moze deliovi
    NovContainer(pnlLev) : NovBezGroup()
    NadoluTekMe(0.3)
    DodPoleMe("m-datkredit-do", 8, lblDatumOd, txtDatum_Kredit_Do)
    DodPoleMe("datum", 8, lblDatumDo, txtDatum_Presm)
    DodPoleOpisMe("m-sifkor", 8, lblSifra_kor, txtSifra_Kor, lblImeKor, 20)
    DodPoleOpisMe("p-OE", 3, lblSifOE, txtSifOE, lblImeOE, 30)
    DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
    DodPoleMe("p-br_kr_od", 8, lblBrKredit, txtBrKreditOd)
    DodPoleMe("p-br_kr_do", 8, lblBrkreditDo, txtBrKreditDo)
    ZavrsiNovBezGroup()

    '--------------------------------------------------------------------------------------------
    ' Primer za kreirani pod container a vo borovi se kreirani podgroupi
    NovContainer(pnlDesen) : NovGroup(grboxDesenII, pnlDesen, "prazen")
    DodPole("p-vrem_skala", 10, lblSkala, lstSkala)
    NadoluTekMe(2.3)
    ZavrsiGroup(300) 'kako vtor parametar mozam da go osnovam sirokjto/visokjto na GroupBoxot

    ' kopce za podmeni: (za skala)
    NovGroupRadio(grboxDesen, pnlDesen, "prazen")
    DodPoleRadio("p-perI", optI)
    DodPoleRadio("p-perII", optII)
    DodPoleRadio("p-perIII", optIII)
    DodPoleRadio("p-perIV", optIV)
    ZavrsiGroupRadio(300)

    'levata strana za vo botom na glavnoto kucne

    NovBezGroup()
    DodPoleMe("m-nacpresm", 5, lblNacin_Presm, txtNacin_presm)
    DodPoleMe("status", 10, lblLstStatus, lstStatus)
    NadoluTekMe(4)
    DodPoleMe("p-zatv", 10, lblLstStatusZatv, lstStatusZatv)
    NadoluTekMe(3)
    DodPoleMe("m-tipopomena", 10, lblTipOpom, lstTipOpom)
    ZavrsiNovBezGroup()

    DefContainer()
  End Sub
  Protected Overrides Sub DrugoLoad()
    ' Focus starts on the credit end date, the same field that NaknPoPotv returns focus to after
    ' confirmation.
    ActiveControl = txtDatum_Kredit_Do

    btnEkran.Checked = True

    PopolniListi()

    lstSkala.Height = 90

    ' Each of the four radio options is widened by 80 pixels.
    optI.Width = optI.Width + 80 : optII.Width = optII.Width + 80
    optIII.Width = optIII.Width + 80 : optIV.Width = optIV.Width + 80
    ' The caption of lblDatumDo gets the resource text "p-dat_presm" appended after a space.
    lblDatumDo.Text = lblDatumDo.Text & " " & resTek.GetStrRob("p-dat_presm")
    lstStatus.Height = 120 : lstStatus.Width = 200
    lstStatusZatv.Height = 100 : lstStatusZatv.Width = 200
    ' Both status lists are filled from "KreditStatus" and differ only in the second argument, "1"
    ' or "2".
    lstStatus.PopolniLista("KreditStatus", "1")
    lstStatusZatv.PopolniLista("KreditStatus", "2")
    lstTipOpom.Height = 100 : lstTipOpom.Width = 200
    lstTipOpom.PopolniLista("KreditTipOpomena")
  End Sub
  Private Sub IminjataPostavi()
  End Sub
  Protected Overrides Function TocnaVisina() As Integer
    Return 625
  End Function


  Private Sub PopolniListi()
    ' Each entry pairs display text with a day count as its code. The 70, 80, 150, 210 and 240
    ' entries use the number itself as display text, and the other entries take it from resources.
    Dim ar As New ArrayList
    lstSkala.Font = New Font(fontTekNum, 9)
    With ar
      .Add(New ArrListBox(resTek.GetStrRob("p-10"), "10"))
      .Add(New ArrListBox(resTek.GetStrRob("p-20"), "20"))
      .Add(New ArrListBox(resTek.GetStrRob("p-30"), "30"))
      .Add(New ArrListBox(resTek.GetStrRob("p-45"), "45"))
      .Add(New ArrListBox(resTek.GetStrRob("p-60"), "60"))
      .Add(New ArrListBox("70", "70"))
      .Add(New ArrListBox("80", "80"))
      .Add(New ArrListBox(resTek.GetStrRob("p-90"), "90"))
      .Add(New ArrListBox(resTek.GetStrRob("p-120"), "120"))
      .Add(New ArrListBox("150", "150"))
      .Add(New ArrListBox(resTek.GetStrRob("p-180"), "180"))
      .Add(New ArrListBox("210", "210"))
      .Add(New ArrListBox("240", "240"))
      .Add(New ArrListBox(resTek.GetStrRob("p-270"), "270"))
      .Add(New ArrListBox(resTek.GetStrRob("p-365"), "365"))
      .Add(New ArrListBox(resTek.GetStrRob("p-720"), "720"))
    End With
    With lstSkala
      ' Items show getIme and yield getKod as their value, so the checked values are day counts
      ' such as "30".
      .DataSource = ar
      .DisplayMember = "getIme"
      .ValueMember = "getKod"
      .DodeliEksternoArr(ar)
    End With
  End Sub
  Protected Overrides Sub NaknPoPotv()
    Me.ActiveControl = txtDatum_Kredit_Do
  End Sub
  Protected Overrides Sub IzvrsiPrikaz()
    Dim sStatus, sStatusZatv, sTipOpomena As String

    Dim Parvala_Ser As String = "X" ' Nema vnes vo KreirajPostavi
    ' KojaSkala must run before DajMaxSkala, because DajMaxSkala reads the sKojaSkala value that
    ' KojaSkala sets.
    KojaSkala()
    DajMaxSkala()
    sStatus = lstStatus.DajCekiraniPoNovo()
    sStatusZatv = lstStatusZatv.DajCekiraniPoNovo()
    sTipOpomena = lstTipOpom.DajCekiraniPoNovo()
    ' The credit-number bounds pass through Konv.ObjVoInt, and the three lists pass their checked
    ' entries as strings.
    IzvEdnost.PreglKreditSkalaDatum(KadeIzv, txtDatum_Kredit_Do.Value, txtDatum_Presm.Value, txtSifra_Kor.Text, txtSifOE.Text, txtGOrgEd.Text, sKojaSkala, Konv.ObjVoInt(txtBrKreditOd.Text), Konv.ObjVoInt(txtBrKreditDo.Text), sStatus, sStatusZatv, txtNacin_presm.Text, sTipOpomena)

  End Sub
  Private Function KojaSkala() As String
    ' Metoda koja vo string go vrakja izborot (selektiranata stavka) dali e od chechklistbox ili od numericupdown
    Dim bCek As Boolean = True
    Dim sS As String
    ' Checked list items win, then optI to optIV in that order, then the trimmed txtNadPodX text;
    ' every branch appends a trailing comma.
    sS = lstSkala.DajCekirani()
    If sS <> "" Then
      sKojaSkala = sS & ","
    ElseIf optI.Checked = bCek Then
      sKojaSkala = optI.Text & ","
    ElseIf optII.Checked = bCek Then
      sKojaSkala = optII.Text & ","
    ElseIf optIII.Checked = bCek Then
      sKojaSkala = optIII.Text & ","
    ElseIf optIV.Checked = bCek Then
      sKojaSkala = optIV.Text & ","
    Else
      sKojaSkala = txtNadPodX.Text.Trim & ","
    End If
  End Function
  Private Sub DajMaxSkala()
    Dim iPoz As Integer = 0
    ' Example: "30,60," is longer than 4, so the last character is cut to "30,60", the last comma
    ' sits at position 3, and Mid gives ",60", which becomes "60". A short value such as "90,"
    ' skips the search and becomes "90" once the comma is removed.
    If Len(sKojaSkala) > 4 Then
      MaxSkala = Mid(sKojaSkala, 1, Len(sKojaSkala) - 1)
      iPoz = InStrRev(MaxSkala, ",")
    Else
      MaxSkala = sKojaSkala
    End If
    If iPoz <> 0 Then
      MaxSkala = Trim(Mid(MaxSkala, iPoz))
    End If
    MaxSkala = Replace(MaxSkala, " ", "")
    MaxSkala = Replace(MaxSkala, ",", "")
  End Sub
  Private Sub txtNadPodX_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNadPodX.Validated

    ' Math.Round on a Decimal with 0 digits rounds halves to even, so "12.5" becomes "12" and
    ' "13.5" becomes "14".
    txtNadPodX.Text = Convert.ToString(Math.Round(Convert.ToDecimal(txtNadPodX.Text), 0))  'Zaokruzuvanje na cifra
    txtNadPodX.Text = Trim(txtNadPodX.Text)

  End Sub
  Private Sub txtNadPodX_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNadPodX.TextChanged
    ' Minus signs are stripped wherever they appear, so "-15" becomes "15".
    txtNadPodX.Text = Replace(Trim(txtNadPodX.Text), "-", "") ' Za da ne moze da vnese nefativni vrednosti

    ' The label shows the typed day count between the resource texts "p-do_nad" and "p-denovi".
    lblNadPodX.Text = resTek.GetStrRob("p-do_nad") & " " & txtNadPodX.Text & " " & resTek.GetStrRob("p-denovi")
    'ne smee da ima vrednost
    optI.Checked = False : optII.Checked = False
    optIII.Checked = False : optIV.Checked = False
    lstSkala.Decekiraj()
  End Sub
  Private Sub lstSkala_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lstSkala.ItemCheck
    ' ItemCheck fires before the item's state changes, both when an item is checked and when it is
    ' unchecked, and each time it clears all four radios.
    optI.Checked = False : optII.Checked = False
    optIII.Checked = False : optIV.Checked = False

  End Sub
  Private Sub optI_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optI.CheckedChanged
    Dim bCek As Boolean = True
    ' CheckedChanged also fires when a radio is unchecked, so the list is cleared only when this
    ' radio becomes checked.
    If optI.Checked = bCek Then lstSkala.Decekiraj()
  End Sub

  Private Sub optII_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optII.CheckedChanged
    Dim bCek As Boolean = True
    If optII.Checked = bCek Then lstSkala.Decekiraj()
  End Sub

  Private Sub optIII_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optIII.CheckedChanged
    Dim bCek As Boolean = True
    If optIII.Checked = bCek Then lstSkala.Decekiraj()
  End Sub

  Private Sub optIV_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optIV.CheckedChanged
    Dim bCek As Boolean = True
    If optIV.Checked = bCek Then lstSkala.Decekiraj()
  End Sub

End Class
