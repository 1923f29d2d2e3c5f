' Extends the document entry form MaskDokr with actions that fill, move through and finish a
' document held in MojDokr. Most actions first check MojDokr.SostObj: taking an order or a plan
' needs a document that exists but was not loaded from the database. A chosen order is handed to
' CistoPrevOdProfra. A weekly plan becomes a new item array, and then price and discount rules are
' applied through MatStavki in a fixed order. Navigation keeps the last unit, type and number in
' bPosledenOeDokBroj, which SetPoslOeDokBroj and HandleNavig share. Other handlers compose the
' closing text, check loyalty points and run the margin and markup dialogs.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient

Partial Public Class MaskDokr
	Inherits WTrgP.MaskOpst
	

    ''' <summary>
    ''' bTipMaska is compared only with Standarden here; only that mask type runs the customer and
    ''' special discount rules in PrevzOdPlanPer.
    ''' </summary>
    Public Enum TipoviMaskaDokr
        Standarden
        NaMalo
        IzlFriFix
        FixDrgFri
        VlzFri
        Prodavnica
    End Enum

    'otvoranje na predhoden nevraten lager nalog
    Private Sub cmdPrikNar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrikNar.Click
        Dim MNar As frmMatic
        Dim lNar_Id As Integer
        Dim BrNar As String
        Dim SifNar As String
        Dim SifKoi As String
        Dim cmdSoc As SqlCommand
        Dim cmdP As SqlCommand
        Dim rsP As SqlDataReader
        Dim Koi_TipNar As String
        Dim Pamt As String
        Dim BrojDanaOdnazad As Integer
        Dim bSifOE As String

        ' The two guards leave only a document that is defined but not loaded from the database; a
        ' loaded or undefined document gets a message and nothing is searched.
        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("prevznovdok")
            Exit Sub
        ElseIf MojDokr.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok")
            Exit Sub
        End If
        Pamt = ""
        ' Default search: no order-type filter and a window reaching 4 days back.
        BrojDanaOdnazad = -4
        ' For document type "4" in unit "101" with DM5 set to "D", the window widens to 21 days
        ' and order type "26" is filtered.
        If TekParam.DM5 = "D" AndAlso _
                MojDokr.Sifra_dok = "4" AndAlso MojDokr.Sifra_oe = "101" Then
            Pamt = "26"
            BrojDanaOdnazad = -21
        End If
        Koi_TipNar = TekParam.ZemiStr("Koi_TipNar_F7").Trim
        ' A non-blank Koi_TipNar_F7 parameter replaces Pamt, including the "26" set above; e.g. "
        ' 12 " is trimmed and sent as "12".
        If Koi_TipNar.Trim <> "" Then Pamt = Koi_TipNar

        cmdSoc = New SqlCommand
        With cmdSoc
            .Connection = cn
            .CommandType = 4
            .CommandText = "sp_PreglNarKratok"
            .Parameters.Clear()
            ' For Sifra_Za "3" with a receiving unit typed in, orders are searched for that unit
            ' instead of the document's own unit.
            If MojDokr.Sifra_Za = "3" AndAlso txtSifra_prim.Text <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", txtSifra_prim.Text))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", txtSifra_oe.Text))
            End If
            ' An empty type goes to the procedure as DBNull, not as an empty string.
            If Pamt = "" Then
                .Parameters.Add(New SqlParameter("@Koi_TipNar", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_TipNar", Pamt))
            End If
            ' The window runs from today minus the lookback up to today; on the 10th with the
            ' default -4 it covers the 6th to the 10th.
            .Parameters.Add(New SqlParameter("@Datum_Od", Date.Today.AddDays(BrojDanaOdnazad)))
            .Parameters.Add(New SqlParameter("@Datum_Do", Date.Today))
            ' @Realiz is added only when cmdPrikNarSamoNerealiz is "N"; otherwise the procedure
            ' gets no such parameter.
            If cmdPrikNarSamoNerealiz = "N" Then
                .Parameters.Add(New SqlParameter("@Realiz", "N"))
            End If
        End With
        ' The prepared command is not executed here; it goes to the frmMatic picker, which is
        ' shown modally.
        MNar = New frmMatic("NARACKI", cmdSoc)
        MNar.ShowDialog()
        If Not MNar.NarednaForma Is Nothing Then
            oForm.ActiveControl = MNar.NarednaForma
        End If
        ' The chosen code is read before the picker is closed and disposed; an empty code means
        ' nothing was chosen and the method ends.
        SifKoi = MNar.Sifra
        MNar.Close()
        MNar.Dispose()

        If SifKoi <> "" Then
            lNar_Id = Konv.TxtVoInt(SifKoi)
            cmdP = New SqlCommand
            Try
                With cmdP
                    .Connection = cn
                    .CommandType = 4
                    .CommandText = "sp_PodigniNarackiSkrSoID"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@NarID", lNar_Id))
                    rsP = .ExecuteReader
                End With
                ' Only the first row is used. With no row the reader is closed and the order is
                ' not loaded.
                If rsP.Read = True Then
                    bSifOE = Konv.ObjVoStr(rsP("Sifra_OE"))
                    BrNar = Konv.ObjVoStr(rsP("Sifra_Nar"))
                    ' The columns go out crossed against the names: Sifra_Nar into BrNar and
                    ' Broj_Nar into SifNar, and they are passed to CistoPrevOdProfra in that
                    ' order.
                    SifNar = Konv.ObjVoStr(rsP("Broj_Nar"))
                Else
                    rsP.Close()
                    Exit Sub
                End If
                rsP.Close()
            Catch exO As Exception
                Try
                    rsP.Close()
                Catch exI As Exception
                End Try
                MessageBox.Show(exO.Message)
                Exit Sub
            End Try
            CistoPrevOdProfra(bSifOE, BrNar, SifNar, False, "", Nothing, Nothing)
        End If

    End Sub

    Private Sub PodigniClenoviGrupaVrziMagcPriem()
        Dim oGrOrg As New BazaGrOrg
        Dim oGreski As Greski
        With oGrOrg
            ' Only a successful load replaces acVrziNekoiOrgEdLista; after a failure it keeps its
            ' earlier value.
            If .Podigni(TekParam.VrziNekojaCGrupa, PodigniOpcii.Postoecki, oGreski) = True Then
                acVrziNekoiOrgEdLista = .OrgEdinici
            End If
        End With
    End Sub

    Private Sub txtBroj_dok_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBroj_dok.KeyDown
        ' F12 fills the number only when both the unit and the document type boxes are non-blank.
        If e.KeyCode = Keys.F12 AndAlso txtSifra_oe.Text.Trim <> "" AndAlso txtSifra_dok.Text.Trim <> "" Then
            txtBroj_dok.Text = UnvPreglBrDok.PreglBrDok(txtSifra_oe.Text, txtSifra_dok.Text)
        End If
    End Sub
	
	
	Public Overrides Sub PoDisposeSredi()
		' The form that opened this one, if known, is brought back to the front.
		If Not bPovikanOdForm Is Nothing Then
			bPovikanOdForm.Activate()
		End If
	End Sub
	
	Private Sub CistKor()
		
		' Runs only for KorVoDokr "D" or "2". The dialog starts with the current bSifKor, and
		' whatever txtKor holds after it closes becomes bSifKor, Sifra_Kor and the preceding text
		' shown in SlobTekstG.
		If TekParam.KorVoDokr = "D" OrElse TekParam.KorVoDokr = "2" Then
            With New NorrelorKojKor("a-qwe", bSifKor)
                .ShowDialog()
                bSifKor = .txtKor.Text
                MojDokr.Sifra_Kor = bSifKor
                MojDokr.TekstPred = MaskProd.SpoiDetaliZaKorisnik("", bSifKor)
                SlobTekstG.Text = MojDokr.TekstPred
            End With
		End If
		
	End Sub

	Private Sub btnKorVoSka_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKorVoSka.Click
        CistKor()
	End Sub
	
	
	Protected Overrides Sub DrugoSrabotiPoPec()
		' AndAlso short-circuits, so the user is asked only for a document loaded from the
		' database with Mark_0_Vo_Pec_Dok set to "D"; only a Yes marks it through Mark_0_Pec_Dok.
		If bBeseSostObj = SostDataObj.DefiniranOdBaza AndAlso _
		Mark_0_Vo_Pec_Dok = "D" AndAlso _
		Msg.Norrelor("mark-za-povt-pec", DaNe.Ne, True) = True Then
			With MojDokr
                UnvMater.Mark_0_Pec_Dok(.Sifra_oe, .Sifra_dok, .Broj_dok)
			End With
		End If
	End Sub
	
	Private Sub SetPoslOeDokBroj()
		' Only a defined document updates the stored key, so an undefined one leaves the last key
		' for HandleNavig unchanged.
		If MojDokr.SostObj = SostDataObj.DefiniranNov OrElse _
		MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
			bPosledenOeDokBroj.Sifra_OE = Konv.TxtVoInt(MojDokr.Sifra_oe)
			bPosledenOeDokBroj.Sifra_Dok = Konv.TxtVoInt(MojDokr.Sifra_dok)
			bPosledenOeDokBroj.Broj_dok = Konv.TxtVoInt(MojDokr.Broj_dok)
		End If
	End Sub
	
	Protected Overrides Sub HandleNavig(ByVal KonKade As String)
		Dim Rez As OeDokBroj
		
		' If any part of the stored key is zero, all three parts are rebuilt from the current
		' document; blank unit and type default to 1 and a blank number to 0, so an empty document
		' starts from (1, 1, 0).
		If bPosledenOeDokBroj.Sifra_OE = 0 OrElse bPosledenOeDokBroj.Sifra_Dok = 0 OrElse bPosledenOeDokBroj.Broj_dok = 0 Then
			If MojDokr.Sifra_oe <> "" Then
				bPosledenOeDokBroj.Sifra_OE = Konv.ObjVoInt(MojDokr.Sifra_oe)
			Else
				bPosledenOeDokBroj.Sifra_OE = 1
			End If
			If MojDokr.Sifra_dok <> "" Then
				bPosledenOeDokBroj.Sifra_Dok = Konv.ObjVoInt(MojDokr.Sifra_dok)
			Else
				bPosledenOeDokBroj.Sifra_Dok = 1
			End If
			If MojDokr.Broj_dok <> "" Then
				bPosledenOeDokBroj.Broj_dok = Konv.ObjVoInt(MojDokr.Broj_dok)
			Else
				bPosledenOeDokBroj.Broj_dok = 0
			End If
		End If
		
		' Only when DajNavigDok finds a document in direction KonKade is listing mode set and
		' MojDokr reset with Odnovo before its three key fields are assigned; otherwise the
		' document is left unchanged.
		If UnvListajDok.DajNavigDok(KonKade, bPosledenOeDokBroj, Rez) = True Then
			VoModZaListanje = True
			With MojDokr
				.Odnovo()
				.Sifra_oe = Rez.Sifra_OE.ToString
				.Sifra_dok = Rez.Sifra_Dok.ToString
				.Broj_dok = Rez.Broj_dok.ToString
			End With
		End If
	End Sub
	
	Private Sub txtSifra_dok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_dok.Enter
		' The default type StTipDok is suggested on entry only into an empty box and only when
		' PredlOEDokVoDokr is "D".
		If PredlOEDokVoDokr = "D" AndAlso txtSifra_dok.Text.Trim = "" Then
			txtSifra_dok.Text = StTipDok
		End If
	End Sub
	
	Private Sub btnKom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKom.Click
	End Sub
	
	Private Sub txtSerBr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSerBr.Validated
		MojDokr.SerBr = txtSerBr.Text
	End Sub

	Private Sub cmdPrevzOdPlanPer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevzOdPlanPer.Click
		PrevzOdPlanPer()
	End Sub

	Private Sub PrevzOdPlanPer()

        Dim TekDen As Integer
        Dim cmd As SqlCommand
        Dim rs As SqlDataReader
        Dim stavki() As Stavr
        Dim CenaVoSto As String
        Dim tekcena As Decimal
        Dim tekKolic As Decimal
        Dim AltArtSif As String
        Dim Tip As Integer
        Dim Greska As Greski
        Dim cSif_Oe As String
        Dim cSif_Kup As String
        Dim rSif_Obj As String
        Dim bKomint As BazaKomint
        Dim PredvidenaCenaVredi As Boolean

        If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
            Msg.Por("prevznovdok")
            Exit Sub
        ElseIf MojDokr.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok")
            Exit Sub
        End If
        ' For Sifra_Za "3", when Prevz_Mora_Prima is "D", the receiving unit must be entered
        ' before a plan can be taken.
        If MojDokr.Sifra_Za = "3" AndAlso MojDokr.Sifra_prim = "" AndAlso TekParam.ZemiStr("Prevz_Mora_Prima") = "D" Then
            MsgBox("Prvo vnesi org.edinica- prima")
            Exit Sub
        End If

        cSif_Oe = MojDokr.Sifra_oe
        cSif_Kup = MojDokr.Sifra_Kup
        rSif_Obj = MojDokr.Sifra_Obj
        ' DayOfWeek converts to 0 for Sunday through 6 for Saturday; a Wednesday document date
        ' sends 3 as @Den.
        TekDen = txtDatum_dok.Value.DayOfWeek

        ' With no customer on the document, a popup picks a customer and object; cancelling ends
        ' the method. The picked values feed only the query and are not written to MojDokr here.
        If cSif_Kup = "" Then
            With New NasPanelPopUpKomintObj(Me, 0, 0)
                .ShowDialog()
                If .ImaRez = True Then
                    cSif_Kup = .SifKup
                    rSif_Obj = .SifObj
                Else
                    Exit Sub
                End If
            End With
        End If

        ' For Sifra_Za "3" with Znak -1, the plan of the receiving unit is read instead.
        If MojDokr.Sifra_Za = "3" AndAlso MojDokr.Znak = -1 Then
            cSif_Oe = MojDokr.Sifra_prim
        End If

        cmd = New SqlCommand
        With cmd
            .CommandType = 4
            .CommandText = "sp_PregledPlanNaracZaDen"
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oe", cSif_Oe))
            ' The same code as both lower and upper bound limits the plan to one customer.
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", cSif_Kup))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", cSif_Kup))
            ' A blank object is sent as DBNull, otherwise as an integer.
            .Parameters.Add(New SqlParameter("@Sifra_Obj", IIf(rSif_Obj = "", System.DBNull.Value, Konv.ObjVoInt(rSif_Obj))))
            .Parameters.Add(New SqlParameter("@Den", TekDen))
            rs = .ExecuteReader()
        End With

        ' Tip starts at -1 so the first row lands at index 0, and the array grows by one per row;
        ' with no rows stavki stays Nothing, and that is what MojDokr.Stavki receives.
        Tip = -1
        Do While rs.Read
            AltArtSif = rs("Sifra_art").ToString()
            ' The quantity is taken as an absolute value, so a plan row of -5 becomes 5.
            tekKolic = Math.Abs(Konv.ObjVoDec(rs("Kolic")))
            tekcena = Konv.ObjVoDec(rs("DogCena"))
            CenaVoSto = TekParam.Cena1SoDanok
            Tip = Tip + 1
            If Tip = 0 Then
                ReDim stavki(0)
            Else
                ReDim Preserve stavki(Tip)
            End If
            With stavki(Tip)
                .STSifra_Art = AltArtSif
                .STImeArt = Konv.ObjVoStr(rs("ImeArt"))
                .STSEdmera = Konv.ObjVoStr(rs("EdMera"))
                .STPOsn = Konv.ObjVoDec(rs("ProcOsn"))
                .STPTar = Konv.ObjVoStr(rs("Sifra_Tar"))
                .STKolic = tekKolic
                .STUces = 0
                ' The document price and the stock price both take DogCena, and both tax flags
                ' take Cena1SoDanok; the other item fields are cleared.
                .STDokCena = tekcena
                .STMagCena = tekcena
                .STDanDokCena = CenaVoSto
                .STDanMagCena = CenaVoSto
                .STNabCena = 0
                .STKontrSer = ""
                .STAlt_Kolic = 0
                .STDobav = ""
                .STTros = ""
                .STEdMera = ""
                .STSifBoja = ""
                .STimeBoja = ""
                .STSifVelic = ""
                .StImeVelic = ""
            End With
        Loop
        rs.Close()
        MojDokr.Stavki = stavki

        ' Pricing runs as a chain: only the first matching branch applies, and stored predicted
        ' prices take priority over every fixed-price rule below.
        PredvidenaCenaVredi = False
        If MatStavki.PredvidenaCena > 0 OrElse MatStavki.PredvidenaCenaM > 0 Then
            MatStavki.SrediPredvCeni()
            PredvidenaCenaVredi = True
            ' Predicted prices are copied into stock prices only when PredvidenaCena is one past
            ' CeniFixKolku (e.g. 4 when CeniFixKolku is 3), PredvidenaCenaM is 0 and
            ' nar_prevz_pren_magc is "D".
            If MatStavki.PredvidenaCena = TekParam.CeniFixKolku + 1 AndAlso MatStavki.PredvidenaCenaM = 0 AndAlso TekParam.ZemiStr("nar_prevz_pren_magc") = "D" Then
                MatStavki.StaviCeniVoMagCeni()
            End If
        ElseIf MatStavki.TrebaPredlNab(MojDokr) AndAlso MatStavki.TrebaPredlCistoPoGrupaOe(MojDokr) Then
            MatStavki.SrediFixCeniTX(MojDokr.Sifra_oe, False)
            PredvidenaCenaVredi = True
        ElseIf (MojDokr.Sifra_Za = "3" AndAlso MaskDokrStavki.TrebaPredlSpecDok(MojDokr)) OrElse _
        (MatStavki.TrebaPredlNab(MojDokr) AndAlso TekParam.TxOrgOsnProdC <> "") Then
            MatStavki.SrediFixCeniTX("", False)
            PredvidenaCenaVredi = True
        ElseIf MojDokr.Sifra_Za = "3" AndAlso TekParam.PrevzFixcMal > 0 Then
            ' Catalogue prices from option PrevzFixcMal are treated as tax-inclusive, so both tax
            ' boxes are checked.
            MatStavki.StaviFixCenOdKata(TekParam.PrevzFixcMal)
            chkSoDanok.Checked = True
            chkMagSoDanok.Checked = True
            PredvidenaCenaVredi = True
        ElseIf CenaGrupaPredl = "D" Then
            ' The group price is looked up for the receiving unit when Sifra_Za is "3", otherwise
            ' for the document's unit.
            If MojDokr.Sifra_Za = "3" Then
                MatStavki.SrediFixCeniTX(MojDokr.Sifra_prim, True)
            Else
                MatStavki.SrediFixCeniTX(MojDokr.Sifra_oe, True)
            End If
            PredvidenaCenaVredi = True
        End If
        ' Document data is assigned only after prices are set; items are then read back from the
        ' object only if the document is still DefiniranNov.
        CistoMojDokrDodeli("N")
        If NarZabrCenaPrevz = "D" Then
            FaktSamoPoNar = "D"
        End If
        If MojDokr.SostObj = SostDataObj.DefiniranNov Then
            MatStavki.ZemiStavkiOdObj(MojDokr)
        End If

        ' A fixed-price option already chosen is applied again when ForsBTekC is "D";
        ' FiksniCeniResi still asks before changing prices.
        If TekParam.ForsBTekC = "D" AndAlso TekOpcijaFixCena > 0 Then
            FiksniCeniResi(TekOpcijaFixCena)
        End If

        If MojDokr.Sifra_Kup <> "" Then
            bKomint = New BazaKomint
            ' The customer's forced discount is kept in bForsUcesKom only if the customer loads.
            If bKomint.Podigni(MojDokr.Sifra_Kup, PodigniOpcii.Postoecki, Greska) Then
                bForsUcesKom = bKomint.ForsUces
            End If
        End If

        ' With NarPrevzRokUces "D", the only discount change is zero for excluded document types;
        ' otherwise only a Standarden mask applies the customer or special discount rules.
        If NarPrevzRokUces = "D" Then
            If IsklRabatTipDok(MojDokr.Sifra_dok) Then
                MatStavki.PostaviRabat(0)
            End If
        ElseIf bTipMaska = TipoviMaskaDokr.Standarden Then
            If RabatOdKom = "D" OrElse PredlOdNivo.IndexOf("R") >= 0 Then
                ' Customer discount applies only to Sifra_Za "1" when discounts do not come from
                ' subgroups; excluded document types get zero instead.
                If MojDokr.Sifra_Za = "1" AndAlso RabatOdPodgr <> "D" Then
                    If IsklRabatTipDok(MojDokr.Sifra_dok) Then
                        MatStavki.PostaviRabat(0)
                    Else
                        MatStavki.PostaviRabat(MojDokr.Uces)
                    End If
                End If
            End If
            If MojDokr.Sifra_Za = "1" Then
                If SpecRabatMod = "D" OrElse SpecRabatMod = "F" OrElse SpecRabatMod = "2" Then
                    MatStavki.SiteOdrSpecRabat(SpecRabatMod)
                End If
            End If
        End If
        ' Subgroup discount limits apply after every branch above, whatever mask or setting chose
        ' the discount.
        If RabatOgrPodgrIma = True Then
            MatStavki.PostaviRabatPaziPodgr()
        End If


        Me.ActiveControl = txtDatum_dok
    End Sub

	Private Sub cmdOsveziKomercUsl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOsveziKomercUsl.Click
		MatStavki.OsveziOdKomercUsl()
	End Sub
	
    Private Sub DodajBrojStavkiOpis()
        Dim StTekstKraj As String
        Dim izlStavki As Integer

        izlStavki = 0
        ' Both search phrases are the uppercased forms of the lines appended below, so text that
        ' already has them is reset to the type's default first and repeated calls do not stack
        ' lines.
        StTekstKraj = Konv.ObjVoStr(MojDokr.TekstPosle).ToUpper
        If StTekstKraj.IndexOf("ISPORAKA SOGLASNO DOGOVOR") >= 0 OrElse _
            StTekstKraj.IndexOf("SO REDEN BR") >= 0 Then
            SlobTekst.Text = ""
            SlobTekst.DefTekst(txtSifra_dok.Text)
            MojDokr.TekstPosle = SlobTekst.Text
        End If

        StTekstKraj = Konv.ObjVoStr(MojDokr.TekstPosle)
        If Not MojDokr.Stavki Is Nothing Then
            izlStavki = MojDokr.Stavki.Length
            If DokrPopolniBrojStavki = "D" Then
                If StTekstKraj.Trim <> "" Then
                    StTekstKraj = StTekstKraj & vbCrLf
                End If
                ' The count is the item array length with no decimals; 12 items give "Zaklu~no so
                ' reden br.12".
                StTekstKraj = StTekstKraj & "Zaklu~no so reden br." & izlStavki.ToString("0")
            End If
        End If

        If MojDokr.DogBr.Trim <> "" AndAlso _
            DokrPopolniDogovor = "D" Then
            If StTekstKraj.Trim <> "" Then
                StTekstKraj = StTekstKraj & vbCrLf
            End If
            StTekstKraj = StTekstKraj & "Isporaka soglasno Dogovor br." & MojDokr.DogBr.Trim
            With New BazaCenovnikDog
                .Sifra_Kup = MojDokr.Sifra_Kup
                .DogBr = MojDokr.DogBr
                ' The contract start date is appended, as " od " and a short date, only when the
                ' contract record counts as loaded from the database after its customer and number
                ' are set.
                If .SostObj = SostDataObj.DefiniranOdBaza Then
                    StTekstKraj = StTekstKraj & " od " & .PocDatum.ToShortDateString
                End If
            End With
        End If
        SlobTekst.Text = StTekstKraj
        MojDokr.TekstPosle = StTekstKraj
    End Sub

    Private Sub txtVnesPoeni_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVnesPoeni.Validated
        Dim vvvTxtSaldo As Decimal
        Dim vvvTxtVnesPoeni As Decimal

        ' Points are accepted only for VlIzl "I" with a positive Znak; otherwise the entry is
        ' cleared.
        If MojDokr.VlIzl = "I" AndAlso MojDokr.Znak > 0 Then
            vvvTxtSaldo = Konv.TxtVoDec(lbltxtSaldo.Text)
            vvvTxtVnesPoeni = Konv.TxtVoDec(txtVnesPoeni.Text)
            If vvvTxtVnesPoeni > 0 Then
                ' Both checks run independently: with a balance of 400, an entry of 100 fails the
                ' first check, an entry of 450 fails both and shows both messages, and with a
                ' balance of 800 an entry of 900 fails only the second.
                If vvvTxtSaldo < 500 Then
                    Msg.Por("malku-poeni")
                    txtVnesPoeni.Text = ""
                End If
                If vvvTxtSaldo < vvvTxtVnesPoeni Then
                    Msg.Por("neok-poeni")
                    txtVnesPoeni.Text = ""
                End If
            End If
        Else
            txtVnesPoeni.Text = ""
        End If
    End Sub

    Private Sub cmdMargento_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMargento.Click
        ' The margin form opens without blocking, and its VratiNaplateno event is attached after
        ' Show; each click creates a new form and a new handler.
        Dim bObrMarg As New ObrMargento(txtSifra_dok.Text.Trim, txtBroj_dok.Text.Trim, Konv.ObjVoDec(MatStavki.lblNabVr.Text), lblMargVred.Text)
        bObrMarg.StartPosition = FormStartPosition.CenterScreen
        bObrMarg.Show()
        AddHandler bObrMarg.VratiNaplateno, New ObrMargento.VratiNaplatenoEventHandler(AddressOf ZapisiNaplateno)
    End Sub

    Public Sub ZapisiNaplateno(ByVal Vrednost As String)
        ' The returned value is kept both on the document and in the label that
        ' DrugoProveriPonisti checks.
        MojDokr.VoBrNal_Glk = Vrednost
        lblMargVred.Text = Vrednost
    End Sub

    Protected Overrides Function DrugoProveriPonisti() As Boolean
        ' Cancelling a new document that has a margin value needs confirmation; answering No
        ' returns False. Every other case returns True.
        If MojDokr.SostObj = SostDataObj.DefiniranNov Then
            If lblMargVred.Text.Trim <> "" Then
                If Not Msg.Norrelor("marg-poeni-storn", resTek.GetStrRob("prodolzi") & "?", DaNe.Ne) Then
                    DrugoProveriPonisti = False
                    Exit Function
                End If
            End If
        End If
        DrugoProveriPonisti = True
    End Function

    Private Sub txtSifMas_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifMas.Validated
         MojDokr.Sifra_Mas = txtSifMas.Text
    End Sub

    Private Sub cmdMarzaSite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMarzaSite.Click
        CistoMarzaSite()
    End Sub
	
	Private Sub CistoMarzaSite()
		Dim PreCenaMarza As Decimal
        Dim bMargDeci As Decimal
		Dim MargDeci As Integer

        ' The markup dialog runs only on a defined document with Sifra_Za "2".
        If MojDokr.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok")
            Exit Sub
        ElseIf MojDokr.Sifra_Za <> "2" Then
            Msg.Por("neddok")
            Exit Sub
        End If
		
		PreCenaMarza = 0
        bMargDeci = 0
        ' The suggested rounding is 1 decimal in Kosovo and 0 elsewhere; the user can change it in
        ' the dialog.
        If TekParam.DrzavaE = RegSet.Drzavi.Kosovo Then
            bMargDeci = 1
        End If

		With Izbor
			If .Opcii("proc_marza_form", "marza_proc", PreCenaMarza, True, "zaokr-dec", bMargDeci, True) = True Then
                ' The entered decimals are rounded to a whole number, and anything outside 0 to 4
                ' becomes 0, so 2.6 gives 3 and 5 gives 0.
                MargDeci = Konv.ObjVoInt(Math.Round(bMargDeci, 0))
				If MargDeci < 0 OrElse MargDeci > 4 Then
					MargDeci = 0
				End If
                MatStavki.PresmMarzaSite(PreCenaMarza, MargDeci)
                SegaEMarzaSite = True
			End If
		End With
	End Sub
	
    Private Sub FiksniCeniResi(ByVal wTekOpcija As Integer)
        ' The option is stored even when there are no items or the user declines; prices change
        ' only with at least one item and a Yes.
        TekOpcijaFixCena = wTekOpcija
        If MatStavki.ImaBaremEdenArtikl() AndAlso Msg.Norrelor("cena-na-site", DaNe.Ne) Then
            MatStavki.PostaviCena(wTekOpcija)
        End If
    End Sub

End Class
