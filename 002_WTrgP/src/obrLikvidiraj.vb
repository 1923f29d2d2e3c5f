' Closes a selected financial document against a new counter document and saves a further document
' built from the form, with all saves in one SQL transaction. The user enters org unit, document
' code and number. The Validated handler of each of these key fields calls PopolniOdPrvicenDok,
' which loads that document and pre-fills customer, amounts, taxes, account and order number. It
' sets AnIDKnig when a counter document with code SifDokKontra already exists. IzvrsiObrabotka
' then creates the counter document only while AnIDKnig is 0, and always saves a document with
' code SifDokKnig. PresmOsnovici and PresmDospevanje keep the derived tax bases, term and due date
' in step as fields are validated.
Imports System.Data.SqlClient

Partial Public Class obrLikvidiraj
	
	''' <summary>
	''' Source document code: BlanKlucevi puts it back after each run, and when the entered code
	''' equals it the account and order come from the SifDokKnig defaults instead of the loaded
	''' document.
	''' </summary>
	Dim SifDokPrv As String = "22"
	''' <summary>
	''' Code of the counter document created by IzvrsiObrabotka and looked up by PopolniOdPrvicenDok
	''' under the same org unit and number.
	''' </summary>
	Dim SifDokKontra As String = "112"
	
	''' <summary>
	''' Code of the document IzvrsiObrabotka saves on every run; DrugoLoad reads its type record for
	''' the default account and order type.
	''' </summary>
	Dim SifDokKnig As String = "212"
	Dim DefKtoKnig As String
	''' <summary>
	''' Fallback order type, kept when DrugoLoad cannot load the type record of SifDokKnig.
	''' </summary>
	Dim DefSifNalKnig As String = "92"
	''' <summary>
	''' Set by VidiNalog in DrugoLoad and by txtBrNal_Validated; "0" means no open, unbooked order
	''' was found.
	''' </summary>
	Dim TekBrNalKnig As String 'broj na nalog za prvicniot dokument
	''' <summary>
	''' Nonzero means pre-fill found an existing counter document, so IzvrsiObrabotka skips creating
	''' one; BrisiPolinja resets it to 0 so a value from an earlier document is not reused.
	''' </summary>
	Dim AnIDKnig As Integer

    Sub New(ByVal AktMoznost As String)
		
		MyBase.New("", AktMoznost)

		'This call is required by the Windows Form Designer.
		InitializeComponent()
		
		'Add any initialization after the InitializeComponent() call
		
	End Sub

	Protected Overrides Function ImeObrabotka() As String
		Return "LIKVIDIRAWE"
	End Function

	Protected Overrides Function ImaDodOpc() As Boolean
		Return False
	End Function
	
	'Kreira kontrolen panel za unos na kriteriumi za obrabotka
	Protected Overrides Sub NacrtajEkran()
		GreskaProv.ContainerControl = Me
		OpstiPodatociForma("meni-otvkniz", TocnaVisina(), TekProm.fontTekNum, 9, 880)
		SetirajParamForma(TekProm.TipoviMaski.Gusta)
		
		' The key fields go in the first group, and the loaded document's read-only values beside
		' their editable fields in the second; each NovGroup is closed by ZavrsiGroup(600).
		NovContainer(pnlLev)
		NovGroup(grboxOsn)
		
		DodPoleOpis("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
		DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 20)
		DodPole("m-brdok", 6, lblBrDokOd, txtBrDok)
		ZavrsiGroup(600)
		
		NovGroup(grboxDrPod)
		DodPole("komint", 10, lblSifKom, lblStKomint)
		DodPoleDesnoTxt(1, 10, lblSifKom, txtSifKom)
		DodPoleDesnoTxt(2, 10, lblSifKom, lblImeKom)
		DodPole("m-iznos", 10, lblIznos, lblStIznos)
		DodPoleDesnoTxt(1, 10, lblIznos, txtIznos)
		DodPole("m-danok1", 10, lblDDV1, lblStDanok1)
		DodPoleDesnoTxt(1, 10, lblDDV1, txtDDV1)
		DodPoleDesnoTxt(2, 10, lblDDV1, lblOsn1)
		DodPole("m-danok2", 10, lblDDV2, lblStDanok2)
		DodPoleDesnoTxt(1, 10, lblDDV2, txtDDV2)
		DodPoleDesnoTxt(2, 10, lblDDV2, lblOsn2)
		DodPole("m-bezdanok", 10, lblNeodanocen, lblND)
		DodPole("m-datdok", 10, lblDatDok, lblStDatum)
		DodPoleDesnoTxt(1, 10, lblDatDok, txtDatDok)
		DodPole("m-rok", 3, lblRok, txtRok)
		DodPoleDesno("m-datdosp", 10, lblDatDosp, txtDatDosp)
		DodPole("m-extbrdok", 20, lblExtBrDok, txtExtBrDok)
		DodPoleOpis("m-kto", 7, lblKto, txtKto, lblImeKto, 30)
		DodPole("m-brnal", 6, lblBrNal, txtBrNal)
		DodPoleDesnoTxt(1, 3, lblBrNal, lblTipN)	
		DodPoleDesnoTxt(2, 3, lblBrNal, lblTipNal)
		ZavrsiGroup(600)
		
		NovContainer(Me.pnlDesen)
		DefContainer()
		
	End Sub
	
	Protected Overrides Sub DrugoLoad()
        ' Moves the message area down by 90 and shortens it by 90, so its bottom edge stays where
        ' it was.
        With TekstPoraki
            .Font = New Font(TekProm.fontTekNum, 9)
            .Top = .Top + 90
            .Height = .Height - 90
        End With
        Me.Width = Me.Width + 220
        grboxDrPod.Width = grboxDrPod.Width + 30
        lblImeKom.Width = lblImeKom.Width + 30
        ' Lines the editable fields up with txtSifKom so all editable values sit in one column.
        txtExtBrDok.Left = txtSifKom.Left
        txtKto.Left = txtSifKom.Left
        lblImeKto.Left = lblImeKom.Left
        txtRok.Left = txtSifKom.Left
        txtBrNal.Left = txtSifKom.Left
        'teskst za tipnal
        lblTipN.Text = resTek.GetStrRob("m-tip")
        ' The order type caption and value follow the order number, 20 units apart.
        lblTipN.Left = txtBrNal.Left + txtBrNal.Width + 20
        lblTipNal.Left = lblTipN.Left + lblTipN.Width + 20
		
		lblDatDosp.Left = lblDatDosp.Left + 12
        lblDatDosp.Width = lblDatDosp.Width - 12
        lblNeodanocen.Left = txtSifKom.Left
        lblND.Left = lblImeKom.Left

        'Setiranje na osnovni vrednosti za nalozi i konto
        Dim GrK As Greski
        ' On success the default account is the first account of the SifDokKnig type and the order
        ' type comes from that record; on failure DefKtoKnig stays unset and DefSifNalKnig keeps
        ' "92".
        Dim TDok As New BazaTipDok
        With TDok
            If .Podigni(SifDokKnig, PodigniOpcii.Postoecki, GrK) Then
                DefKtoKnig = BazaTipDok.PrvoKonto(SifDokKnig)
                DefSifNalKnig = .Sifra_Nal.ToString
            End If
        End With
        ' Runs after the type lookup so the proposed number belongs to the final order type.
        TekBrNalKnig = VidiNalog(DefSifNalKnig)

		Me.ActiveControl = txtOrgEd

	End Sub
	
	Protected Overrides Function TocnaVisina() As Integer
		'Visinata na formata mora da se prilagodi vo ovoj event
		Return 580
	End Function
	
	
	Protected Overrides Sub IzvrsiObrabotka()
        Dim grPor As Greski
        Dim objFin, objFin2, objFin3 As BazaFinDok
        Dim USifDok As Boolean = False
        objFin2 = New BazaFinDok
        objFin3 = New BazaFinDok
        objFin = New BazaFinDok
        Dim StavZatv(0) As FinZatv
		Dim t As SqlTransaction
		
        ' Counter document path, taken only when pre-fill found no existing counter document.
        If AnIDKnig = 0 Then
            With objFin2
                .Sifra_OE = txtOrgEd.Text
                .Sifra_Dok = txtSifDok.Text
                .Broj_dok = txtBrDok.Text
                ' The code relies on SostObj reflecting the record for the keys just set; if the
                ' original does not exist, nothing is saved.
                If .SostObj <> SostDataObj.DefiniranOdBaza Then
                    TekstPoraki.Text = UnvFormat.OeDokBroj(txtOrgEd.Text, txtSifDok.Text, txtBrDok.Text) & resTek.GetStrRob("nepostoi")
                    TekstPoraki.BackColor = Color.Red
                    Exit Sub
                End If
                ' A document that already has payment amounts is refused here; it is handled only
                ' when pre-fill found its counter document.
                If .PlatDolzi <> 0 Or .PlatPobar <> 0 Then
                    TekstPoraki.Text = UnvFormat.OeDokBroj(txtOrgEd.Text, txtSifDok.Text, txtBrDok.Text) & resTek.GetStrRob("delzatv")
                    TekstPoraki.BackColor = Color.Red
                    Exit Sub
                End If
                ' One closure item ties the counter document to the original by AnID for the full
                ' amount, e.g. Dolzi 1180 and Pobaruva 0 give IznZaZatv 1180.
                StavZatv(0).AnID = .AnID
                StavZatv(0).IznZaZatv = .Dolzi + .Pobaruva
            End With

            With objFin3
                .Sifra_OE = txtOrgEd.Text
                .Sifra_Dok = SifDokKontra
                .Broj_dok = txtBrDok.Text
                ' The counter document must not exist yet; otherwise the "postoi" message is shown
                ' and nothing is saved.
                If .SostObj = SostDataObj.DefiniranNov Then
                    .Kto = objFin2.Kto
                    .Sifra_Kup = objFin2.Sifra_Kup
                    .Datum_Dok = txtDatDok.Value
                    .Broj_Nal = Konv.TxtVoInt(txtBrNal.Text)
                    .Danok1 = objFin2.Danok1
                    .Danok2 = objFin2.Danok2
                    ' Debit and credit are swapped so the counter document offsets the original;
                    ' with the example above it gets Dolzi 0 and Pobaruva 1180.
                    .Dolzi = objFin2.Pobaruva
                    .Pobaruva = objFin2.Dolzi
                    .StavkiZatv = StavZatv
                Else
                    TekstPoraki.Text = UnvFormat.OeDokBroj(txtOrgEd.Text, SifDokKontra, txtBrDok.Text) & resTek.GetStrRob("postoi")
                    TekstPoraki.BackColor = Color.Red
                    Exit Sub
                End If
            End With
        End If

		With objFin
            .Sifra_OE = txtOrgEd.Text
            .Sifra_Dok = SifDokKnig
            .Broj_dok = txtBrDok.Text
            ' This comparison must run before the form values below overwrite Sifra_Kup and Kto;
            ' if an existing document is given another customer or account, its closure items are
            ' dropped.
            If .SostObj = SostDataObj.DefiniranOdBaza Then
                If .Sifra_Kup <> txtSifKom.Text Or .Kto.Trim <> txtKto.Text.Trim Then
                    .StavkiZatv = Nothing
                End If
            End If
            .Broj_Nal = Konv.TxtVoInt(txtBrNal.Text)
            .Sifra_Kup = txtSifKom.Text
            .Datum_Dok = txtDatDok.Value
            .Rok = Konv.TxtVoInt(txtRok.Text)
            .Brojdok = txtExtBrDok.Text
            .Kto = txtKto.Text
            .IznosPoNovo = Konv.TxtVoDec(txtIznos.Text)
            .Danok1 = Konv.TxtVoDec(txtDDV1.Text)
            .Danok2 = Konv.TxtVoDec(txtDDV2.Text)
        End With

		
		' The saves share one transaction, so either all of them commit or none do.
		Try
			t = cn.BeginTransaction
			' Set only after BeginTransaction succeeds, so the Catch rolls back only a transaction
			' that really exists.
			USifDok = True
            If AnIDKnig = 0 Then
                objFin2.Zacuvaj(grPor, t)
                objFin3.Zacuvaj(grPor, t)
            End If
			objFin.Zacuvaj(grPor, t)
			t.Commit()
			USifDok = False
		Catch e As Exception
			If USifDok Then
				t.Rollback()
			End If
			USifDok = False
			' Appends the error to any message already shown instead of replacing it.
			TekstPoraki.Text &= resTek.GetStrRob("neuspesno") & vbCrLf & e.Message
			TekstPoraki.BackColor = Color.Red
			Exit Sub
		End Try

        ' On success every field, including account and order number, is cleared and the keys are
        ' reset for the next document.
        BrisiPolinja(True)
        BlanKlucevi()
        TekstPoraki.Text = resTek.GetStrRob("uspesno")
        TekstPoraki.ResetBackColor()

    End Sub

    Private Sub PopolniOdPrvicenDok()
        ' Returns until all three keys are filled, so leaving the first key fields does nothing.
        If txtOrgEd.Text = "" Or txtSifDok.Text = "" Or txtBrDok.Text = "" Then Return
        ' Keeps account and order number, which the branches below may still overwrite.
        BrisiPolinja(False)

        Dim grNul As Greski
        Dim OEDok As New BazaFinDok
        With OEDok
            .Sifra_OE = txtOrgEd.Text
            .Sifra_Dok = txtSifDok.Text
            .Broj_dok = txtBrDok.Text
            If .SostObj = SostDataObj.DefiniranOdBaza Then
                lblStKomint.Text = .Sifra_Kup & " "
                Dim BazaK As New BazaKomint
                If BazaK.Podigni(.Sifra_Kup, PodigniOpcii.Postoecki, grNul) Then
                    lblStKomint.Text &= BazaK.ImeKup
                End If
                lblStIznos.Text = Format(.Dolzi + .Pobaruva, "###,###,###.00")
                lblStDanok1.Text = Format(.Danok1, "###,###,###.00")
                lblStDanok2.Text = Format(.Danok2, "###,###,###.00")
                lblStDatum.Text = Format(.Datum_Dok, "dd/MM/yyyy")
                txtSifKom.Text = .Sifra_Kup
                txtIznos.Text = lblStIznos.Text
                txtDDV1.Text = lblStDanok1.Text
                txtDDV2.Text = lblStDanok2.Text
                ' For the source code the account, order number and order type come from the
                ' defaults prepared in DrugoLoad and txtBrNal_Validated.
                If txtSifDok.Text = SifDokPrv Then
                    txtKto.Text = DefKtoKnig
                    txtBrNal.Text = TekBrNalKnig
                    lblTipNal.Text = DefSifNalKnig
                Else
                    txtKto.Text = .bTDKoeKto
                    txtBrNal.Text = .Broj_Nal.ToString
                    lblTipNal.Text = .Sifra_Nal
                End If
            End If
            ' A document with payment amounts is reset and reloaded as the counter document with
            ' the same org unit and number.
            If .PlatDolzi <> 0 Or .PlatPobar <> 0 Then
                .Odnovo()
                .Sifra_OE = txtOrgEd.Text
                .Sifra_Dok = SifDokKontra
                .Broj_dok = txtBrDok.Text
                If .SostObj = SostDataObj.DefiniranOdBaza Then
                    ' For "F", a message is shown, the keys are cleared and the method exits
                    ' before AnIDKnig is set and before the bases are recomputed.
                    If .Odnadvor = "F" Then
                        Msg.Por("proknizan")
                        BlanKlucevi()
                        Exit Sub
                    End If
                    ' The values then come from the existing counter document, and a nonzero
                    ' AnIDKnig makes IzvrsiObrabotka save only the SifDokKnig document.
                    AnIDKnig = .AnID
                    txtSifKom.Text = .Sifra_Kup
                    txtIznos.Text = Format(.Dolzi + .Pobaruva, "###,###,###.00")
                    txtDDV1.Text = Format(.Danok1, "###,###,###.00")
                    txtDDV2.Text = Format(.Danok2, "###,###,###.00")
                    txtDatDok.Value = .Datum_Dok
                    txtRok.Text = .Rok.ToString
                    ' Runs after the date and term are set, so the due date is derived from them.
                    PresmDospevanje(True)
                    txtKto.Text = .Kto
                    txtBrNal.Text = .Broj_Nal.ToString
                End If
            End If
        End With
        PresmOsnovici()
    End Sub

    Private Sub BrisiPolinja(ByVal IDef As Boolean)
        TekstPoraki.Text = ""
        lblStKomint.Text = "" : lblStIznos.Text = "" : lblStDanok1.Text = "" : lblStDanok2.Text = "" : lblStDatum.Text = ""
        AnIDKnig = 0
        txtSifKom.Text = "" : lblImeKom.Text = "" : txtIznos.Text = "" : txtDDV1.Text = "" : lblOsn1.Text = "" : txtDDV2.Text = "" : lblOsn2.Text = ""
        txtRok.Text = "" : txtExtBrDok.Text = ""
        ' In a single-line If both statements after Then belong to it, so account and order number
        ' are kept when IDef is False.
        If IDef Then txtKto.Text = "" : txtBrNal.Text = ""
    End Sub

    Private Sub BlanKlucevi()
        txtOrgEd.Text = ""
        txtSifDok.Text = SifDokPrv
        txtBrDok.Text = ""
    End Sub

    ''' <summary>
    ''' Base1 is DDV1 divided by 0.18 and Base2 is DDV2 divided by 0.05; the untaxed part is the
    ''' total minus both bases and both taxes, e.g. total 1300, DDV1 180, DDV2 0 gives base 1000 and
    ''' untaxed 1300 - 1000 - 180 = 120.
    ''' </summary>
    Private Sub PresmOsnovici()
        Dim Neodanoceno As Decimal
        Dim IznosDDV1 As Decimal = Konv.TxtVoDec(txtDDV1.Text)
        Dim IznosDDV2 As Decimal = Konv.TxtVoDec(txtDDV2.Text)
        Dim Osnovica, Osnovica2 As Decimal
        Dim IznosDok As Decimal = Konv.TxtVoDec(txtIznos.Text)

        Neodanoceno = CDec(CDbl(IznosDok) - (CDbl(IznosDDV1) / 0.18 + CDbl(IznosDDV2) / 0.05) - CDbl(IznosDDV1) - CDbl(IznosDDV2))
        ' A remainder under 10 either way counts as rounding, e.g. total 110 with DDV2 5 gives 110
        ' - 100 - 5 = 5, shown as 0.
        If Math.Abs(Neodanoceno) < 10 Then Neodanoceno = 0
        Neodanoceno = Math.Round(Neodanoceno, 2)
        lblND.Text = CStr(Neodanoceno)
        Osnovica = CDec(Math.Round(CDbl(IznosDDV1) / 0.18, 2))
        Osnovica2 = CDec(Math.Round(CDbl(IznosDDV2) / 0.05, 2))
        lblOsn1.Text = CStr(Osnovica)
        lblOsn2.Text = CStr(Osnovica2)
    End Sub

    'var PresmDatum znaci smer na presmetka True -> DatDosp, False -> rok
    Private Sub PresmDospevanje(ByVal PresmDatum As Boolean)
        If PresmDatum Then
            ' Adds the term in days to the document date, e.g. Rok 30 sets the due date 30 days
            ' after it.
            txtDatDosp.Value = DateAdd(DateInterval.Day, Konv.TxtVoDouble(txtRok.Text), txtDatDok.Value)
        Else
            ' Reverse direction: a due date 45 days after the document date sets Rok to "45", and
            ' an earlier due date gives a negative term.
            txtRok.Text = CStr(DateDiff(DateInterval.Day, txtDatDok.Value, txtDatDosp.Value))
        End If
    End Sub

    'Funkcija sto go vraka sledniot broj na nalog ako BrNalog="" ili predlog na naredniot nalog
    Public Function VidiNalog(ByVal SifNal As String, Optional ByVal BrNalog As String = "") As String
        Dim bnal As New BazaBrNal, nal As New BazaNalozi
        Dim grP As Greski
        ' With no usable number, the stored number for this order type is taken, or "1" when there
        ' is none.
        If Konv.TxtVoInt(BrNalog) = 0 Then
            With bnal
                .Sifra_Nal = SifNal
                If .Podigni(True, PodigniOpcii.Postoecki, grP) Then
                    BrNalog = CStr(.Broj_nal)
                Else
                    BrNalog = "1"
                End If
            End With
        End If
        ' The number, proposed or given, must match an existing order that is not booked ("D");
        ' otherwise "0" is returned with a message.
        With nal
            .Sifra_Nal = SifNal
            .Broj_Nal = Convert.ToInt32(BrNalog)
            If Not .Podigni(True, PodigniOpcii.Postoecki, grP) Then
                BrNalog = "0"
                TekstPoraki.Text = resTek.GetStrRob("otvorinal")
            ElseIf .Sts_kniz = "D" Then
                ' The message is built before BrNalog becomes "0", so it names the rejected
                ' number.
                TekstPoraki.Text = resTek.GetStrRob("proknal") & BrNalog.ToString
                BrNalog = "0"
            End If
        End With
        Return BrNalog
    End Function

    ''' <summary>
    ''' Each key field reruns pre-fill; it acts only once all three keys are filled.
    ''' </summary>
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        PopolniOdPrvicenDok()
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        PopolniOdPrvicenDok()
    End Sub

    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        PopolniOdPrvicenDok()
    End Sub

    Private Sub txtBrNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrNal.Validated
        Dim Nal As String
        ' The typed number is passed on and checked; with no number typed, the next number for the
        ' type is looked up. A result of 0 marks the field with the error.
        Nal = VidiNalog(lblTipNal.Text, txtBrNal.Text)
        If Konv.TxtVoInt(Nal) = 0 Then
            txtBrNal.Text = "0"
            GreskaProv.SetError(txtBrNal, resTek.GetStrRob("otvorinal"))
        Else
            GreskaProv.SetError(txtBrNal, "")
            ' Remembered so later documents with the source code get this order number in
            ' pre-fill.
            If txtSifDok.Text = SifDokPrv Then TekBrNalKnig = txtBrNal.Text
        End If

    End Sub

    ''' <summary>
    ''' Term and due date are kept in step in opposite directions, depending on which field the user
    ''' edited.
    ''' </summary>
    Private Sub txtRok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRok.Validated
        PresmDospevanje(True)
    End Sub

    Private Sub txtDatDosp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDosp.Validated
        PresmDospevanje(False)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim StMen(3) As String
        StMen(0) = "a-kartkup"
        StMen(1) = "a-kartdob"
        StMen(2) = "a-analfindok"
        StMen(3) = "a-barajdok"
        Return StMen
    End Function

    ''' <summary>
    ''' Any change to the total or a tax amount re-derives the bases and the untaxed part.
    ''' </summary>
    Private Sub txtIznos_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIznos.Validated
        PresmOsnovici()
    End Sub

    Private Sub txtDDV1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDDV1.Validated
        PresmOsnovici()
    End Sub

    Private Sub txtDDV2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDDV2.Validated
        PresmOsnovici()
    End Sub

End Class
