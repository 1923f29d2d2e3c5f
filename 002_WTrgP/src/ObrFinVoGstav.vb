''' <summary>
''' Turns stored financial documents into posting lines and saves them, one transaction per
''' document, filtered by org unit, order code, document type, document-number range and date range.
''' IzvrsiObrabotka passes the form's values to AzurFinDok. AzurFinDok first calls OdrSifNal, which
''' loads the document types and expands each type's automatic-account rules into one AvtKontOE
''' entry per org unit. It then calls AzurDok, which reads the matching documents for each type and
''' builds their lines through NapraviGStav and DodajGstavkiOdDok. AzurDok posts those lines with
''' SrvGlk.AzStavkaAvt and then updates AnFinDok. The TipoviDok and SAvtKont arrays are shared
''' across these calls, and TipoviDok carries a running line counter. All progress and errors are
''' written to the text box passed in.
''' </summary>
Public Class ObrFinVoGstav

    Private iGreska As Integer

	Public Sub New(ByVal AktMoznost As String)

		MyBase.New("", AktMoznost)

        GreskaProv = New System.Windows.Forms.ErrorProvider
		lblOrgEd = New System.Windows.Forms.Label
		lblImeOrgEd = New System.Windows.Forms.Label
        ' Each TugaSifra code box gets its own name label and the shared GreskaProv, so all three
        ' code fields report errors through one provider.
        txtOrgEd = New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
		lblSifDok = New System.Windows.Forms.Label
		lblImeDok = New System.Windows.Forms.Label
        txtSifDok = New TugaSifra("TipDok", 3, lblImeDok, GreskaProv, True)
		lblSifNal = New System.Windows.Forms.Label
		lblImeNal = New System.Windows.Forms.Label
        txtSifNal = New TugaSifra("TipNal", 3, lblImeNal, GreskaProv, True)
		lblBrDokOd = New System.Windows.Forms.Label
		txtBrDokOd = New NumTextBox(True)
		txtBrDokDo = New NumTextBox(True)
		lblDatOd = New System.Windows.Forms.Label
		txtDatOd = New DatumTextBox
		txtDatDo = New DatumTextBox
		lblBrNal = New System.Windows.Forms.Label
		txtBrNal = New NumTextBox(True)
		lblPrazen = New System.Windows.Forms.Label

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	Protected Overrides Function ImeObrabotka() As String
		Return "FORMIRAWE NALOG VO GLAVNA KNIGA OD FIN.DOKUMENTI"
	End Function

	Protected Overrides Function ImaDodOpc() As Boolean
		Return False
	End Function

	Protected Overrides Sub NacrtajEkran()
		' Ties the error provider to this form so its icons appear beside this form's fields.
		GreskaProv.ContainerControl = Me

        ' TocnaVisina supplies the form height of 450 used here.
        OpstiPodatociForma("meni-azurdok", TocnaVisina, TekProm.fontTekNum, 9, 880)
		SetirajParamForma(TekProm.TipoviMaski.Gusta)
		NovContainer(pnlLev)
		DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
		DodPoleOpisMe("m-SifNal", 3, lblSifNal, txtSifNal, lblImeNal, 10)
		DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 20)
		DodPoleMe("m-brdok", 8, lblBrDokOd, txtBrDokOd)
		' The "to" document number goes on the same row as the "from" field, using lblBrDokOd as
		' its anchor. DrugoLoad relies on this when it extends that label's text to cover both
		' bounds.
		DodPoleMeDesnoTxt(1, 8, lblBrDokOd, txtBrDokDo)
		DodPoleMe("datum", 8, lblDatOd, txtDatOd)
		' The "to" date shares the lblDatOd row in the same way as the document-number pair.
		DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)
		DodLabelaMe("prazen", lblPrazen)
		DodPoleMe("m-brnal", 6, lblBrNal, txtBrNal)
		NovContainer(pnlDesen)
		DefContainer()
	End Sub

	Protected Overrides Sub DrugoLoad()
		' Adds the localized "from - to" wording to the two range labels, because each label sits
		' in front of two text boxes.
		lblBrDokOd.Text &= " " & modPrv.resTek.GetStrRob("od") & " - " & modPrv.resTek.GetStrRob("do")
		lblDatOd.Text &= " " & modPrv.resTek.GetStrRob("od") & " - " & modPrv.resTek.GetStrRob("do")
		With TekstPoraki
            ' Moves the message box down 38 and shrinks it by 33, so it keeps its bottom edge and
            ' clears the extra field rows.
            .Top += 38
            .Height -= 33
		End With
		' Stays read-only until a document type is entered; txtSifDok_Validated then unlocks it.
		' An override order number is therefore only possible when a single type is chosen.
		txtBrNal.ReadOnly = True
        ' Defaults the start date to the first of January of the current year. "01/01" reads the
        ' same in day-first and month-first cultures.
        txtDatOd.Value = Convert.ToDateTime("01/01/" & Convert.ToString(Year(Today)))
        ActiveControl = txtOrgEd

        Me.Width += 100
	End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 450
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
		' When only the lower document number is given, it is copied to the upper bound so one
		' document is selected. For example, from 15 with an empty "to" gives the range 15..15.
		If Konv.TxtVoInt(txtBrDokOd.Text) > 0 And Konv.TxtVoInt(txtBrDokDo.Text) = 0 Then
            txtBrDokDo.Text = txtBrDokOd.Text
		End If

        AzurFinDok(txtOrgEd.Text, txtSifNal.Text, txtSifDok.Text, txtBrDokOd.Text, txtBrDokDo.Text, _
        txtDatOd.Value, txtDatDo.Value, txtBrNal.Text, TekstPoraki)

    End Sub

    ''' <summary>
    ''' Returns False when the document-type or check step refuses to continue, and True once
    ''' AzurDok has run. Per-document failures do not change the result; they are only reported in
    ''' txtZaPoraki.
    ''' </summary>
    Public Shared Function AzurFinDok(ByVal SifOrgEd As String, ByVal OdSifNal As String, ByVal SifDok As String, _
    ByVal BrDokOd As String, ByVal BrDokDo As String, ByVal DatumOd As Date, ByVal DatumDo As Date, _
    ByVal BrNalVo As String, ByVal txtZaPoraki As OpstTextBox) As Boolean
        Dim TipoviDok() As Knizi
        Dim SAvtKont() As AvtKontOE
		Dim VoBrNal As String = ""

		' An override order number is used only if it parses to a positive integer. Otherwise
		' VoBrNal stays empty, and each document keeps its own order number.
		If Konv.TxtVoInt(BrNalVo) > 0 Then
			VoBrNal = BrNalVo.Trim
		End If

		'ova mora da se vrati na kraj
		If OdrSifNal(TipoviDok, SifDok, VoBrNal, txtZaPoraki, SAvtKont) = False Then
			Return False
		End If

		'ovde vo rabota podoleka
		If Proverki() = False Then
			Return False
		End If

        ' TipoviDok and SAvtKont were filled by OdrSifNal above, so this call must come after it.
        AzurDok(TipoviDok, txtZaPoraki, SifOrgEd, BrDokOd, BrDokDo, DatumOd, DatumDo, SAvtKont, OdSifNal, VoBrNal)
        Return True
    End Function

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = cmdKraj
    End Sub

    ''' <summary>
    ''' For each document type, reads its documents through sp_DajFinDokZaGStav, builds their lines
    ''' and posts each document in its own transaction. A failed document is rolled back and does
    ''' not stop the rest. k counts the committed documents of the current type for the summary
    ''' message.
    ''' </summary>
    Private Shared Sub AzurDok(ByRef TipoviDok() As Knizi, ByRef txtZaPor As OpstTextBox, ByRef SifOrgEd As String, ByRef BrDokOd As String, ByRef BrDokDo As String, _
    ByRef DatOd As Date, ByRef DatDo As Date, ByRef SAvtKont() As AvtKontOE, ByVal OdSifNal As String, ByVal VoBrNal As String)
        Dim cmdData As New SqlClient.SqlCommand
        Dim cmdTrans As New SqlClient.SqlCommand
        Dim Trans As SqlClient.SqlTransaction
        Dim drAzur As SqlClient.SqlDataReader
        Dim MojGStav() As GStavki
		Dim MDokFin() As FinDokumenti
		Dim ZaAzurTrans, ImaDok As Boolean
        Dim i, j, k, l, m, n As Integer
		Dim sSQL, sDefZaokr, sDaliDivizii, sDoDivizii, OpcDivizija As String
		Dim MGr As Integer
		Dim ZaAzurKont As Boolean
		Dim BazaAnDok As New BazaFinDok

		ImaDok = False
		' sDoDivizii decides whether a document's division from the stored-procedure row replaces
		' the division on the loaded document. It is ignored, through being cleared, unless
		' DivizSpec is "D" or "T".
		sDoDivizii = TekParam.ZemiStr("DivOdPatZaAzur")
		sDaliDivizii = TekParam.ZemiStr("dalidivizii")

		If TekParam.DivizSpec <> "D" AndAlso TekParam.DivizSpec <> "T" Then
			sDoDivizii = ""
		End If

        OpcDivizija = ""

        ' Division mode precedence: "G" when dalidivizii is "D"; otherwise DivizSpec "D" or "T" is
        ' copied; otherwise empty, which means no division or cost place on any line.
        If sDaliDivizii = "D" Then
            OpcDivizija = "G"
        ElseIf TekParam.DivizSpec = "D" Then
            OpcDivizija = "D"
        ElseIf TekParam.DivizSpec = "T" Then
            OpcDivizija = "T"
        End If

        ' A value of "5" makes ZaokrStavKniz apply Zaokr5 to every amount; any other value leaves
        ' amounts unrounded.
        sDefZaokr = TekParam.ZemiStr("AvtKontZaokr")

        cmdData.Connection = modPrv.cn
        cmdTrans.Connection = modPrv.cn

        MGr = UBound(TipoviDok)
        For i = 0 To MGr

            ' MDokFin starts with 101 slots and grows by 100 whenever the reader passes its upper
            ' bound.
            m = 100
            ReDim MDokFin(m)

            With cmdData
                .Connection = modPrv.cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajFinDokZaGStav"
                .Parameters.Clear()
                ' Empty text filters and numbers below 1 are sent as DBNull, so the stored
                ' procedure receives no value for that filter. The date range is always sent.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", IIf(SifOrgEd = "", DBNull.Value, SifOrgEd)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", IIf(OdSifNal = "", DBNull.Value, OdSifNal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", TipoviDok(i).TipDok))
                .Parameters.Add(New SqlClient.SqlParameter("@BrDokOd", IIf(Konv.TxtVoInt(BrDokOd) < 1, DBNull.Value, BrDokOd)))
                .Parameters.Add(New SqlClient.SqlParameter("@BrDokDo", IIf(Konv.TxtVoInt(BrDokDo) < 1, DBNull.Value, BrDokDo)))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DatOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DatDo))
                drAzur = .ExecuteReader()
            End With

            l = -1
			While drAzur.Read
				l += 1
                If l > m Then
                    m = m + 100
                    ReDim Preserve MDokFin(m)
				End If
                With MDokFin(l)
					.AnID = Convert.ToInt32(drAzur.Item("AnID"))
					.OEDok = Convert.ToString(drAzur.Item("Sifra_OE"))
                    .SifDok = Convert.ToString(drAzur.Item("Sifra_Dok"))
                    .BrDok = Convert.ToString(drAzur.Item("Broj_Dok"))
                    .SifNal = Convert.ToString(drAzur.Item("Sifra_Nal"))
					.BrNal = Convert.ToString(drAzur.Item("Broj_Nal"))
					.Sifra_Pat = Convert.ToString(drAzur.Item("Sifra_Pat"))
					.Sifra_TrosM = Convert.ToString(drAzur.Item("Sifra_TrosM"))
                    .Sifra_Div = Convert.ToString(drAzur.Item("Sifra_Div"))
				End With
            End While

            ' The reader is closed before any document is processed, so the shared connection is
            ' free for the transaction commands below.
            drAzur.Close()

			' Trims the array to the rows actually read. With no rows, l is -1, the array becomes
			' empty and the document loop does not run.
			m = l
			ReDim Preserve MDokFin(m)

			If l > -1 Then
				ImaDok = True
			End If

            k = 0
            For j = 0 To m
				' treba da vidam dali go ima ovoj VID vo tabelata AvtKont
				MojGStav = Nothing

				BazaAnDok.Odnovo()
				' Each document is reloaded in full by its AnID. Documents that do not load as
				' DefiniranOdBaza are skipped without a message.
				BazaAnDok.PodigniSoID(MDokFin(j).AnID)

				If BazaAnDok.SostObj = SostDataObj.DefiniranOdBaza Then

					ZaAzurKont = True

					If OpcDivizija = "D" OrElse OpcDivizija = "T" Then
						If sDoDivizii = "D" OrElse sDoDivizii = "M" Then
                            ' In division modes "D" and "T", with DivOdPatZaAzur set to "D" or
                            ' "M", the division returned by the stored procedure replaces the one
                            ' on the loaded document before lines are built.
                            BazaAnDok.Sifra_Div = MDokFin(j).Sifra_Div
						End If
					End If

                    'sega treba da go napravime Gstavot
                    If ImaAvtKont(TipoviDok(i).OrgEdinici, BazaAnDok.Sifra_OE) = True Then
                        NapraviGStav(MojGStav, SAvtKont, BazaAnDok, TipoviDok(i), OpcDivizija, MDokFin(j), sDefZaokr)
                    End If

                    If MojGStav Is Nothing = False Then

                        Try
                            Trans = modPrv.cn.BeginTransaction()
                            ZaAzurTrans = True
                            ' Every line is posted inside the same transaction. After the first
                            ' line that is not Zacuvano, the transaction is rolled back and
                            ' ZaAzurKont goes False, so the remaining lines are not sent and
                            ' nothing is committed.
                            For n = 0 To UBound(MojGStav)

                                If ZaAzurKont = True Then
                                    If SrvGlk.AzStavkaAvt(MojGStav(n).Sifra_Nal, MojGStav(n).Broj_nal, MojGStav(n).Datum_Nal, _
                                    MojGStav(n).RbrNalog, MojGStav(n).Kto, MojGStav(n).Datum_dok, MojGStav(n).Opis2, _
                                    MojGStav(n).Sifra_OE, MojGStav(n).Dolzi, MojGStav(n).Pobaruva, MojGStav(n).Opis, _
                                    MojGStav(n).AnID, MojGStav(n).DokrID, MojGStav(n).KojaVal, MojGStav(n).Dev_Dolzi, _
                                    MojGStav(n).Dev_Pobaruva, Trans, MojGStav(n).MoraNova, "D", 0, _
                                    OpcDivizija, MojGStav(n).Sifra_Div, MojGStav(n).Sifra_TrosM, Nothing) <> SrvGlk.RezAzStavkaGlk.Zacuvano Then
                                        Try
                                            Trans.Rollback()
                                        Catch
                                        End Try
                                        ZaAzurTrans = False
                                        ZaAzurKont = False
                                    End If
                                End If
                            Next

                            If ZaAzurKont Then
                                ' Type 132 documents are left untouched in AnFinDok when no
                                ' override number is given or the number already matches. In every
                                ' other case the row is updated in the same transaction as the
                                ' lines.
                                If TipoviDok(i).TipDok = "132" AndAlso (VoBrNal = "" Or MDokFin(j).BrNal.Trim = VoBrNal) Then
                                    'Ne sakam tip.dok 132 da se ajDatira
                                Else
                                    sSQL = "UPDATE AnFinDok SET "
                                    ' OdNadvor is reset for every type except 132. Broj_Nal is
                                    ' rewritten only when an override differs from the stored
                                    ' number. The comma is added only when both parts are present,
                                    ' so the SET list is always valid.
                                    If TipoviDok(i).TipDok <> "132" Then
                                        sSQL = sSQL & " OdNadvor = 'F'"
                                    End If
                                    If VoBrNal <> "" And MDokFin(j).BrNal.Trim <> VoBrNal Then
                                        If TipoviDok(i).TipDok <> "132" Then
                                            sSQL = sSQL & ", "
                                        End If
                                        sSQL = sSQL & " Broj_Nal = @Broj_Nal "
                                    End If
                                    sSQL = sSQL & " WHERE AnID = " & MDokFin(j).AnID

                                    With cmdTrans
                                        .Connection = modPrv.cn
                                        .CommandType = CommandType.Text
                                        .CommandText = sSQL
                                        .Parameters.Clear()
                                        .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", VoBrNal))
                                        .Transaction = Trans
                                        .ExecuteNonQuery()
                                    End With
                                End If

                                ' Commit happens only after both the lines and the AnFinDok update
                                ' succeed. ZaAzurTrans then goes False so no later path tries to
                                ' roll back a finished transaction.
                                Trans.Commit()
                                ZaAzurTrans = False

                                k += 1
                            Else
                                If ZaAzurTrans Then
                                    Try
                                        Trans.Rollback()
                                    Catch
                                    End Try
                                    ZaAzurTrans = False
                                End If
                            End If
                        Catch ex As Exception
                            ' Any exception rolls back the open transaction once. The message is
                            ' appended and the box turns red, and the loop moves on to the next
                            ' document.
                            If ZaAzurTrans Then
                                Try
                                    Trans.Rollback()
                                Catch
                                End Try
                                ZaAzurTrans = False
                            End If
                            txtZaPor.Text &= ex.Message & vbCrLf
                            txtZaPor.BackColor = Color.Red
                        End Try
                    End If
                End If
            Next

            If k > 0 Then
                ' Reports committed documents per type only. Types where nothing was posted
                ' produce no line.
                txtZaPor.Text &= "A`urirano za tip na dokument " & TipoviDok(i).TipDok & " - " & k & " dokumenti" & vbCrLf
            End If
        Next

        If ImaDok = False Then
            ' Replaces, rather than appends to, the message text when no type returned any
            ' document at all.
            txtZaPor.Text = "NEMA NI EDEN DOKUMENT ZA A@URIRAWE"
		End If

	End Sub
    ''' <summary>
    ''' Fills TipoviDok from the TipDok table, optionally limited to one document type. Each type
    ''' gets the override order number, the text list of its org units, and the automatic-account
    ''' rules expanded into SAvtKont. Each SAvtKont entry is then enriched with account attributes
    ''' from BazaAnal.
    ''' </summary>
    Private Shared Function OdrSifNal(ByRef TipoviDok() As Knizi, ByRef SifDok As String, ByRef BrNal As String, ByRef txtZaPor As OpstTextBox, ByRef SAvtKont() As AvtKontOE) As Boolean
        Dim cmdComm As New SqlClient.SqlCommand
        Dim sSQL As String
        Dim DrSif As SqlClient.SqlDataReader
        Dim j, k, l As Integer
        Dim iOrg, iAvt As Integer
		Dim m As Integer = 50
		ReDim TipoviDok(m)
        sSQL = "SELECT Sifra_Dok, Sifra_Nal, Sif_GrDok, DaliMater FROM TipDok WHERE (Sif_GrDok IS NOT NULL OR LTrim(Sif_GrDok) <> '')"

		If SifDok <> "" Then
			sSQL &= " AND Sifra_Dok = @Sifra_Dok"
		End If

		With cmdComm
			.Connection = modPrv.cn
			.CommandType = CommandType.Text
			.CommandText = sSQL
			If SifDok <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", SifDok))
			DrSif = .ExecuteReader
		End With


		Dim GreskaA As Greski
		With DrSif
			Do While .Read
                ' j starts at 0 by default. TipoviDok starts with 51 slots and grows by 50 as rows
                ' arrive.
                If j > m Then
                    m = m + 50
                    ReDim Preserve TipoviDok(m)
                End If

				TipoviDok(j).TipDok = Convert.ToString(.Item("Sifra_dok"))
				TipoviDok(j).SifNal = Convert.ToString(.Item("Sifra_Nal"))
                TipoviDok(j).SifGrDok = Convert.ToString(.Item("Sif_GrDok"))
				TipoviDok(j).DaliMater = Convert.ToString(.Item("DaliMater"))
				TipoviDok(j).BrNal = BrNal
                j += 1
            Loop
            .Close()
		End With

		' Trims TipoviDok to the rows read. When no type matches, the array becomes empty and both
		' loops below do nothing.
		ReDim Preserve TipoviDok(j - 1)
		l = -1
		k = 200
		ReDim SAvtKont(k)
		For j = 0 To UBound(TipoviDok)
			'vo ova procedura podiga org.edinici, a vo sledniot avtomatski ke se prebarani potcentrite
			If TipoviDok(j).SifGrDok.Trim <> "" Then
				Dim cmdComm2 As New SqlClient.SqlCommand
				Dim MGr2Org As Integer = -1
				Dim mGrOrg As Integer = 30
				Dim oSifGrOrg As String = ""
				Dim SGrOrg(mGrOrg) As String
				Dim AvtKont2 As SqlClient.SqlDataReader

				With cmdComm2
					.Connection = modPrv.cn
					.CommandType = CommandType.StoredProcedure
					' Returns the Sif_GrOrg codes linked to this type's Sif_GrDok. Each code is
					' collected into SGrOrg, which starts at 31 slots and grows by 10.
					.CommandText = "sp_AvtKontZaGrDok"
					.Parameters.Clear()
					.Parameters.Add(New SqlClient.SqlParameter("@Sif_GrDok", TipoviDok(j).SifGrDok))
					AvtKont2 = .ExecuteReader()
				End With

				With AvtKont2
					Do While .Read
						MGr2Org += 1
						If MGr2Org > mGrOrg Then
							mGrOrg += 10
							ReDim Preserve SGrOrg(mGrOrg)
						End If

						SGrOrg(MGr2Org) = Konv.ObjVoStr(.Item("Sif_GrOrg"))
					Loop
					.Close()
				End With

				mGrOrg = MGr2Org
				ReDim Preserve SGrOrg(mGrOrg)
				Dim BazaGrOrg As BazaGrOrg
				Dim AvtKontovi() As AvtKont
				Dim BazaAvtKont As BazaAvtKont

				If MGr2Org > -1 Then
					For MGr2Org = 0 To UBound(SGrOrg)
						BazaGrOrg = New BazaGrOrg
                        ' Groups that do not load are skipped, so they add neither org units nor
                        ' rules.
                        If BazaGrOrg.Podigni(SGrOrg(MGr2Org), PodigniOpcii.Postoecki, GreskaA) Then
                            'Ovde go setiram org.edinici da ja vrakjaat tabelata soAvtKont, ja prevzema stavkata 'Sifra_OE
                            TipoviDok(j).OrgEdinici &= BazaGrOrg.DajNizaOrgEd & " "
                            BazaAvtKont = New BazaAvtKont
                            With BazaAvtKont
                                .Sif_GrDok = TipoviDok(j).SifGrDok
                                .Sif_GrOrg = SGrOrg(MGr2Org)
                                .Sif_GrOrg_Prima = ""
                            End With

                            ' Loads the rules stored for this document group and org group, with
                            ' an empty receiving group.
                            AvtKontovi = BazaAvtKont.Stavki

                            ' Cross-joins org units and rules: each org unit gets its own copy of
                            ' every rule. For example, 2 org units and 3 rules add 6 SAvtKont
                            ' entries tagged with this document type.
                            For iOrg = 0 To UBound(BazaGrOrg.OrgEdinici)
                                For iAvt = 0 To UBound(AvtKontovi)
                                    With AvtKontovi(iAvt)
                                        l += 1
                                        If l > k Then
                                            k = k + 100
                                            ReDim Preserve SAvtKont(k)
                                        End If

                                        SAvtKont(l).Sifra_OE = BazaGrOrg.OrgEdinici(iOrg)
                                        SAvtKont(l).Sifra_Dok = TipoviDok(j).TipDok
                                        SAvtKont(l).Sifra_Prim = ""
                                        SAvtKont(l).Sifra_Nal = .SifNal.Trim
                                        SAvtKont(l).Kto_Anal = .Kto
                                        SAvtKont(l).DP = .DP
                                        SAvtKont(l).Kumul = .Kumul
                                        SAvtKont(l).PlusMinus = .PlusMinus
                                        SAvtKont(l).FillRazl = .FillRazl
                                        SAvtKont(l).POsn = .POsn
                                        SAvtKont(l).KojIznos = .KojIznos.Trim
                                    End With
                                Next
                            Next
                        End If
                    Next
                End If

			End If
			' Commas are removed so the list can be split on whitespace alone in ImaAvtKont.
			TipoviDok(j).OrgEdinici = Replace(TipoviDok(j).OrgEdinici, ",", "")
		Next

		' Trims SAvtKont to the entries filled. With none, it becomes empty, and NapraviGStav then
		' builds no lines.
		ReDim Preserve SAvtKont(l)

		'go udiram podaten za dali nalogot ima divizija ili trosocno mesto
        Dim BazaAp As New BazaAnal
        Dim GreskaMp As Greski
        If l > -1 Then
            k = l
            For l = 0 To UBound(SAvtKont)
                With BazaAp
                    .Odnovo()
                    ' Copies the account's flags onto every rule that uses that account.
                    ' DaliKupuv, DaliOrg, DetalDiv and SoTros later drive how each line is filled;
                    ' entries whose account does not load keep empty flags.
                    If .Podigni(SAvtKont(l).Kto_Anal, PodigniOpcii.Postoecki, GreskaMp) Then
                        SAvtKont(l).DaliDev = .DaliDev
                        SAvtKont(l).DaliKupuv = .DaliKupuv
                        SAvtKont(l).DaliOrg = .DaliOrg
                        SAvtKont(l).DetalDiv = .DetalDiv
                        SAvtKont(l).SoTros = .SoTrosok
                    End If
                End With
            Next
        End If
        Return True
    End Function
	''' <summary>
	''' Builds all lines for one document. Each SAvtKont rule whose type and org unit match the
	''' document yields at most one line, and a small Dolzi/Pobaruva difference is then absorbed
	''' into a marked account. Returns False, with GstavkiOdDok set to Nothing, when a line cannot
	''' be completed; AzurDok then posts nothing for that document.
	''' </summary>
	Private Shared Function NapraviGStav(ByRef GstavkiOdDok() As GStavki, _
	ByRef MAvtKont() As AvtKontOE, ByVal TekFinDok As BazaFinDok, ByRef TekTipDok As Knizi, ByVal OpcZaDivizii As String, _
	ByVal SkrFinDok As FinDokumenti, ByVal Zaokr As String) As Boolean

		Dim cmdComm As New SqlClient.SqlCommand
		Dim CDolzi, CPobaruva, CNetoIznos, PomIznosDev As Decimal
		GstavkiOdDok = Nothing

		Dim TmpAvtKont As Boolean

		Dim j, i, KontURabota As Integer
		Dim Kto, KtoZaIzr(-1) As String
		Dim Nova As Boolean
		Dim OpisZaGstav, sDD As String

		For j = 0 To UBound(MAvtKont)

			If MAvtKont(j).Sifra_Dok = TekTipDok.TipDok.ToString And MAvtKont(j).Sifra_OE = TekFinDok.Sifra_OE Then

				'najdovme zabeleska za ovoj dok, ovoj objekt i ovie konto
				KontURabota = 0
				' For a "fin-iznos" rule whose side has a non-zero document amount, TmpAvtKont is
				' False and only that side's amount is used. Otherwise TmpAvtKont is True, and
				' both sides are summed further down.
				If MAvtKont(j).KojIznos.EndsWith("fin-iznos") And ((MAvtKont(j).DP = "D" And TekFinDok.Dolzi <> 0) Or (MAvtKont(j).DP = "P" And TekFinDok.Pobaruva <> 0)) Then
					Kto = TekFinDok.Kto
					TmpAvtKont = False
				Else
					TmpAvtKont = True
					Kto = MAvtKont(j).Kto_Anal
				End If


				CNetoIznos = 0
				PomIznosDev = 0
				sDD = ""

				If MAvtKont(j).KojIznos.EndsWith("dok-netobezddv") Then
					' POsn picks the tax field: above 14 it uses Danok1, 0 uses the gross minus
					' both taxes, and anything else uses Danok2. For example, POsn 18 with Danok1
					' 18.00 gives 18.00 / 0.18 = 100.00, and POsn 5 with Danok2 5.00 gives 100.00.
					If MAvtKont(j).POsn > 14 Then
						CNetoIznos = Math.Round(TekFinDok.Danok1 / (MAvtKont(j).POsn / 100), 2)
					ElseIf MAvtKont(j).POsn = 0 Then
						CNetoIznos = Convert.ToDecimal(TekFinDok.Dolzi + TekFinDok.Pobaruva - (TekFinDok.Danok1 + TekFinDok.Danok2))
					Else
						CNetoIznos = Math.Round(TekFinDok.Danok2 / (MAvtKont(j).POsn / 100), 2)
					End If
				ElseIf MAvtKont(j).KojIznos.EndsWith("dok-ddv") Then
					' The same POsn split is used here, but it returns the tax amounts themselves:
					' Danok1, the sum of both, or Danok2.
					If MAvtKont(j).POsn > 14 Then
						CNetoIznos = TekFinDok.Danok1
					ElseIf MAvtKont(j).POsn = 0 Then
						CNetoIznos = TekFinDok.Danok1 + TekFinDok.Danok2
					Else
						CNetoIznos = TekFinDok.Danok2
					End If
				ElseIf MAvtKont(j).KojIznos.EndsWith("fin-kontraizn") Then
					'Ova e stavka na kontrairazn dokument i netobezddv pripagja vo mnogu
					CNetoIznos = TekFinDok.Dolzi + TekFinDok.Pobaruva - TekFinDok.Danok1 - TekFinDok.Danok2
					' The counter-account comes from the document's Kto_Kontra, falling back to
					' the rule's account when that field is empty.
					PomIznosDev = TekFinDok.Dev_Dolzi + TekFinDok.Dev_Pobaruva
					If TekFinDok.Kto_Kontra = "" Then
						Kto = MAvtKont(j).Kto_Anal
					Else
						Kto = TekFinDok.Kto_Kontra
					End If
				ElseIf MAvtKont(j).KojIznos.EndsWith("fin-iznos") Then
					' The currency code is passed on only for "fin-iznos" rules on documents whose
					' bTDDev is "D"; all other lines carry no currency.
					If TekFinDok.bTDDev = "D" Then
						sDD = TekFinDok.KojaVal
					End If
					If MAvtKont(j).DP = "D" Then
						If TmpAvtKont Then
							CNetoIznos = TekFinDok.Dolzi + TekFinDok.Pobaruva
							PomIznosDev = TekFinDok.Dev_Dolzi + TekFinDok.Dev_Pobaruva
						Else
							CNetoIznos = TekFinDok.Dolzi
							PomIznosDev = TekFinDok.Dev_Dolzi
						End If
					Else
						If TmpAvtKont Then
							CNetoIznos = TekFinDok.Dolzi + TekFinDok.Pobaruva
							PomIznosDev = TekFinDok.Dev_Dolzi + TekFinDok.Dev_Pobaruva
						Else
							CNetoIznos = TekFinDok.Pobaruva
							PomIznosDev = TekFinDok.Dev_Pobaruva
						End If
					End If
				End If

				' Rounding is applied before the sign flip, and only to the local amount; the
				' foreign-currency amount is never rounded here.
				CNetoIznos = ZaokrStavKniz(CNetoIznos, Zaokr)
				If CNetoIznos <> 0 Or PomIznosDev <> 0 Then
				End If


				If MAvtKont(j).PlusMinus = "-" Then
					CNetoIznos = CNetoIznos * (-1)
				End If

				OpisZaGstav = ""
				' A rule whose local and foreign amounts are both zero adds no line and changes no
				' totals.
				If CNetoIznos <> 0 Or PomIznosDev <> 0 Then
					If DodajGstavkiOdDok(GstavkiOdDok, MAvtKont(j), TekFinDok, TekTipDok, CNetoIznos, PomIznosDev, sDD, _
					OpisZaGstav, OpcZaDivizii, SkrFinDok, KtoZaIzr, CDolzi, CPobaruva) = False Then
						GstavkiOdDok = Nothing
						Return False
					End If
				End If
			End If
		Next


		' Differences of 5 or more are left as they are. A smaller one is absorbed by the first
		' line whose account is in KtoZaIzr, on its larger side. For example, CDolzi 100.00 and
		' CPobaruva 99.98: a Dolzi-heavy line loses 0.02, or a Pobaruva-heavy line gains 0.02, and
		' both totals then match.
		If CDolzi <> CPobaruva Then
			If Math.Abs(CDolzi - CPobaruva) < 5 Then
				If GstavkiOdDok Is Nothing = False Then
					Nova = False
					If UBound(KtoZaIzr) > -1 Then
						For i = 0 To UBound(KtoZaIzr)
							For j = 0 To UBound(GstavkiOdDok)
								If GstavkiOdDok(j).Kto.Trim = KtoZaIzr(i).Trim Then
									If Math.Abs(GstavkiOdDok(j).Dolzi) > Math.Abs(GstavkiOdDok(j).Pobaruva) Then
										GstavkiOdDok(j).Dolzi = GstavkiOdDok(j).Dolzi - (CDolzi - CPobaruva)
									Else
										GstavkiOdDok(j).Pobaruva = GstavkiOdDok(j).Pobaruva + (CDolzi - CPobaruva)
									End If
									Nova = True
									Exit For
								End If
							Next
							If Nova Then
								Exit For
							End If
						Next
					End If
				End If
			End If
		End If

		Return True

	End Function

	''' <summary>
	''' Appends one line to GstavkiOdDok for one rule and adds Izn to the running wDolzi or
	''' wPobaruva total of the caller. Returns False when the division mode requires a division or
	''' cost place that the document lacks.
	''' </summary>
	Private Shared Function DodajGstavkiOdDok(ByRef GstavkiOdDok() As GStavki, ByRef MAvtKont As AvtKontOE, ByVal TekFinDok As BazaFinDok, ByRef TekTipDok As Knizi, _
	ByVal Izn As Decimal, ByVal IznDev As Decimal, ByVal KojaVal As String, ByVal OpisZaGstav As String, ByVal OpcZaDivizii As String, _
	ByVal SkrFinDok As FinDokumenti, ByRef KtoZaIzr() As String, ByRef wDolzi As Decimal, ByRef wPobaruva As Decimal) As Boolean

		Dim i As Integer = 0
		Dim cmdComm As New SqlClient.SqlCommand
        Dim j As Integer
		If GstavkiOdDok Is Nothing Then
			j = 0
			ReDim GstavkiOdDok(j)
		Else
			j = UBound(GstavkiOdDok) + 1
			ReDim Preserve GstavkiOdDok(j)
		End If

		' MoraNova is "N" for rules whose account has a DaliKupuv value or that are cumulative,
		' and "D" otherwise. It is passed to AzStavkaAvt unchanged.
		If MAvtKont.DaliKupuv <> "N" Or MAvtKont.Kumul = "D" Then
			GstavkiOdDok(j).MoraNova = "N"
		Else
			GstavkiOdDok(j).MoraNova = "D"
		End If

		'Mora prvo za vlezni i izlezni da se napravi ova, pa tek potoa ova opsto
		GstavkiOdDok(j).Sifra_OE = ""
		GstavkiOdDok(j).AnID = TekFinDok.AnID
		GstavkiOdDok(j).DokrID = 0
		GstavkiOdDok(j).Opis = ""
		GstavkiOdDok(j).Opis2 = ""
		GstavkiOdDok(j).KojaVal = ""
		' TekTipDok is the caller's TipoviDok element passed ByRef. The counter therefore keeps
		' rising across every document of the same type in one run, and lines are numbered 1, 2, 3
		' and so on through the whole type.
		TekTipDok.TekRbr += 1
		GstavkiOdDok(j).RbrNalog = TekTipDok.TekRbr
		GstavkiOdDok(j).Sifra_Nal = TekFinDok.Sifra_Nal
		' The override order number from the form wins; otherwise each document keeps its own
		' Broj_Nal.
		If TekTipDok.BrNal = "" Then
			GstavkiOdDok(j).Broj_nal = TekFinDok.Broj_Nal.ToString
		Else
			GstavkiOdDok(j).Broj_nal = TekTipDok.BrNal
		End If
		GstavkiOdDok(j).Datum_Nal = TekFinDok.Datum_Nal
		GstavkiOdDok(j).Datum_dok = TekFinDok.Datum_Dok

		'Vo ovoj slucaj go zema Kto od AnalitickiPodatoci
		If MAvtKont.DaliOrg = "D" Or MAvtKont.DaliKupuv <> "N" Then
			GstavkiOdDok(j).Sifra_OE = TekFinDok.Sifra_OE
		End If
		GstavkiOdDok(j).Kto = MAvtKont.Kto_Anal

		If KojaVal <> "" Then
			GstavkiOdDok(j).KojaVal = KojaVal
		End If

		'Opisot e ist i za gornava i za dolnava stavka
		If (MAvtKont.DaliKupuv = "N" And MAvtKont.Kumul <> "D") Then
			GstavkiOdDok(j).Opis = UnvFormat.OeDokBroj(TekFinDok.Sifra_OE, TekFinDok.Sifra_Dok, TekFinDok.Broj_Dok)
		End If

		If MAvtKont.Kumul <> "D" And MAvtKont.Kto_Anal.StartsWith("160") Then
			GstavkiOdDok(j).Opis &= OpisZaGstav
		End If

		' Rules with FillRazl "D" register their account as a target for rounding differences,
		' except when DaliKupuv is "D" or "K". NapraviGStav uses the first registered account that
		' has a line.
		If MAvtKont.FillRazl = "D" AndAlso MAvtKont.DaliKupuv <> "D" AndAlso MAvtKont.DaliKupuv <> "K" Then
			Dim ujKto As Integer = UBound(KtoZaIzr) + 1
			ReDim Preserve KtoZaIzr(ujKto)
			KtoZaIzr(ujKto) = MAvtKont.Kto_Anal
		End If

		If MAvtKont.DP = "D" Then
			GstavkiOdDok(j).Dolzi = Izn
			GstavkiOdDok(j).Dev_Dolzi = IznDev
			wDolzi = wDolzi + Izn
		Else
			' Adding to a fresh array element gives the same result as assigning, because new
			' elements start at zero.
			GstavkiOdDok(j).Pobaruva += Izn
			GstavkiOdDok(j).Dev_Pobaruva += IznDev
			wPobaruva = wPobaruva + Izn
		End If

		' AndAlso binds tighter than OrElse, so the condition reads: mode "G"; or mode "D" with
		' DetalDiv "D"; or mode "T" with DetalDiv or SoTros "D". Only these lines carry a
		' division, and each of them requires one.
		If OpcZaDivizii = "G" OrElse OpcZaDivizii = "D" AndAlso MAvtKont.DetalDiv = "D" OrElse OpcZaDivizii = "T" AndAlso (MAvtKont.DetalDiv = "D" OrElse MAvtKont.SoTros = "D") Then
			GstavkiOdDok(j).Sifra_Div = TekFinDok.Sifra_Div
			If TekFinDok.Sifra_Div = "" Then
				MessageBox.Show("Za dok. " & UnvFormat.OeDokBroj(TekFinDok.Sifra_OE, TekFinDok.Sifra_Dok, TekFinDok.Broj_dok) & " nema definirano divizija")
				Return False
			End If
		Else
			GstavkiOdDok(j).Sifra_Div = ""
		End If
		' A cost place comes from the stored-procedure row, not the loaded document, and only in
		' mode "T" for accounts with SoTros "D".
		If OpcZaDivizii = "T" AndAlso MAvtKont.SoTros = "D" Then
			GstavkiOdDok(j).Sifra_TrosM = SkrFinDok.Sifra_TrosM
			If SkrFinDok.Sifra_TrosM = "" Then
				Msg.Por("nedefmestotros", UnvFormat.OeDokBroj(TekFinDok.Sifra_OE, TekFinDok.Sifra_Dok, TekFinDok.Broj_dok))
				Return False
			End If
		Else
			GstavkiOdDok(j).Sifra_TrosM = ""
		End If

		Return True
	End Function

	Private Shared Function DodajNovGstav(ByRef MojGstav() As BazaGStav) As BazaGStav
		Dim TmpGStav As New BazaGStav
		Dim j As Integer

		If MojGstav Is Nothing Then
			j = 0
			ReDim MojGstav(j)
		Else
			j = UBound(MojGstav) + 1
			ReDim Preserve MojGstav(j)
		End If

		MojGstav(j) = TmpGStav
		Return TmpGStav
	End Function

	'Prvo ja proveruva orgedinica vo soAvtkont, vratena od ostaniot deo od podatcite od parametrite

	Private Shared Function ImaAvtKont(ByVal OrgEdinici As String, ByVal OE As String) As Boolean
		Dim i As Integer
		Dim UkOrgEd(9 + 10) As String

		If OrgEdinici Is Nothing Then
			Return False
		End If

		If OrgEdinici.Trim <> "" Then
			UkOrgEd = OrgEdinici.Trim.Split()
			For i = 0 To UBound(UkOrgEd)
				If OE.Trim = UkOrgEd(i).Trim Then
					Return True
				End If
			Next
		End If
		Return False
	End Function
	Private Shared Function ZaokrStavKniz(ByVal wNum As Decimal, ByVal Zaokr As String) As Decimal
		' Only the setting "5" changes the value; any other setting returns the amount unchanged.
		If Zaokr = "5" Then
            wNum = UnvZaokr.Zaokr5(wNum)
		End If

		Return wNum
	End Function

	Private Shared Function Proverki() As Boolean
		Return True
	End Function

	''' <summary>
	''' One automatic-account rule already bound to a specific org unit and document type. It
	''' carries the account flags copied from BazaAnal.
	''' </summary>
	Private Structure AvtKontOE
		Dim Sifra_OE As String
		Dim Sifra_Dok As String
		Dim Sifra_Prim As String
		Dim Sifra_Nal As String
		Dim Broj_Nal As String
		Dim Datum_Nal As Date
		Dim Kto_Anal As String
		Dim DP As String
		Dim Kumul As String
		Dim FillRazl As String
		Dim POsn As Decimal
		Dim KojIznos As String
		Dim DaliOrg As String
		Dim DaliKupuv As String
		Dim DaliDev As String
		Dim PlusMinus As String
		Dim DetalDiv As String
		Dim SoTros As String
	End Structure

	''' <summary>
	''' The key fields of one row returned by sp_DajFinDokZaGStav. Sifra_Div and Sifra_TrosM here
	''' can override or supplement the fully loaded document.
	''' </summary>
	Private Structure FinDokumenti
		Dim AnID As Integer
		Dim OEDok As String
		Dim SifDok As String
		Dim BrDok As String
		Dim SifNal As String
		Dim BrNal As String
		Dim Sifra_Pat As String
		Dim Sifra_TrosM As String
		Dim Sifra_Div As String
	End Structure

	''' <summary>
	''' One line ready for SrvGlk.AzStavkaAvt. Amounts are kept in the local Dolzi/Pobaruva pair and
	''' the Dev_ pair, and MoraNova is taken straight from the rule.
	''' </summary>
	Public Structure GStavki
		Dim Sifra_Nal As String
		Dim Broj_nal As String
		Dim Datum_Nal As Date
		Dim Kto As String
		Dim Datum_dok As Date
		Dim Dolzi As Decimal
		Dim Pobaruva As Decimal
		Dim Dev_Dolzi As Decimal
		Dim Dev_Pobaruva As Decimal
		Dim KojaVal As String
        Dim Sifra_OE As String
		Dim AnID As Integer
		Dim DokrID As Integer
		Dim Opis As String
		Dim Opis2 As String
		Dim RbrNalog As Integer
		Dim DaliOrg As String
		Dim DaliKup As String
		Dim DaliDev As String
		Dim MoraNova As String
		Dim Sifra_Div As String
		Dim Sifra_TrosM As String
	End Structure

	''' <summary>
	''' Settings for one document type, plus the space-separated OrgEdinici list and the TekRbr line
	''' counter shared by all documents of that type.
	''' </summary>
	Private Structure Knizi
		Dim TipDok As String
		Dim SifNal As String
		Dim BrNal As String
		Dim SifGrDok As String
		Dim AvtKont As String
        Dim OrgEdinici As String
        Dim TekRbr As Integer
		Dim DaliMater As String
	End Structure
	Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        txtOrgEd.Text = Trim(txtOrgEd.Text)
        ' Clears the previous run's messages and their red error background whenever the org unit
        ' is re-entered.
        TekstPoraki.Text = ""

        TekstPoraki.BackColor = SystemColors.ControlLightLight
    End Sub
	Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
		' The override order number is allowed only when a single document type is given.
		If txtSifDok.Text.Trim = "" Then
			txtBrNal.ReadOnly = True
		Else
			txtBrNal.ReadOnly = False
		End If
    End Sub

    Private Sub txtBrDokOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDokOd.Validated
        txtBrDokOd.Text = txtBrDokOd.Text.Trim()

    End Sub

    Private Sub txtBrDokDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDokDo.Validated
        txtBrDokDo.Text = txtBrDokDo.Text.Trim()

    End Sub
End Class
