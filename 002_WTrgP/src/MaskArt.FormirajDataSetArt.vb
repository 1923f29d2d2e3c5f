' Turns the article form's controls into data for saving, and keeps the MojArtikl object in step
' with the controls. FormirajDataSetArt and FormirajDataSetBar each add one named table to a
' caller's DataSet: one row for the article, and one row per filled barcode line. ProveriBarKod
' rejects duplicate barcodes and then rebuilds the shared sBarKodiDrg array from the barcode grid,
' in a shape picked by TekParam flags, and hands it to MojArtikl. StaviKomercPakOdBar later reads
' MojArtikl.BarKodovi, so its result reflects whatever ProveriBarKod last stored there. The
' remaining handlers copy single control values into MojArtikl when validated and move focus when
' the tab changes.
Imports System.Data.Common
Imports WTrgP.NumboxNum
Imports WTrgP.FunkcijeZaBazi
Imports WTrgP.MatPod
Imports WTrgP.NumTextBoxNum
Imports WTrgP.ModuleSqlQuery
Imports WTrgP.ModulGeneralFunc
Imports WTrgP.ModuleProcedures

Partial Public Class MaskArt
  Inherits MaskOpst

  ''' <summary>
  ''' Adds a table named "art" to dsArt and fills it with exactly one row taken from the current
  ''' controls; the DataSet must not already hold an "art" table, because Tables.Add with an
  ''' existing name throws.
  ''' </summary>
  Private Sub FormirajDataSetArt(ByRef dsArt As DataSet)
    Dim drNova As DataRow
    Dim tbl As DataTable
    Dim ColKol As System.Data.DataColumnCollection

    tbl = New DataTable("art")
    ' tbl only supplies the name: Tables.Add(name) creates a separate table inside dsArt, so every
    ' later access goes through dsArt.Tables(tbl.TableName), not through tbl.
    dsArt.Tables.Add(tbl.TableName)
    ColKol = dsArt.Tables(tbl.TableName).Columns
    ColKol.Add("Sifra_Art", GetType(String))
    ColKol.Add("ImeArt", GetType(String))
    ColKol.Add("EdMera", GetType(String))
    ColKol.Add("Alt_EdMera", GetType(String))
    ColKol.Add("Alt_Ime", GetType(String))
    ColKol.Add("Sifra_Podg", GetType(String))
    ColKol.Add("Sifra_Div", GetType(String))
    ColKol.Add("Sifra_Tar", GetType(String))
    ColKol.Add("Kto", GetType(String))
    ColKol.Add("SMatUsl", GetType(String))
    ColKol.Add("Sifra_Drg", GetType(String))
    ColKol.Add("KolkuDrg", GetType(String))
    ColKol.Add("Drugo1", GetType(String))
    ColKol.Add("Drugo2", GetType(String))
    ColKol.Add("Drugo3", GetType(String))
    ColKol.Add("Drugo4", GetType(String))
    ColKol.Add("Drugo5", GetType(String))
    ColKol.Add("Drugo6", GetType(String))
    ColKol.Add("Drugo7", GetType(String))

    ' These columns are typed Decimal, so their values go through Konv.TxtVoDec instead of being
    ' stored as raw text like the string columns.
    ColKol.Add("Fakturna", GetType(Decimal))
    ColKol.Add("DogCena", GetType(Decimal))
    ColKol.Add("MalCena", GetType(Decimal))
    ColKol.Add("GotCena", GetType(Decimal))
    ColKol.Add("SpeCena", GetType(Decimal))
    ColKol.Add("Proc_Marza", GetType(Decimal))
    ColKol.Add("SMin_Sost", GetType(Decimal))
    ColKol.Add("SMax_Sost", GetType(Decimal))
    ColKol.Add("SOpt_Sost", GetType(Decimal))

    ColKol.Add("Lokacija", GetType(String))
    ColKol.Add("ImaBroevi", GetType(Integer))
    ColKol.Add("ImaKomerc", GetType(Integer))
    ColKol.Add("Tezina", GetType(String))
    ColKol.Add("PopusMar", GetType(String))
    ColKol.Add("Alt_Sifra", GetType(String))
    ColKol.Add("Iskluci", GetType(String))
    ColKol.Add("SpecRabat", GetType(Decimal))
    ColKol.Add("SpecRabatOd", GetType(DateTime))
    ColKol.Add("SpecRabatDo", GetType(DateTime))
    ColKol.Add("BTezina", GetType(Decimal))
    ColKol.Add("Volumen", GetType(String))
    ColKol.Add("Rabat_Dali", GetType(String))
    ColKol.Add("SodrziEd", GetType(String))
    ColKol.Add("ProcAlk", GetType(String))
    ColKol.Add("RokKontrDali", GetType(String))

    ColKol.Add("Prenesen", GetType(String))
    ColKol.Add("AvtNar", GetType(String))
    ColKol.Add("Kto_Anal", GetType(String))
    ColKol = Nothing

    drNova = dsArt.Tables(tbl.TableName).NewRow
    drNova("Sifra_Art") = txtSifra.Text
    drNova("ImeArt") = txtIme.Text
    drNova("EdMera") = txtEdM.Text
    drNova("Alt_EdMera") = txtAltEdM.Text
    drNova("Alt_Ime") = txtAltIme.Text
    ' Lookup-list codes are trimmed before storing, while plain text boxes are stored exactly as
    ' typed.
    drNova("Sifra_Podg") = lstSifPodg.SelektiranaSifra.Trim
    drNova("Sifra_Div") = lstDivizija.SelektiranaSifra.Trim
    drNova("Sifra_Tar") = lstSifTar.SelektiranaSifra.Trim
    drNova("Kto") = txtSifKom.Text
    drNova("SMatUsl") = txtMatUsl.Text
    drNova("Sifra_Drg") = lstSifBrand.SelektiranaSifra.Trim
    drNova("KolkuDrg") = txtKolkuDrg.Text
    drNova("Drugo1") = lstDrugo1.SelektiranaSifra.Trim
    drNova("Drugo2") = lstDrugo2.SelektiranaSifra.Trim
    drNova("Drugo3") = lstDrugo3.SelektiranaSifra.Trim
    drNova("Drugo4") = lstDrugo4.SelektiranaSifra.Trim
    drNova("Drugo5") = lstDrugo5.SelektiranaSifra.Trim
    drNova("Drugo6") = lstDrugo6.SelektiranaSifra.Trim
    drNova("Drugo7") = lstDrugo7.SelektiranaSifra.Trim
    drNova("Fakturna") = Konv.TxtVoDec(txtFakturna.Text)
    drNova("DogCena") = Konv.TxtVoDec(txtDogcena.Text)
    drNova("MalCena") = Konv.TxtVoDec(txtMalcena.Text)
    drNova("GotCena") = Konv.TxtVoDec(txtGotcena.Text)
    drNova("SpeCena") = Konv.TxtVoDec(txtSpecena.Text)
    drNova("Proc_Marza") = Konv.TxtVoDec(txtMarza.Text)
    drNova("SMin_Sost") = Konv.TxtVoDec(txtMinS.Text)
    drNova("SMax_Sost") = Konv.TxtVoDec(txtMaxS.Text)
    drNova("SOpt_Sost") = Konv.TxtVoDec(txtOptS.Text)
    drNova("Lokacija") = txtLokac.Text
    drNova("ImaBroevi") = Konv.TxtVoInt(txtImabroevi.Text)
    drNova("ImaKomerc") = Konv.TxtVoInt(txtImakomerc.Text)
    drNova("Tezina") = txtTezina.Text
    drNova("PopusMar") = txtPopustM.Text
    drNova("Alt_Sifra") = txtAltSifra.Text
    ' Check boxes are stored as the "D"/"N" flags that chkIskluci_Validated and
    ' chkDozvoliRabat_Validated also write into MojArtikl.
    drNova("Iskluci") = IIf(chkIskluci.Checked, "D", "N")
    drNova("SpecRabat") = Konv.TxtVoDec(txtSpecRabat.Text)
    drNova("SpecRabatOd") = txtSpecRabatOd.Value
    drNova("SpecRabatDo") = txtSpecRabatDo.Value
    drNova("BTezina") = Konv.TxtVoDec(txtBruto.Text)
    drNova("Volumen") = txtVolumen.Text
    drNova("Rabat_Dali") = IIf(chkDozvoliRabat.Checked, "D", "N")
    drNova("SodrziEd") = txtSodrziEd.Text
    drNova("ProcAlk") = txtProcAlkoh.Text
    drNova("RokKontrDali") = txtRokKontrDali.Text
    ' Prenesen takes the current object's name from TekParam, not from any control on the form.
    drNova("Prenesen") = TekParam.ImeOvojObj
    drNova("AvtNar") = txtAvtNar.Text
    drNova("Kto_Anal") = txtKtoAnal.Text

    ' The row joins the table only after every column is set, so the table never holds a
    ' half-filled row.
    dsArt.Tables(tbl.TableName).Rows.Add(drNova)
  End Sub

  Private Sub FormirajDataSetBar(ByRef dsBar As DataSet)
    Dim drNova As DataRow
    Dim i, imiN As Integer
    Dim tbl As DataTable
    Dim ColKol As System.Data.DataColumnCollection

    tbl = New DataTable("bar")
    dsBar.Tables.Add(tbl.TableName)
    ColKol = dsBar.Tables(tbl.TableName).Columns
    ColKol.Add("Sifra_Art", GetType(String))
    ColKol.Add("Nom", GetType(String))
    ColKol.Add("Drugo2", GetType(String))
    ColKol = Nothing

    imiN = lstBarKod.BrojNaRedici
    For i = 1 To imiN
      If lstBarKod.Pole("barkod", i) <> "" Then
        drNova = dsBar.Tables(tbl.TableName).NewRow
        drNova("Sifra_Art") = txtSifra.Text
        drNova("Nom") = lstBarKod.Pole("barkod", i)
        drNova("Drugo2") = lstBarKod.Pole("drg2bk", i)

        dsBar.Tables(tbl.TableName).Rows.Add(drNova)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Overwrites the "barkod" cell of grid row 1 with the article code, whatever that cell held,
  ''' then refreshes the grid from its list.
  ''' </summary>
  Private Sub StaviSifraVoBar()
    If bSifraVoBar = "D" Then
      lstBarKod.Stavi("barkod", 1, MojArtikl.Sifra_Art)
      lstBarKod.OsveziOdLista()
    End If
  End Sub

  ''' <summary>
  ''' When focus moves into the name for an article loaded from the database, the key-field flag is
  ''' handled once; if the warning parameter is on and the user declines, the action is cancelled
  ''' and the barcode copy below is skipped.
  ''' </summary>
  Private Sub txtIme_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Enter
    If txtSifra.VlezeVoKluc AndAlso MojArtikl.SostObj = SostDataObj.DefiniranOdBaza Then
      ' Clearing the flag first means the confirmation is not asked again on the next entry into
      ' this field.
      txtSifra.VlezeVoKluc = False
      If bIzmeniMaticPredupredi = "D" Then
        If Not DaliDaProdolziSoIzmMatic() Then
          Ponisti_Akc(True)
          Exit Sub
        End If
      End If
    End If
    If bSifraVoBar = "D" Then StaviSifraVoBar()
  End Sub

  ''' <summary>
  ''' Runs in two phases, a duplicate check and then a rebuild of sBarKodiDrg, and returns False on
  ''' a duplicate or on a failed OdgovaraBrendModel check. The modes are tested in order: NomSoPak
  ''' "D", NomSoPak "P", ArtOpisBar "D", AvtoDelPL, then the plain case.
  ''' </summary>
  Private Function ProveriBarKod() As Boolean
    Dim i, [iN], iDoN As Integer
    Dim barki As String
    [iN] = lstBarKod.BrojNaRedici
    ' Earlier error marks and status text are cleared first, so a passing check leaves none
    ' behind.
    GreskaProv.SetError(lstBarKod, "")
    oForm.staPrv.Panels(0).Text = ""

    ' Skipped when AvtoDelPL is set or the grid has fewer than two rows. Barcodes are compared
    ' trimmed and upper-cased, so "abc " matches "ABC", and blank cells are never compared; the
    ' first match found reports the problem and stops.
    If Not TekParam.AvtoDelPL AndAlso [iN] > 1 Then
      For i = 1 To [iN]
        barki = UCase(Convert.ToString(lstBarKod.Pole("barkod", i))).Trim
        If barki <> "" Then
          For iDoN = i + 1 To [iN]
            If barki = UCase(Convert.ToString(lstBarKod.Pole("barkod", iDoN))).Trim Then
              Me.ActiveControl = lstBarKod
              sPoraka = resTek.GetStrRob("ististavki")
              GreskaProv.SetError(lstBarKod, sPoraka)
              oForm.staPrv.Panels(0).Text = sPoraka
              MsgBox("BARKOD: " & sPoraka)
              Return False
            End If
          Next
        End If
      Next
    End If

    Dim sBarKodObr As ABarKod
    Dim iVkupDrug, iHisMisNom As Integer

    ' Resets to a one-element array; with an empty grid it stays that way and MojArtikl is left
    ' untouched.
    sBarKodiDrg = New ABarKod(0) {}
    If [iN] > 0 Then
      If TekParam.NomSoPak = "D" Then
        iVkupDrug = 0
        ReDim sBarKodiDrg([iN] - 1 + 1)
        For i = 1 To [iN]
          ' A row is kept if it has a barcode, a positive quantity, a positive price or a
          ' description; fully blank rows are dropped and the kept ones are packed together from
          ' slot 0.
          If lstBarKod.Pole("barkod", i).Trim <> "" OrElse Konv.TxtVoDec(lstBarKod.Pole("zakolic", i)) > 0 _
            OrElse Konv.TxtVoDec(lstBarKod.Pole("cenapak", i)) > 0 OrElse lstBarKod.Pole("opispak", i).Trim <> "" Then
            iVkupDrug = iVkupDrug + 1
            sBarKodiDrg(iVkupDrug - 1).Nom = UCase(Convert.ToString(lstBarKod.Pole("barkod", i))).Trim
            sBarKodiDrg(iVkupDrug - 1).Drugo2 = ""
            sBarKodiDrg(iVkupDrug - 1).ZaKolic = Konv.TxtVoDec(lstBarKod.Pole("zakolic", i))
            sBarKodiDrg(iVkupDrug - 1).CenaPak = Konv.TxtVoDec(lstBarKod.Pole("cenapak", i))
            sBarKodiDrg(iVkupDrug - 1).OpisPak = lstBarKod.Pole("opispak", i).Trim

            ' Only the first kept row is checked: if it carries pack data, it moves to slot 1 and
            ' slot 0 gets an entry for Sifra_Art & "ART" with no pack data. For example, article
            ' "100" with first row "X1" and quantity 6 becomes ["100ART" qty 0, "X1" qty 6].
            If iVkupDrug = 1 Then
              iHisMisNom = iVkupDrug - 1
              If sBarKodiDrg(iHisMisNom).ZaKolic <> 0 OrElse sBarKodiDrg(iHisMisNom).CenaPak <> 0 OrElse sBarKodiDrg(iHisMisNom).OpisPak <> "" Then
                ' Elements are filled field by field without New, so they are value copies, and
                ' sBarKodObr keeps the row's data while its slot is overwritten.
                sBarKodObr = sBarKodiDrg(iVkupDrug - 1)
                sBarKodiDrg(iVkupDrug - 1).Nom = MojArtikl.Sifra_Art & "ART"
                sBarKodiDrg(iVkupDrug - 1).Drugo2 = ""
                sBarKodiDrg(iVkupDrug - 1).ZaKolic = 0
                sBarKodiDrg(iVkupDrug - 1).CenaPak = 0
                sBarKodiDrg(iVkupDrug - 1).OpisPak = ""
                iVkupDrug = iVkupDrug + 1
                sBarKodiDrg(iVkupDrug - 1) = sBarKodObr
              End If
            End If
          End If
        Next
        ' Trims to the kept count; if no row was kept, iVkupDrug is 0 and the result is an empty
        ' array.
        ReDim Preserve sBarKodiDrg(iVkupDrug - 1)
        MojArtikl.BarKodovi = sBarKodiDrg
      ElseIf TekParam.NomSoPak = "P" Then
        iVkupDrug = 0
        ReDim sBarKodiDrg([iN] - 1 + 1)
        For i = 1 To [iN]
          If lstBarKod.Pole("barkod", i).Trim <> "" Then
            iVkupDrug = iVkupDrug + 1
            sBarKodiDrg(iVkupDrug - 1).Nom = UCase(Convert.ToString(lstBarKod.Pole("barkod", i))).Trim
            sBarKodiDrg(iVkupDrug - 1).Drugo2 = ""
            sBarKodiDrg(iVkupDrug - 1).ZaKolic = Konv.TxtVoDec(lstBarKod.Pole("zakolic", i))

            If iVkupDrug = 1 Then
              iHisMisNom = iVkupDrug - 1
              If sBarKodiDrg(iHisMisNom).ZaKolic = 1 Then
                'ako e kolicina ednakvo 1, ne go zapisuvam
                sBarKodiDrg(iVkupDrug - 1).ZaKolic = 0
              ElseIf sBarKodiDrg(iHisMisNom).ZaKolic <> 0 Then
                sBarKodObr = sBarKodiDrg(iVkupDrug - 1)
                sBarKodiDrg(iVkupDrug - 1).Nom = MojArtikl.Sifra_Art & "ART"
                sBarKodiDrg(iVkupDrug - 1).Drugo2 = ""
                sBarKodiDrg(iVkupDrug - 1).ZaKolic = 0
                iVkupDrug = iVkupDrug + 1
                sBarKodiDrg(iVkupDrug - 1) = sBarKodObr
              End If
            End If
          End If
        Next
        ReDim Preserve sBarKodiDrg(iVkupDrug - 1)
        MojArtikl.BarKodovi = sBarKodiDrg
      ElseIf TekParam.ArtOpisBar = "D" Then
        iVkupDrug = 0
        ReDim sBarKodiDrg([iN] - 1 + 1)
        For i = 1 To [iN]
          If lstBarKod.Pole("barkod", i).Trim <> "" Then
            iVkupDrug = iVkupDrug + 1
            sBarKodiDrg(iVkupDrug - 1).Nom = UCase(Convert.ToString(lstBarKod.Pole("barkod", i))).Trim
            sBarKodiDrg(iVkupDrug - 1).Drugo2 = ""
            sBarKodiDrg(iVkupDrug - 1).OpisPak = lstBarKod.Pole("opispak", i).Trim

            If iVkupDrug = 1 Then
              iHisMisNom = iVkupDrug - 1
              If sBarKodiDrg(iHisMisNom).OpisPak <> "" Then
                sBarKodObr = sBarKodiDrg(iVkupDrug - 1)
                sBarKodiDrg(iVkupDrug - 1).Nom = MojArtikl.Sifra_Art & "ART"
                sBarKodiDrg(iVkupDrug - 1).Drugo2 = ""
                sBarKodiDrg(iVkupDrug - 1).OpisPak = ""
                iVkupDrug = iVkupDrug + 1
                sBarKodiDrg(iVkupDrug - 1) = sBarKodObr
              End If
            End If
          End If
        Next
        ReDim Preserve sBarKodiDrg(iVkupDrug - 1)
        MojArtikl.BarKodovi = sBarKodiDrg
      ElseIf TekParam.AvtoDelPL Then
        ReDim sBarKodiDrg([iN] - 1)
        For i = 1 To [iN]
          If Not OdgovaraBrendModel(Konv.ObjVoStr(lstBarKod.Pole("brandbk", i)), i, Konv.ObjVoStr(lstBarKod.Pole("drg2bk", i))) Then
            Return False
          End If
          sBarKodiDrg(i - 1).Nom = UCase(Convert.ToString(lstBarKod.Pole("barkod", i))).Trim
          sBarKodiDrg(i - 1).OpisPak = lstBarKod.Pole("opispak", i).Trim
          ' Drugo2 is upper-cased here but not trimmed, unlike the barcode.
          sBarKodiDrg(i - 1).Drugo2 = UCase(Convert.ToString(lstBarKod.Pole("drg2bk", i)))
          sBarKodiDrg(i - 1).ZaKolic = FormGodMesSpec(lstBarKod.Pole("zakolic", i))
          sBarKodiDrg(i - 1).CenaPak = FormGodMesSpec(lstBarKod.Pole("cenapak", i))
        Next
        MojArtikl.BarKodoviSoKolic = sBarKodiDrg
      Else
        ' All rows are kept without compaction; TrebaZaKolicVoAbarKod chooses whether the array
        ' goes to BarKodoviSoKolic or to BarKodovi.
        ReDim sBarKodiDrg([iN] - 1)
        For i = 1 To [iN]
          sBarKodiDrg(i - 1).Nom = UCase(Convert.ToString(lstBarKod.Pole("barkod", i))).Trim
          sBarKodiDrg(i - 1).Drugo2 = UCase(Convert.ToString(lstBarKod.Pole("drg2bk", i)))
          sBarKodiDrg(i - 1).ZaKolic = Konv.ObjVoDec(lstBarKod.Pole("zakolic", i))
        Next
        If TekParam.TrebaZaKolicVoAbarKod = "D" Then
          MojArtikl.BarKodoviSoKolic = sBarKodiDrg
        Else
          MojArtikl.BarKodovi = sBarKodiDrg
        End If
      End If
    End If

    Return True
  End Function

  ''' <summary>
  ''' In NomSoPak "P" mode, finds the smallest pack quantity above 1 among MojArtikl.BarKodovi and
  ''' stores it as Imakomerc when it differs; for quantities 0, 12 and 6 the result is 6. If no
  ''' quantity exceeds 1, nothing changes.
  ''' </summary>
  Private Sub StaviKomercPakOdBar()
    Dim IznosPak As Decimal
    Dim vkdolz As Integer
    Dim brm As Decimal
    Dim i As Integer


    If MojArtikl.BarKodovi Is Nothing Then Exit Sub

    If TekParam.NomSoPak = "P" Then
      vkdolz = MojArtikl.BarKodovi.Length
      brm = 1
      For i = 0 To vkdolz - 1
        IznosPak = MojArtikl.BarKodovi(i).ZaKolic
        ' Quantities of 1 or less are ignored, which covers the 0 stored for a first-row quantity
        ' of 1 and the synthetic "ART" entry.
        If IznosPak > 1 Then
          ' brm still equal to 1 means no candidate has been found yet, so the first quantity
          ' above 1 is taken as it is.
          If brm > 1 AndAlso IznosPak < brm Then
            brm = IznosPak
          ElseIf brm <= 1 Then
            brm = IznosPak
          End If
        End If
      Next
      ' brm is a Decimal and is converted with Konv.ObjVoInt before storing; the text box and the
      ' user message are updated together with the object.
      If brm > 1 AndAlso MojArtikl.Imakomerc <> brm Then
        MojArtikl.Imakomerc = Konv.ObjVoInt(brm)
        txtImakomerc.Text = MojArtikl.Imakomerc.ToString
        Msg.Kazi("komerc-pak-set", " " + txtImakomerc.Text)
      End If
    End If
  End Sub

  Private Sub lstBarKod_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstBarKod.KeyUp
    Dim da As Boolean = True
    ' da is True, so the test means Ctrl+B or Shift+3 was released while the grid had focus.
    If (e.KeyCode = Keys.B And e.Control = da) Or (e.KeyCode = Keys.D3 And e.Shift = da) Then
      'vnesuvame barkodovi za drgi artikli, pa toa ne treba da e vo ovoj grid
      e.Handled = True
    End If
  End Sub

  Protected Overrides Function MozePreviewNavig() As Boolean
    'ne moze ako su aktivni gridovi
    If bGridAktiven OrElse bGridAktiven1 OrElse bGridAktivenOEM Then Return False
    Return True
  End Function

  ''' <summary>
  ''' Returns the left-menu keys in display order; the empty string at position 5 is kept as an
  ''' entry of the array.
  ''' </summary>
  Protected Overrides Function DefMeniLevo() As String()
    Dim meni As String()
    meni = New String() {"a-pregart", "a-grupi", "a-podgr", "a-komint", "a-tarifi", "", "a-sostav"}
    'ova se vraka vo slucaj RestoranStdSys
    If TekParam.RestoranStd = "D" Then UnvPole.DodajElementBaza(meni, "a-cengrorg1")
    Return meni
  End Function

  Private Sub chkIskluci_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkIskluci.Validated
    ' Same "D"/"N" encoding that FormirajDataSetArt writes for Iskluci.
    If chkIskluci.Checked = False Then
      MojArtikl.Iskluci = "N"
    Else
      MojArtikl.Iskluci = "D"
    End If
  End Sub
  Private Sub chkDozvoliRabat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDozvoliRabat.Validated
    If chkDozvoliRabat.Checked = False Then
      MojArtikl.RabatDali = "N"
    Else
      MojArtikl.RabatDali = "D"
    End If
  End Sub
  Private Sub txtAltSifra_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAltSifra.Validated
    Dim altsifnaar As String
    Dim postoi As Boolean

    ' The duplicate check runs only when the ProvDuplaAltSifra parameter is "D" and the field is
    ' not blank; altsifnaar starts empty and is shown in the prompt.
    If ProvDuplaAltSifra.Trim = "D" AndAlso txtAltSifra.Text.Trim <> "" Then
      altsifnaar = ""
      postoi = PostoiDuplaAltSifra(txtSifra.Text.Trim, txtAltSifra.Text.Trim, altsifnaar)
      If postoi Then
        If Not Msg.Norrelor("alt-sifra-postoi", altsifnaar + " " + resTek.GetStrRob("prodolzi") + "?", DaNe.Ne) Then
          Me.ActiveControl = txtAltSifra
        End If
      End If
    End If

    MojArtikl.AltSifra = txtAltSifra.Text
  End Sub

  Private Sub txtAltIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAltIme.Validated
    MojArtikl.AltIme = txtAltIme.Text
  End Sub

  Private Sub txtAltIme2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAltIme2.Validated
    ' With DaliStil on, the text is reformatted by SrediSifra with length 5 before storing;
    ' txtStil_Validated also writes AltIme2, so whichever control is validated last wins.
    If TekParam.DaliStil = "D" Then
      txtAltIme2.Text = TekProm.SrediSifra(txtAltIme2.Text.Trim, 5)
    End If

    MojArtikl.AltIme2 = txtAltIme2.Text
    ' Both conditions must hold before SmestiPrvBarKod runs with the new value.
    If TekParam.FirmaSoMagR AndAlso TekParam.KatalBrSys = "D" Then
      SmestiPrvBarKod()
    End If
  End Sub
  Private Sub txtImeArt2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeArt2.Validated
    MojArtikl.ImeArt2 = txtImeArt2.Text
  End Sub

  Private Sub txtPDA_Ime_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPDA_Ime.Validated
    Dim st As String
    ' With AptFondIntegr on, the field is reduced to one flag: its first letter upper-cased, with
    ' anything other than "D" becoming "N". "da" becomes "D", "x" becomes "N", and empty stays
    ' empty.
    If TekParam.AptFondIntegr Then
      st = txtPDA_Ime.Text.ToUpper
      If st.Length = 0 Then
        st = ""
      Else
        st = st.Substring(0, 1)
        If st <> "D" Then
          st = "N"
        End If
      End If
      txtPDA_Ime.Text = st
    End If
    MojArtikl.PDA_Ime = txtPDA_Ime.Text
  End Sub
  Private Sub txtStil_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStil.Validated
    MojArtikl.AltIme2 = txtStil.Text
  End Sub

  Private Sub DefKontrola()
    ' The TekGrPgrSys parameter sends focus to the current-group field; otherwise focus goes to
    ' the code field only while it is enabled.
    If TekParam.TekGrPgrSys = "D" Then
      Me.ActiveControl = txtTekGr
    Else
      If txtSifra.Enabled Then
        Me.ActiveControl = txtSifra
      End If
    End If
  End Sub

  Private Sub MojTabCel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabCel.SelectedIndexChanged
    ' Mono raises SelectedIndexChanged already when the first page is added, before its fields are on the form.
    If Not Contains(txtIme) Then Exit Sub
    ' Each tab gives focus to its first editable field; on the basic tab, a read-only name falls
    ' back to DefKontrola.
    If MojTabCel.SelectedTab Is MojTabOsnPod Then
      If txtIme.Enabled AndAlso Not txtIme.ReadOnly Then
        Me.ActiveControl = txtIme
      Else
        If txtSifra.Enabled Then
          DefKontrola()
        End If
      End If
    ElseIf MojTabCel.SelectedTab Is MojTabDrugiPod Then
      ' Any exception raised while choosing focus on this tab is swallowed, so switching tabs
      ' still completes.
      Try
        If ImeArt2TretTab = "D" Then
          If txtImeArt2.Enabled Then
            Me.ActiveControl = txtImeArt2
          End If
        Else
          If txtAltSifra.Enabled Then
            Me.ActiveControl = txtAltSifra
          End If
        End If
      Catch ex As Exception
      End Try
    ElseIf MojTabCel.SelectedTab Is MojTabPodelba Then
      ' Focus goes to the first enabled of Drugo1 to Drugo3; if none is enabled, focus is left
      ' where it was.
      If lstDrugo1.Enabled Then
        Me.ActiveControl = lstDrugo1
      ElseIf lstDrugo2.Enabled Then
        Me.ActiveControl = lstDrugo2
      ElseIf lstDrugo3.Enabled Then
        Me.ActiveControl = lstDrugo3
      End If
    ElseIf MojTabCel.SelectedTab Is MojTabKarakt Then
      Try
        ' Focus moves to txtDolzina only when DM5 is not "D" and UpMalArt is off.
        If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt Then
          Me.ActiveControl = txtDolzina
        End If
      Catch ex As Exception
      End Try
    ElseIf MojTabCel.SelectedTab Is MojTabKarakt2 Then
      Try
        Me.ActiveControl = txtPoteklo
      Catch ex1 As Exception
      End Try
    End If
  End Sub

  Private Sub txtAktiven_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAktiven.Validated
    MojArtikl.Aktiven = txtAktiven.Text
  End Sub

  Private Sub cmdArtStrana_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdArtStrana.Click
    ' Passing txtSifra.Text as both the from-code and the to-code limits the detailed report to
    ' this one article, with today's date at both ends of the date range.
    IzvMatic.SifArt("E", txtSifra.Text, txtSifra.Text, PodreduvanjeArtikli.PoSifra, "", "", "", "", "", "", KakovReport.Detalen, 0, 0, "", DaNe.Ne, PodreduvanjeArtikli.PoSifra, DaNe.Ne, "", "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, "", "", "", "", False, "", "", "", "", "", "", "", "", "", "", "", "", DateTime.Today, DateTime.Today)  '(vid, sifraod,sifrado)
  End Sub

  Private Sub lstSifHier_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSifHier.Validated
    ' Stored untrimmed, unlike the Drugo lists, which trim their codes.
    MojArtikl.Sifra_KHier = lstSifHier.SelektiranaSifra
  End Sub

  Private Sub lstKatPriorVidObj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKatPriorVidObj.Validated
    ' Stores whatever DajListaCekirani returns for the checked entries.
    MojArtikl.KatPriorVidObj = lstKatPriorVidObj.DajListaCekirani()
  End Sub

  Private Sub lstSifPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSifPodg.Validated
    ' txtSifPodg_Validated writes the same Sifra_podg property, so the last validated of the two
    ' controls decides the value.
    MojArtikl.Sifra_podg = lstSifPodg.SelektiranaSifra()
  End Sub
  Private Sub txtSifPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifPodg.Validated
    MojArtikl.Sifra_podg = txtSifPodg.Text
    ' An empty code also clears the subgroup name label, so no stale name stays on screen.
    If MojArtikl.Sifra_podg = "" Then
      lblImePodg.Text = ""
    End If
  End Sub


  Private Sub lstSifBrand_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSifBrand.Validated
    ' The same list feeds Sifra_Drg in FormirajDataSetArt, but here it is stored untrimmed into
    ' DrgPodel.
    MojArtikl.DrgPodel = lstSifBrand.SelektiranaSifra
  End Sub

  Private Sub lstDrugo1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDrugo1.Validated
    MojArtikl.Drugo1 = lstDrugo1.SelektiranaSifra().Trim
  End Sub
  Private Sub lstDrugo2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDrugo2.Validated
    MojArtikl.Drugo2 = lstDrugo2.SelektiranaSifra().Trim
  End Sub
  Private Sub lstDrugo3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDrugo3.Validated
    MojArtikl.Drugo3 = lstDrugo3.SelektiranaSifra().Trim
  End Sub
  Private Sub lstDrugo4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDrugo4.Validated
    MojArtikl.Drugo4 = lstDrugo4.SelektiranaSifra().Trim
  End Sub
  Private Sub lstDrugo5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDrugo5.Validated
    MojArtikl.Drugo5 = lstDrugo5.SelektiranaSifra().Trim
  End Sub
  Private Sub lstDrugo6_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDrugo6.Validated
    MojArtikl.Drugo6 = lstDrugo6.SelektiranaSifra().Trim
  End Sub
  Private Sub lstDrugo7_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDrugo7.Validated
    Dim sifraD7 As String = lstDrugo7.SelektiranaSifra().Trim
    MojArtikl.Drugo7 = sifraD7
    ' Besides storing the code, this refills the characteristics list for the chosen Drugo7 code
    ' and the current article.
    NapolniLstKaraktZaDrugo7(sifraD7, MojArtikl.Sifra_Art)
  End Sub

  Private Sub txtKoef_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKoef.Validated
    ' Converted with Konv.TxtVoDec, the same helper used for the price columns.
    MojArtikl.Koef = Konv.TxtVoDec(txtKoef.Text)
  End Sub
End Class
