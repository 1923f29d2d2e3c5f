' Code behind part of a document entry form: cash-register entries for immediate payment, the
' lists of base sales conditions and price contracts, prices by subgroup, and filling a new
' document from an org unit's stock. MojDokr is the document all routines read and change;
' MatStavki is the item grid; TekParam and the form's flag fields choose which branches run.
' Before printing, DrugoSrabotiPredPec first deletes the document's earlier cash entries, then
' writes new ones and prints cash slips. After that it runs follow-up steps for articles,
' vehicles, linked orders and a preview. PrevzOdZaliha only runs on a new, unsaved document: it
' loads stock rows into items, then applies price and discount rules.
Option Strict Off
Option Explicit On
Imports WTrgP.Logic_WTrgP
Partial Public Class MaskDokr
	Inherits MaskOpst
	
    '----------------------------------------------------------------------------------------------------
    Protected Overrides Sub DrugoSrabotiPoBrs()

        ' The flag is cleared before the call so the bBeseNovDokr guard in
        ' CistoBrisiKasaSporedDokr does not stop the deletion.
        bBeseNovDokr = False
        '----sega ke napravam da go resetiram uplatniot lev. na dokr ----
        CistoBrisiKasaSporedDokr()
    End Sub
    '----------------------------------------------------------------------------------------------------
    Private Sub CistoBrisiKasaSporedDokr()

        ' Cash entries are deleted by DokrID only when every guard passes: immediate payment is on
        ' ("D"), the document was not flagged new, Sifra_Za is "1", Znak is positive and the
        ' document already has an ID. Without an ID there is nothing in the database to match.
        If UplOdmaDokrKasa <> "D" Then Exit Sub
        If bBeseNovDokr Then Exit Sub
        If MojDokr.Sifra_Za <> "1" Then Exit Sub  'samo za fakturi
        If MojDokr.Znak <= 0 Then Exit Sub
        If MojDokr.DokrID <= 0 Then Exit Sub

        '---------------------ova pravo ke se izvrsi bez razmisluvanje i bez pitanje----
        Call BazaKasStav.BrisiKasStavPoDokrId(MojDokr.DokrID)
    End Sub


   
    Protected Overrides Sub DrugoSrabotiPredPec()
       

        ' Earlier cash entries for this document are removed before new ones are written, so
        ' printing again does not add a second set when the guards pass.
        Call CistoBrisiKasaSporedDokr()


        '-----------------------------------------------

        If bSegaImaUplOdmaDokrKasa Then

            '---41 se smeta potvrda za primen devizni iznos---

            Dim Zapis41, Zapis42, Zapis43, Zapis53, Zapis63 As String

            ' Five entries come from the four amounts in bacUplOdmaDokrKasa: 41, 43 and 53 are
            ' receipts ("P", account "120") in currency "001" at rate 1. 42 is a receipt in
            ' currency "002". 63 is a payment ("I", account "122") that is derived from the same
            ' amount as 53.
            Call ZacuvajKasataPrimi("41", bacUplOdmaDokrKasa(0), "001", 1, Zapis41, "P", "120", "", "N")
            ' The rate is passed inverted, e.g. bSegaKursKasa 61.5 gives 1/61.5.
            Call ZacuvajKasataPrimi("42", bacUplOdmaDokrKasa(1), "002", 1 / bSegaKursKasa, Zapis42, "P", "120", "", "N")
            Call ZacuvajKasataPrimi("43", bacUplOdmaDokrKasa(2), "001", 1, Zapis43, "P", "120", "", "N")
            Call ZacuvajKasataPrimi("53", bacUplOdmaDokrKasa(3), "001", 1, Zapis53, "P", "120", "f-ra", "N")
            ' The amount is converted and rounded to whole units, e.g. 10.4 × 61.5 = 639.6 becomes
            ' 640. A zero source amount makes this 0, so ZacuvajKasataPrimi writes nothing.
            Call ZacuvajKasataPrimi("63", Math.Round(bacUplOdmaDokrKasa(3) * bSegaKursKasaFra, 0), "002", 1, Zapis63, "I", "122", "", "N")


            ' Default number of copies; the options dialog below may change it.
            Dim IsprKol As Integer = 1
            ' Only entries 41, 42 and 43 are printed. A number is filled in only when that entry
            ' was written, so zero amounts print nothing.
            If Konv.ObjVoInt(Zapis41) > 0 OrElse Konv.ObjVoInt(Zapis42) > 0 OrElse Konv.ObjVoInt(Zapis43) > 0 Then

                ' If the user cancels the copies dialog, no slips are printed.
                If Izbor.Opcii("pec-kasa", "kolku-kasi", IsprKol) Then
                    If Konv.ObjVoInt(Zapis41) > 0 Then Call UnvIfcBlag.PecKasovDokument("41", Zapis41, "P", IsprKol)
                    If Konv.ObjVoInt(Zapis42) > 0 Then Call UnvIfcBlag.PecKasovDokument("42", Zapis42, "P", IsprKol)
                    If Konv.ObjVoInt(Zapis43) > 0 Then Call UnvIfcBlag.PecKasovDokument("43", Zapis43, "P", IsprKol)
                End If
            End If

        End If


        '------------- proverka dali treba da se stavat artiklite vo firma---
        If MojDokr.Sifra_Za = "2" AndAlso FirDrugo5 = "D" AndAlso Msg.Norrelor("stavi-firma-art", DaNe.Ne, True) Then
            ' Sifra_Prev is converted to an integer before it is handed over with all items.
            Call UnvMater.AzFirmaArt(MojDokr.Stavki, Konv.TxtVoInt(MojDokr.Sifra_Prev))
        End If

       
        ' Only the first item is checked. If its article is a known vehicle, that article code is
        ' saved as the alternate number of this document.
        If MojDokr.VlIzl = "I" AndAlso TekParam.AutoAuto = True AndAlso MojDokr.Stavki Is Nothing = False AndAlso MojDokr.Stavki.Length >= 1 AndAlso BazaVozila.GoImaLi(MojDokr.Stavki(0).STSifra_Art) = True Then
            BazaRabN.ZacuvajDokrAltBroj(MojDokr.DokrID, MojDokr.Stavki(0).STSifra_Art)
        End If


        '--- dodadeno 15.02.07- napoko sakaat da zatvoram nar. od vrski od DM5 ---

        If TekParam.DM5 = "D" Then
            ' Errors here are shown and not rethrown, so the preview step below still runs.
            Try
                ' The linked order is closed only for document type "4" of org unit "101", with a
                ' recipient code from 1 to 99, realization document "26" from the same org unit as
                ' the recipient, and a positive realization number.
                If MojDokr.Sifra_dok.Trim = "4" AndAlso MojDokr.Sifra_oe.Trim = "101" AndAlso _
                Konv.TxtVoInt(MojDokr.Sifra_prim) < 100 AndAlso Konv.TxtVoInt(MojDokr.Sifra_prim) > 0 AndAlso _
                MojDokr.RealDok = "26" AndAlso MojDokr.RealOe.Trim = MojDokr.Sifra_prim.Trim AndAlso Konv.ObjVoInt(MojDokr.RealBroj) > 0 Then
                    Dim wStrP As String
                    If UnvDokNarVrski.Zatv_Komisioniranje(MojDokr.RealOe, MojDokr.RealDok, MojDokr.RealBroj, wStrP) = False Then
                        MessageBox.Show(wStrP)
                    End If

                End If
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
        '--- dodadeno "M3" 03.04.07 ---  "B4" 06.02.09
        '--- dodadeno 30.11.05- napoko sakaat da go pecatam tekovniot dokument kako F8 ---

        If TekParam.Avt_F8_Preview = "D" AndAlso MojDokr.VlIzl = "I" Then
            ' For output documents, when automatic preview is on, the current document is shown as
            ' a dispatch note without values, using base prices on both sides.
            Call IzvMater.FakturaKalkulacija("E", MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok, "", _
             TipObrazec.IspratnicaBezVrednost, False, DaNe.Nisto, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
        End If


    End Sub

    ''' <summary>
    ''' Writes one cash entry for the current document and returns the new cash number through
    ''' Zapisana_Brkasa, which is left empty when nothing is written. The booking text is built from
    ''' the document's org unit, type and number. Any extra info is added in parentheses. The
    ''' booking date is today.
    ''' </summary>
    Private Function ZacuvajKasataPrimi(ByVal wSifNal As String, _
                                    ByVal wIznos As Decimal, _
                                    ByVal wValuta As String, _
                                    ByVal wKurs As Decimal, _
                                    ByRef Zapisana_Brkasa As String, _
                                    ByVal Kasa_PI As String, ByVal wKto As String, _
                                    ByVal DodInfo As String, ByVal wDaliDev As String) As Boolean

        Zapisana_Brkasa = ""

        ' Zero amounts skip the cash write entirely, and the caller sees an empty number.
        If wIznos = 0 Then Return True

        Dim wZapZnak As Boolean

        Dim wDatum, wBrDok As String
        Dim wDaliUsp As Boolean


        Dim doDatum As Date = Date.Today

        '-------------------------- Datum -------------------------------------------------------------
        Dim wPomG As String = (doDatum.Year - 2000).ToString
        Dim wPomM As String = doDatum.Month.ToString.PadLeft(2, "0")
        Dim wPomD As String = doDatum.Day.ToString.PadLeft(2, "0")
        ' Year offset from 2000, then month and day padded to two digits, e.g. month 3, day 5
        ' gives "03" and "05".
        wDatum = wPomG & wPomM & wPomD

        '------------------------------- 2. BrDok = 14-12/"0000123"------------------------------------------------- 
        wBrDok = MojDokr.Sifra_oe & "-" & MojDokr.Sifra_dok & "/" & MojDokr.Broj_dok
        ' e.g. org unit "101", type "4", number "55" with DodInfo "f-ra" gives "101-4/55  (f-ra)".
        If DodInfo <> "" Then
            wBrDok = wBrDok & "  (" & DodInfo & ")"
        End If

        '-------------------------------------------------------------------------------------------------

        wDaliUsp = UnvIfcBlag.DodajKasaPrimiIsplatiDev(True, wSifNal, wDatum, Kasa_PI, wIznos, _
                  wValuta, wKurs, wKto, MojDokr.Sifra_Kup, _
                  MojDokr.Sifra_oe, MojDokr.Datum_dok, MojDokr.DokrID, "", wBrDok, Zapisana_Brkasa, wDaliDev)

        ' A failed write only shows a message with the amount; the caller carries on with the
        ' other entries.
        If wDaliUsp = False Then
            Msg.Kazi("nezapupl", wIznos.ToString)
        End If

        Return wZapZnak

    End Function


    '----------------------------------------------------------------------------------------------
    Private Sub NapolniOsnUslProd()
        '------------------------------------------------------------------------
        '---------- Na Prevzem od Zaliha ne staviva duzina uces ------------------
        '------------------------------------------------------------------------
        If TrebaOpstiUslovi() = False Then Exit Sub
        ' The list is emptied first so a customer with no conditions is not left showing the
        ' previous customer's entries.
        Call BrisiListaOsnUslProd()

        Dim wRabatPoOed As String = ""
        ' When PodelArtZaRabat is "V", the lookup is narrowed by the document's division org unit;
        ' otherwise an empty string is passed.
        If TekParam.PodelArtZaRabat = "V" Then
            wRabatPoOed = MojDokr.Sifra_Div_OE
        End If

        Dim wOsnProd() As StavkiUslKomerc

        If UnvUslKomerc.ZemiOsnUslProdZaEdenKom(MojDokr.Sifra_Kup, _
                MojDokr.Datum_dok, wOsnProd, wRabatPoPodelArt, wRabatPoOed) = True Then

            Dim tmplist As New System.Collections.ArrayList
            Dim i As Integer
            ' Each condition becomes a list entry keyed by its index as text, holding its due term
            ' and discount.
            For i = 0 To wOsnProd.Length - 1
                With wOsnProd(i)
                    tmplist.Add(New ArrListBoxRokUces(i.ToString, .Rok_Dosp, .Uces))
                End With
            Next
            With Me.lstOsnUslProd
                .DataSource = tmplist
                .DisplayMember = "getIme"
                .ValueMember = "getKod"
            End With

            ' The entry that matches the document's current term and discount is selected after
            ' binding.
            Call PozicionirajOsnUsl()
        End If
    End Sub
    Private Sub PodigniRabatOpstiUslovi()
        ' Copies the base discount of the first item into the document and the discount box; with
        ' no items, nothing changes.
        If TrebaOpstiUslovi() = False Then Exit Sub

        With Me.MojDokr
            If .Stavki Is Nothing = False AndAlso .Stavki.Length > 0 Then
                .Uces = .Stavki(0).STUcesOsn
                Me.txtUces.Text = .Uces.ToString
            End If
        End With
    End Sub
    Private Sub BrisiListaOsnUslProd()
        ' DataSource is cleared before Items.Clear, because a data-bound ListBox does not allow
        ' its Items to be changed directly.
        Me.lstOsnUslProd.DataSource = Nothing
        Me.lstOsnUslProd.Items.Clear()

        lstOsnUslProd.Text = ""
    End Sub

    ''' <summary>
    ''' A chosen condition is stored in MonitKomint for the later check in ProvMonitorUslovi. It is
    ''' also pushed into the discount and term boxes.
    ''' </summary>
    Private Sub lstOsnUslProd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOsnUslProd.Validated

        If lstOsnUslProd.SelectedItem Is Nothing Then Exit Sub
        Dim wArrIt As ArrListBoxRokUces
        wArrIt = lstOsnUslProd.SelectedItem

        With Me.MonitKomint
            .Sifra_Kup = MojDokr.Sifra_Kup
            .UcesOsn = wArrIt.Uces
            .RokDosp = wArrIt.Rok_Dosp
        End With

        txtUces.Text = wArrIt.Uces.ToString
        ' The Validated handlers are called directly so the same processing as manual entry runs
        ' on the new values.
        Call Me.txtUces_Validated(Nothing, Nothing)

        txtRok.Text = wArrIt.Rok_Dosp.ToString
        Call Me.txtRok_Validated(Nothing, Nothing)

        ' Both boxes are locked afterwards, so once a condition is chosen the term and discount
        ' can only be changed through the list.
        txtRok.ReadOnly = True
        txtUces.ReadOnly = True

    End Sub

    Private Sub PozicionirajOsnUsl()
        Dim i As Integer
        Dim wArrIt As ArrListBoxRokUces
        ' The first matching entry is selected; if none matches, the selection stays as it was.
        For i = 0 To lstOsnUslProd.Items.Count - 1
            wArrIt = lstOsnUslProd.Items(i)
            '----------------------------------------------------------------------
            If wRabatPoPodelArt = "D" Then
                If wArrIt.Rok_Dosp = MojDokr.Rok Then
                    Me.lstOsnUslProd.SelectedIndex = i
                    Exit Sub
                End If
            Else
                If wArrIt.Rok_Dosp = MojDokr.Rok AndAlso wArrIt.Uces = MojDokr.Uces Then
                    Me.lstOsnUslProd.SelectedIndex = i
                    Exit Sub
                End If
            End If
            '----------------------------------------------------------------------
        Next i
    End Sub

    '----------------------------------------------------------------------------------------------
    Private Sub NapolniDogBr()
        ' The contract list is used only when TekParam.CenDog is "D".
        If TekParam.CenDog <> "D" Then Return
        BrisiListaDogBr()

        ' An undefined document leaves the list empty.
        If MojDokr.SostObj = SostDataObj.Nedefiniran Then Exit Sub

        Dim i As Integer
        Dim ArBek() As BazaCenovnikDog.CenDogList

        If BazaCenovnikDog.ZemiCenDogZaEdenKom(MojDokr.Sifra_Kup, _
                 MojDokr.Datum_dok, MojDokr.VlIzl, ArBek) = True Then

            Dim tmplist As New ArrayList
            Dim br As Integer = ArBek.Length
            ' The "prazen" entry comes first, so the user can choose no contract.
            tmplist.Add(New ArrListBoxCenDog("prazen", "", ""))

            For i = 0 To br - 1
                ' Each contract shows its number and start date.
                tmplist.Add(New ArrListBoxCenDog(ArBek(i).DogBr, ArBek(i).DogBr, ArBek(i).PocDatum.ToShortDateString))
            Next

            With Me.lstDogBr
                .DataSource = tmplist
                .DisplayMember = "getIme"
                .ValueMember = "getKod"
            End With

            ' The contract already stored in MojDokr.DogBr is reselected after reloading.
            Call PozicionirajDogBr()
        End If
    End Sub

    Private Sub BrisiListaDogBr()
        Me.lstDogBr.DataSource = Nothing
        Me.lstDogBr.Items.Clear()
        lstDogBr.Text = ""
    End Sub
    Private Sub PozicionirajDogBr()

        Dim i As Integer
        For i = 0 To lstDogBr.Items.Count - 1
            With CType(Me.lstDogBr.Items.Item(i), ArrListBoxCenDog)
                If .BrojDog = MojDokr.DogBr Then
                    lstDogBr.SelectedIndex = i
                    Exit Sub
                End If
            End With
        Next

    End Sub
    ''' <summary>
    ''' Both branches refresh the price grid; only a chosen contract also sets the due term from the
    ''' contract.
    ''' </summary>
    Private Sub lstDogBr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDogBr.Validated
        If lstDogBr.SelectedItem Is Nothing Then
            MojDokr.DogBr = ""
            MatStavki.StaviTendCeniGrid()
        Else
            MojDokr.DogBr = CType(lstDogBr.SelectedItem, ArrListBoxCenDog).BrojDog
            Call SetRokOdDog()
            MatStavki.StaviTendCeniGrid()
        End If
    End Sub
    Private Sub SetRokOdDog()
        Dim CenDog As New BazaCenovnikDog
        With CenDog
            .Sifra_Kup = MojDokr.Sifra_Kup
            .DogBr = MojDokr.DogBr
            ' The term is copied only when the contract object reports that it was loaded from the
            ' database.
            If .SostObj = SostDataObj.DefiniranOdBaza Then
                txtRok.Text = CenDog.Rok_Dosp.ToString
                Me.txtRok_Validated(Nothing, Nothing)

            End If

        End With

    End Sub

    ''' <summary>
    ''' Returns True at once when general conditions are not in use. Otherwise it checks the
    ''' document's customer, discount and term against MonitKomint and shows "prekomusl" when the
    ''' check fails.
    ''' </summary>
    Private Function ProvMonitorUslovi() As Boolean

        If TrebaOpstiUslovi() = False Then Return True
        If MonitKomint.ProverkaSoMene(MojDokr.Sifra_Kup, MojDokr.Uces, MojDokr.Rok) = False Then
            Msg.Por("prekomusl")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' A document counts as having a price contract when DogBr has any non-blank text.
    ''' </summary>
    Public Function CenDogIma() As Boolean
        If MojDokr.DogBr.Trim <> "" Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Only in MZT mode; wDokMagSite is set on every path. For org unit "121", input ("V") gives
    ''' "S" and any other direction gives "M". For Sifra_Za "3" with recipient "121" the result is
    ''' "M". Everything else gives "" and False.
    ''' </summary>
    Public Function CeniPoPodgrupiIma(ByRef wDokMagSite As String) As Boolean
        If TekParam.PosebniMaski <> PosebniMaskiMozni.MZT Then wDokMagSite = "" : Return False

        If MojDokr.Sifra_oe = "121" AndAlso MojDokr.VlIzl = "V" Then
            wDokMagSite = "S"
            Return True
        ElseIf MojDokr.Sifra_oe = "121" Then
            wDokMagSite = "M"
            Return True
        ElseIf MojDokr.Sifra_Za = "3" AndAlso MojDokr.Sifra_prim = "121" Then
            wDokMagSite = "M"
            Return True
        Else
            wDokMagSite = ""
        End If
        Return False
    End Function
    
    ''' <summary>
    ''' Sets subgroup prices on every item: "D" sets the document price and zeroes discount, "M"
    ''' sets the stock price, and "S" does both. Other codes change nothing.
    ''' </summary>
    Private Function StaviCeniOdPodgrupi(ByVal wDokMagSite As String) As Boolean
        With MojDokr
            Dim wStavki() As Stavr = .Stavki
            ' No items counts as success.
            If wStavki Is Nothing Then Return True

            Dim i As Integer
            Dim br As Integer = wStavki.Length
            Dim wOK As Boolean = True
            Dim wCena As Decimal

            For i = 0 To br - 1
                Dim poz As Integer = i
                If UnvMater.NajdiCenaSporedTezPodgr(wStavki(poz).STSifra_Art, wCena) Then
                    If wDokMagSite = "D" Then
                        wStavki(poz).STDokCena = wCena
                        wStavki(poz).STUces = 0
                    ElseIf wDokMagSite = "M" Then
                        wStavki(poz).STMagCena = wCena
                    ElseIf wDokMagSite = "S" Then
                        wStavki(poz).STDokCena = wCena
                        wStavki(poz).STUces = 0
                        wStavki(poz).STMagCena = wCena
                    End If
                Else
                    ' An article with no subgroup price is reported, and the loop goes on with the
                    ' rest. The whole call returns False.
                    wOK = False
                    Msg.Kazi("nemaplcenapodgart", wStavki(poz).STSifra_Art.ToString)
                End If
            Next
            Return wOK
        End With
    End Function

    Private Sub cmdPrevzOdZal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevzOdZal.Click
        Call PrevzOdZaliha()
    End Sub
    Private Sub PrevzOdZaliha()

        ' Taking items from stock is allowed only for a document that is neither saved nor
        ' undefined, so existing items of a saved document are never replaced.
        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("prevznovdok")
            Exit Sub
        End If

        If MojDokr.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok")
            Exit Sub
        End If
        '-----------------------------------------------------------------------------------
        If MojDokr.Sifra_Za = "3" AndAlso MojDokr.Sifra_prim = "" AndAlso TekParam.ZemiStr("Prevz_Mora_Prima") = "D" Then
            MsgBox("Prvo vnesi org.edinica- prima")
            Return
        End If
        '-----------------------------------------------------------------------------------
        Dim isprOE, isprGr, isprPodg, wKoiArt As String
        Dim bMagIsprN As String

        Dim wCena, wOstKol As Decimal
        Dim wSifArt, wDanCena As String
        Dim wStavki() As Stavr

        Dim i As Integer

        isprOE = MojDokr.Sifra_oe : isprGr = ""
        isprPodg = ""
        ' "P" is the default article selection passed to the stored procedure; the "U" dialog
        ' below can switch it to "N".
        wKoiArt = "P"

        '------------- Vo slucaj da prevzema od sprovoditelna prodazba vrakja vo ED retur ----
        If MojDokr.Sifra_Za = "3" Then
            ' For Sifra_Za "3" with Znak -1, stock is read from the recipient org unit instead of
            ' the document's own.
            If MojDokr.Znak = -1 Then isprOE = MojDokr.Sifra_prim
        End If

        '-------------------------------------------------------------------------------------  
        '--Ne e standardno da se pravi proverka dali postoi Ispratnica za prevzemeniot
        '--dokument zatoa sto vo parametrite ima mozni opcii: 1. Prevz. na misleboen dok.(ili slobodni artikli po objekt) po objekt
        '--2. Prevzema od Zaliha po odredeni kriterium (grupi, podgrupi, edinici, ..)
        'ali vo slucaj da zima standaroden dokumetn ne pravi nikakvo prasanje

        If PrevzOdZal = "U" Then

            ' With PrevzOdZal "U" the dialog has an extra option starting at "N". If it is left at
            ' "N", the article selection becomes "N".
            bMagIsprN = "N"
            If Izbor.Opcii("prevz-dok", "OrgEd", isprOE, "OrgEd", 3, "Grupa", isprGr, "Grupi", 3, _
                    "Podgrupa", isprPodg, "Podgrupi", 6, DaNe.Da, "od-poz-zal", bMagIsprN, 2) = False Then
                Msg.Por("neizbra")
                Exit Sub
            End If

            If bMagIsprN = "N" Then wKoiArt = "N"

        Else
            If Izbor.Opcii("prevz-dok", "OrgEd", isprOE, "OrgEd", 3, "Grupa", isprGr, "Grupi", 3, _
                    "Podgrupa", isprPodg, "Podgrupi", 6, DaNe.Da, "", "", 0) = False Then
                Msg.Por("neizbra")
                Exit Sub
            End If
        End If

        '----------------------------------------------------------------------------------------------------
        '------procedura sp_lanvenex_zaliha_oe vo sekoj red vrakja: sifra_art, vlez, izlez, cena, danCena-------

        Dim isp As New SqlClient.SqlCommand
        With isp
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_lanvenex_zaliha_oe"
            .Connection = cn

            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", isprOE))
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_Artikli", wKoiArt))
            ' Empty group or subgroup is sent as DBNull rather than an empty string.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(isprPodg = "", System.DBNull.Value, isprPodg)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", IIf(isprGr = "", System.DBNull.Value, isprGr)))

            Dim reder As SqlClient.SqlDataReader = .ExecuteReader
            i = -1
            While reder.Read ' Loop through the results and add these to the item collection
                wSifArt = reder("Sifra_art").ToString

                ' Quantity is the absolute stock balance, e.g. in 10, out 13 gives 3.
                wOstKol = Math.Abs(Konv.ObjVoDec(reder("Vlez")) - Konv.ObjVoDec(reder("Izlez")))

                wCena = Konv.ObjVoDec(reder("Cena"))
                wDanCena = Convert.ToString(reder("DanCena"))
                i += 1
                If i = 0 Then
                    ' The array grows by one slot per row. If no rows come back it stays Nothing,
                    ' and the document is then left with no items.
                    ReDim wStavki(0)
                Else
                    ReDim Preserve wStavki(i)
                End If

                With wStavki(i)
                    .STSifra_Art = wSifArt
                    .STImeArt = Konv.ObjVoStr(reder("ImeArt"))
                    .STSEdmera = Konv.ObjVoStr(reder("EdMera"))
                    .STPOsn = Konv.ObjVoDec(reder("ProcOsn"))
                    .STPTar = Konv.ObjVoStr(reder("Sifra_Tar"))

                    .STKolic = wOstKol
                    .STUces = 0

                    ' Document price and stock price both start from the procedure's price.
                    ' Purchase price and discount start at zero, for the price and discount steps
                    ' below to fill in.
                    .STDokCena = wCena
                    .STMagCena = .STDokCena
                    .STNabCena = 0

                    .STKontrSer = ""
                    .STAlt_Kolic = 0
                    .STDobav = "" : .STTros = "" : .STEdMera = ""
                    .STSifBoja = "" : .STimeBoja = ""
                    .STSifVelic = "" : .StImeVelic = ""

                End With

            End While
            ' The reader must be closed before the same command and connection open the packaging
            ' reader below.
            reder.Close()
        End With
        MojDokr.Stavki = wStavki
        ' Packaging balances are loaded only when TekParam.DaliAmbVoArt is "D".
        If TekParam.DaliAmbVoArt = "D" Then
            Dim r As SqlClient.SqlDataReader

            With isp
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Pregl_Ambalaza_OE"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", isprOE))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Amb", System.DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Amb_GAmb", "G"))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", Date.Today))
                .Parameters.Add(New SqlClient.SqlParameter("@VkluciAmbOdDok", "N"))

                r = .ExecuteReader

            End With

            Dim arAmbOd() As BazaDokr.KatAmbStav
            Dim ambSifra As String
            Dim NivoOd As Decimal


            i = -1
            While r.Read ' Loop through the results and add these to the item collection
                ambSifra = r("Sifra_Amb").ToString


                NivoOd = Konv.ObjVoDec(r("Zadolzenie")) - Konv.ObjVoDec(r("Razdolzenie"))


                i += 1
                If i = 0 Then
                    ReDim arAmbOd(0)
                Else
                    ReDim Preserve arAmbOd(i)
                End If

                With arAmbOd(i)
                    .STSifra_Amb = ambSifra
                    ' The balance is negated, e.g. charged 5 and discharged 8 gives -3, stored as
                    ' 3.
                    .STKolic = NivoOd * (-1)
                    .STSoGamb = Konv.ObjVoStr(r("Sifra_GAmb"))
                End With

            End While
            r.Close()

            MojDokr.KatAmbStavki = arAmbOd
            ' The grid takes the packaging items from the document.
            MatStavki.ZemiAmbOdObj(MojDokr)

        End If

        Dim wStavCTX As Boolean = False
        ' Only the first matching price rule runs. In the third test AndAlso binds tighter than
        ' OrElse, so it reads as (Sifra_Za "3" and special document) or (purchase proposal and
        ' TxOrgOsnProdC set).
        If MatStavki.PredvidenaCena > 0 OrElse MatStavki.PredvidenaCenaM > 0 Then

            '----ne treba seto ovoa zatoa sa postaviva vo maskdokrStav.ZemiStavkiOdObj--
            '----e bilo predvideno da se prenesi cenata- ovoa na nekoj drug sofver---

            MatStavki.SrediPredvCeni()
            wStavCTX = True

            '----tipicna uslov da se pokaze deka ova ne e standardna maska (primer sololka so predvidena cena 75 i nema drugo, toa e tipicen dokr za prim sololka
            If MatStavki.PredvidenaCena = TekParam.CeniFixKolku + 1 AndAlso _
               MatStavki.PredvidenaCenaM = 0 AndAlso TekParam.ZemiStr("nar_prevz_pren_magc") = "D" Then MatStavki.StaviCeniVoMagCeni()

        ElseIf MatStavki.TrebaPredlNab(MojDokr) AndAlso MatStavki.TrebaPredlCistoPoGrupaOe(MojDokr) Then
            Call MatStavki.SrediFixCeniTX(MojDokr.Sifra_oe, False)
            wStavCTX = True

        ElseIf MojDokr.Sifra_Za = "3" AndAlso MaskDokrStavki.TrebaPredlSpecDok(MojDokr) _
                    OrElse MatStavki.TrebaPredlNab(MojDokr) AndAlso TekParam.TxOrgOsnProdC <> "" Then
            Call MatStavki.SrediFixCeniTX("", False)
            wStavCTX = True

        ElseIf MojDokr.Sifra_Za = "3" AndAlso TekParam.PrevzFixcMal > 0 Then 'NIJE za firma
            ' Catalog fixed prices are taken as tax-inclusive, so both "with tax" boxes are
            ' ticked.
            MatStavki.StaviFixCenOdKata(TekParam.PrevzFixcMal)
            chkSoDanok.Checked = True
            chkMagSoDanok.Checked = True
            wStavCTX = True

        ElseIf CenaGrupaPredl = "D" Then  'sreden pristap so vo slucaj na nar. NEMA! NEMA! 24.02.2011 / button8.enabled

            ' Group prices come from the recipient org unit for Sifra_Za "3", otherwise from the
            ' document's own org unit.
            If MojDokr.Sifra_Za = "3" Then
                Call MatStavki.SrediFixCeniTX(MojDokr.Sifra_prim, True)
            Else
                Call MatStavki.SrediFixCeniTX(MojDokr.Sifra_oe, True)
            End If

            wStavCTX = True
        End If


        Call CistoMojDokrDodeli("N")

        If NarZabrCenaPrevz = "D" Then FaktSamoPoNar = "D"

        ' vo slucaj da nemalo stavki od predloga
        If MojDokr.SostObj = SostDataObj.DefiniranNov Then MatStavki.ZemiStavkiOdObj(MojDokr)

        If TekParam.ForsBTekC = "D" AndAlso TekOpcijaFixCena > 0 Then
            '-----------utvrdena fiksna cena-------
            Call FiksniCeniResi(TekOpcijaFixCena)
        End If

        '---------------- procedura za postavke od komit.srvis
        If MojDokr.Sifra_Kup <> "" Then
            Dim wRegCK As BazaKomint = New BazaKomint
            Dim StrIzjKom As Greski = Nothing

            ' bForsUcesKom is updated only when the customer record loads.
            If wRegCK.Podigni(MojDokr.Sifra_Kup, PodigniOpcii.Postoecki, StrIzjKom) = True Then

                bForsUcesKom = wRegCK.ForsUces
            End If
        End If

        If NarPrevzRokUces = "D" Then

            ' With NarPrevzRokUces "D", discount is zeroed only for excluded document types; the
            ' standard-mask rules below are skipped.
            If IsklRabatTipDok(MojDokr.Sifra_dok) Then MatStavki.PostaviRabat(0)

        ElseIf bTipMaska = TipoviMaskaDokr.Standarden Then
            '-----ostav vo IF , zatoa sto ne e siguren/ja napravi odredena sostojba koga bukvalno ne treba da se napolni---
            '----- dodadeno 13.09.2005--- kako uslov za predlog rabat 
            If RabatOdKom = "D" OrElse PredlOdNivo.IndexOf("R") >= 0 Then
                '---- vo ipak vo slucaj da cela stavka ide smatram deka e logicno da ja otseceme stavka ----
                If MojDokr.Sifra_Za = "1" AndAlso RabatOdPodgr <> "D" Then
                    '---stravi cisto rabat vo slucaj bez rab.po pod.gr.
                    If IsklRabatTipDok(MojDokr.Sifra_dok) Then
                        MatStavki.PostaviRabat(0)
                    Else
						MatStavki.PostaviRabat(MojDokr.Uces)
                    End If

                End If
            End If
            '---- dodadeno 04.04.06 vo slucaj da se nosi postavka od parametri kako prednaselena
            If MojDokr.Sifra_Za = "1" Then
                If SpecRabatMod = "D" OrElse SpecRabatMod = "F" OrElse SpecRabatMod = "2" Then MatStavki.SiteOdrSpecRabat(SpecRabatMod)
            End If

        End If


        '--- ispravi komercijalni uslovi ---
        If RabatOgrPodgrIma = True Then
            ' Subgroup discount limits are applied last, after every other discount step.
            MatStavki.PostaviRabatPaziPodgr()
        End If

        ' Focus goes to the date field once items are loaded.
        Me.ActiveControl = Me.txtDatum_dok

    End Sub


End Class
