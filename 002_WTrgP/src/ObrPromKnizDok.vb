' Lets the user change a document that has already been posted. Entering the organisational unit,
' document code and number, plus the receiving unit for types whose Sifra_Za is "3", loads the
' stored document into the form through Dodeli. The type's Dali_Accru flag decides whether the
' data comes from MojDokrZb or from MojDokr, and ProveriDok and PromKnizDok reuse those same
' objects. IzvrsiObrabotka checks the document first, and only then sends the edited values to the
' sp_IzmeniKnizenDok stored procedure. It then resets MojDokr and blanks the text boxes.
Option Strict Off
Option Explicit On
Public Class ObrPromKnizDok

    ''' <summary>
    ''' Read from the "daliavtkont" parameter in DrugoLoad; "D" locks the account field, and the
    ''' value is also passed to the stored procedure.
    ''' </summary>
    Private DaliAvtKont As String
    ''' <summary>
    ''' Holds the loaded document when its type has Dali_Accru other than "D"; filled by Dodeli and
    ''' ProveriDok, read by PromKnizDok for the amount check, and reset after each run.
    ''' </summary>
    Private MojDokr As New BazaDokr
    ''' <summary>
    ''' Holds the loaded document when its type has Dali_Accru = "D"; these documents are looked up
    ''' without the receiving unit.
    ''' </summary>
    Private MojDokrZb As New BazaDokrZb
    ''' <summary>
    ''' Cleared at the start of every run and set by ProveriDok, first from the document type and
    ''' then from the loaded document.
    ''' </summary>
    Private TekSifraZa As String
	''' <summary>
	''' Set through KojIzv; "P" changes the title and narrows the extended group to two fields.
	''' </summary>
	Dim sKojIzv As String = ""

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        If sKojIzv = "P" Then
            Return "IZMENA NA FAKTURA BROJ"
        Else
            Return "PROMENA NA A@URIRANI DOKUMENTI"
        End If
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean

        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        ' TocnaVisina is called here, so the form is laid out for a height of 580.
        Call OpstiPodatociForma("meni-otvkniz", TocnaVisina, TekProm.fontTekNum, 9, 880)
        Call SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovGroup(grboxOsn)

        Call DodPoleOpis("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        Call DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 20)
        Call DodPole("m-brdok", 8, lblBrDok, txtBrDok)
        Call DodPoleOpis("p-org_ed_prim", 3, lblOrgEdPr, txtOrgEdPr, lblImeOrgEdPr, 10)

        ZavrsiGroup(624)

        NovGroup(grboxEkst)

		' In "P" mode only the identification number and Ispratnica are placed; the other controls
		' are still read by Dodeli and PromKnizDok.
		If sKojIzv = "P" Then
			Call DodPole("mp-Identif_br", 13, lblIdentif_br, txtIdentif_br)
			Call DodPoleDesno("mp-Ispratnica", 13, lblIspratnica, txtIspratnica)
		Else
	        Call DodPoleOpis("m-komint", 6, lblSifra_kup, txtSifra_kup, lblImeKup, 30)
	        Call DodPole("m-obj", 30, lblSifra_Obj, lstObj)

	        Call DodPole("mp-Identif_br", 13, lblIdentif_br, txtIdentif_br)
	        Call DodPoleDesno("mp-Ispratnica", 13, lblIspratnica, txtIspratnica)

	        Call DodPole("mp-Datum_dok", 8, lblDatum, txtDatum_dok)
	        Call DodPoleDesno("m-iznos", 10, lblIzn, txtToc200)
	        Call DodPole("mp-Rok", 4, lblRok, txtRok)
	        Call DodPoleDesno("mp-Datum_dosp", 8, lblDatum_dosp, txtDatum_dosp)
			Call DodPoleOpis("mp-Sifra_pat", 4, lblSifra_Pat, txtSifra_Pat, lblImePat, 30)

	        Call DodPoleOpis("mp-Kto", 8, lblKto, txtKto, lblImeKto, 30)

	        Call DodPoleOpis("meni-nivo", 2, lblNivo, txtNivo, lblImeNivo, 15)

	        ' The sales place field exists only when SladDali is "D"; Dodeli and PromKnizDok check
	        ' the same flag before touching it.
	        If TekParam.SladDali = "D" Then
	            Call DodPoleOpis("p-prodmst", 6, lblProdMest, txtProdMest, lblImeProdMest, 10)
	        End If
		End If


        ZavrsiGroup(624)

        NovContainer(pnlDesen)
		DefContainer()
		
        ' Starts in partner mode; txtSifDok_Validated switches to receiving-unit mode for document
        ' types with Sifra_Za "3".
        Call KomintIliPrima("K")

    End Sub

    Protected Overrides Sub DrugoLoad()

        ' The form is sized to the main group plus an 80-pixel margin.
        Width = grboxOsn.Width + 80

        With TekstPoraki
            .Font = New Font(TekProm.fontTekNum, 9)
            .Height = .Height - 100
            .Top = .Top + 20
        End With

        DaliAvtKont = TekParam.ZemiStr("daliavtkont")
        If DaliAvtKont = "D" Then txtKto.Enabled = False
        ' This name is what IsprazniPolinja compares against, so the message box keeps its text
        ' when the other fields are cleared.
        TekstPoraki.Name = "tekstporaki"
        txtToc200.Font = New Font(TekProm.fontTekNum, 10)

        ActiveControl = txtOrgEd

    End Sub
    Protected Overrides Function TocnaVisina() As Integer

        TocnaVisina = 580

    End Function

    Protected Overrides Sub IzvrsiObrabotka()

        TekSifraZa = ""

        ' All three key fields are required. ProveriDok returns False from every Exit Function,
        ' because the Boolean default is False, so the save runs only when every check passes.
        If txtOrgEd.Text = "" Or txtSifDok.Text = "" Or txtBrDok.Text = "" Then
            TekstPoraki.Text = resTek.GetStrRob("vnesidok")
        ElseIf ProveriDok() Then

            Call PromKnizDok()

        End If

        ' Reset happens whether or not the save succeeded, so a stale document is never reused for
        ' the next entry.
        MojDokr.Odnovo()

        IsprazniPolinja(Me)

    End Sub

    ''' <summary>
    ''' Walks the control tree depth first, recursing into every child so that text boxes inside
    ''' panels and group boxes are also blanked.
    ''' </summary>
    Private Sub IsprazniPolinja(ByVal Roditel As Control)
        Dim MyCtl As Control
        Dim T As TextBox

        For Each MyCtl In Roditel.Controls
            If TypeOf MyCtl Is TextBox Then
                T = MyCtl
                If LCase(T.Name) <> "tekstporaki" Then T.Text = ""
            End If
            IsprazniPolinja(MyCtl)
        Next

    End Sub
	 Protected Overrides Sub NaknPoPotv()

        ActiveControl = txtOrgEd
        
    End Sub
    Private Sub PromKnizDok()

        ' Stored total of the loaded document, taken from whichever object ProveriDok filled.
        Dim ToastKoreg As Decimal
        Dim DaliPromena As Boolean = False
        Dim Cmd, AzurComm As SqlClient.SqlCommand
        Dim TrebaIzmDok, DaliMozeIzmeni, DaliSviSmeni, DaliKoregFinDok As Boolean

        Dim ToaIzmenetiDok As BazaFinDok = New BazaFinDok
        TrebaIzmDok = False
        DaliKoregFinDok = False
        DaliMozeIzmeni = False
        DaliSviSmeni = False
        DaliPromena = False

        AzurComm = New SqlClient.SqlCommand

        Dim ToaTabDok As BazaTipDok = New BazaTipDok
        Dim pgTabDok As Greski

        '------------------------------------------------------------------------------------

        If Not ToaTabDok.Podigni(txtSifDok.Text, PodigniOpcii.Postoecki, pgTabDok) Then Exit Sub

        If ToaTabDok.Dali_Accru = "D" Then
            ToastKoreg = MojDokrZb.Toc200
        Else
            ToastKoreg = MojDokr.Toc200
        End If

        ' A differing amount alone is allowed. When the gap is over 50, the user must confirm,
        ' with "No" as the default. For example, 1,000.00 stored and 1,060 typed gives 60, so the
        ' prompt appears; 1,040 gives 40 and is saved silently.
        If ToastKoreg <> System.Convert.ToDecimal(txtToc200.Text) Then
            If Math.Abs(ToastKoreg - System.Convert.ToDecimal(txtToc200.Text)) > 50 Then
                ' Declining moves focus back to the amount field and leaves the document
                ' unchanged.
                If Not Msg.Norrelor("koreg-izn", DaNe.Ne) Then
                    ActiveControl = txtToc200
                    Exit Sub
                End If
            End If
        End If

        Cmd = New SqlClient.SqlCommand

        Try

			With Cmd
				.Connection = cn
				.CommandType = CommandType.StoredProcedure
				.CommandText = "sp_IzmeniKnizenDok"

				.Parameters.Clear()
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", txtOrgEd.Text))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", txtSifDok.Text))
				.Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", txtBrDok.Text))
                ' Optional codes left empty are sent as DBNull rather than as empty strings. The
                ' same applies to the object, sales rep, level and sales place.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", IIf(txtOrgEdPr.Text = "", DBNull.Value, txtOrgEdPr.Text)))
				.Parameters.Add(New SqlClient.SqlParameter("@Identif_Br", txtIdentif_br.Text))
				.Parameters.Add(New SqlClient.SqlParameter("@Ispratnica", txtIspratnica.Text))
				.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", txtSifra_kup.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", IIf(lstObj.SelektiranaSifra.Trim = "", DBNull.Value, lstObj.SelektiranaSifra.Trim)))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", txtDatum_dok.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Rok", txtRok.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", IIf(txtSifra_Pat.Text = "", DBNull.Value, txtSifra_Pat.Text)))
                ' The account and the amount are converted from the text through Konv before they
                ' are sent.
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konv.TxtVoInt(txtKto.Text)))
                .Parameters.Add(New SqlClient.SqlParameter("@Toc200", Konv.TxtVoDec(txtToc200.Text)))

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nivo", IIf(txtNivo.Text = "", DBNull.Value, txtNivo.Text)))
				.Parameters.Add(New SqlClient.SqlParameter("@DaliAvtKont", DaliAvtKont))

                ' @Sifra_Mest is added only when the sales place field exists, so the procedure
                ' receives a different parameter list depending on SladDali.
                If TekParam.SladDali = "D" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mest", IIf(txtProdMest.Text = "", DBNull.Value, txtProdMest.Text)))

                .ExecuteNonQuery()

                TekstPoraki.Text = resTek.GetStrRob("uspesno")

            End With


        Catch ex As Exception

            ' Any failure, whether connection, conversion or procedure error, is reported in the
            ' message box and its text is shown. The catch covers only the command, not the
            ' earlier amount parsing.
            TekstPoraki.Text = resTek.GetStrRob("neuspesno")

            MessageBox.Show(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the document type and the document both exist, and the document has a
    ''' nonzero Broj_nal (it is posted). Every failing check leaves an explanation in TekstPoraki.
    ''' </summary>
    Private Function ProveriDok() As Boolean

        Dim Cmd As SqlClient.SqlCommand

        Dim ToaTabDok As BazaTipDok = New BazaTipDok

        Dim FinRoden As String = ""
        Dim pgGreski As Greski

		Cmd = New SqlClient.SqlCommand

        TekstPoraki.Text = ""

		With ToaTabDok
			If Not .Podigni(txtSifDok.Text, PodigniOpcii.Postoecki, pgGreski) Then
				TekstPoraki.Text = resTek.GetStrRob("nepostoi") & " " & txtSifDok.Text
				ActiveControl = txtSifDok
				Exit Function
			Else
				TekSifraZa = .Sifra_Za
			End If

        End With

        ' Type "3" documents are looked up as receiving-unit documents, which is why the receiving
        ' unit becomes mandatory below.
        If TekSifraZa = "3" Then FinRoden = "D"

        If TekSifraZa = "3" And txtOrgEdPr.Text = "" Then
            TekstPoraki.Text = resTek.GetStrRob("vnesi") & " " & resTek.GetStrRob("p-org_ed_prim")
            ActiveControl = txtOrgEdPr
            Exit Function
        End If

        If ToaTabDok.Dali_Accru = "D" Then
            With MojDokrZb
                If Not .Podigni(txtOrgEd.Text, txtSifDok.Text, txtBrDok.Text, PodigniOpcii.Postoecki, pgGreski) Then
                    TekstPoraki.Text = resTek.GetStrRob("nepostoi") & " " & txtOrgEd.Text & "-" & txtSifDok.Text & "/" & txtBrDok.Text
                    Exit Function
                End If
                ' A Broj_nal of 0 marks a document that has not been posted, and such documents
                ' cannot be edited here.
                If .Broj_nal = 0 Then
                    TekstPoraki.Text = resTek.GetStrRob("dokneazur")
                    Exit Function
                End If
            End With
        Else
            With MojDokr
                ' Clearing first keeps values from an earlier lookup from surviving a failed
                ' Podigni.
                .Odnovo()
                If Not .Podigni(txtOrgEd.Text, txtSifDok.Text, txtBrDok.Text, txtOrgEdPr.Text, FinRoden, PodigniOpcii.Postoecki, pgGreski) Then
                    TekstPoraki.Text = resTek.GetStrRob("nepostoi") & " " & txtOrgEd.Text & "-" & txtSifDok.Text & "/" & txtBrDok.Text
                    Exit Function
                End If
                If .Broj_nal = 0 Then
                    TekstPoraki.Text = resTek.GetStrRob("dokneazur")
                    Exit Function
                End If

                ' The document's own Sifra_Za replaces the type's value before the direction check
                ' below.
                TekSifraZa = .Sifra_Za

                ' A type "3" document whose VlIzl is "V" is rejected, and the message names the
                ' receiving unit, code and unit.
                If TekSifraZa = "3" And .VlIzl = "V" Then
                    TekstPoraki.Text = resTek.GetStrRob("nemozeprvl") & .Sifra_prim & "-" & txtSifDok.Text & "/" & txtOrgEd.Text
                    Exit Function
                End If
            End With
        End If

        Return True

    End Function

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated

        txtOrgEd.Text = Trim(txtOrgEd.Text)

        TekstPoraki.BackColor = System.Drawing.SystemColors.ControlLightLight

        Call Dodeli()

    End Sub

    ''' <summary>
    ''' Fills the form from the stored document once all three key fields hold text, and it is
    ''' called after each of them is validated. Podloga is True, so each comparison below just tests
    ''' whether Podigni succeeded.
    ''' </summary>
    Private Sub Dodeli()
        Dim Podloga As Boolean = True

        Dim DaliPodlogi As String = ""
        Dim ToaTabDok As BazaTipDok = New BazaTipDok
        Dim pgGreski As Greski

        If txtOrgEd.Text <> "" And txtSifDok.Text <> "" And txtBrDok.Text <> "" Then

            If ToaTabDok.Podigni(txtSifDok.Text, PodigniOpcii.Postoecki, pgGreski) Then
                If ToaTabDok.Dali_Accru = "D" Then
                    'netreba da ima so bez soncovo da se bara
                    With MojDokrZb

                        If .Podigni(txtOrgEd.Text, txtSifDok.Text, txtBrDok.Text, PodigniOpcii.Postoecki, pgGreski) = Podloga Then

                            txtSifra_kup.Text = .Sifra_Kup
                            lstObj.BrisiCelaLista()
                            txtSifra_Pat.Text = .Sifra_Pat

                            txtIdentif_br.Text = .Identif_Br
                            ' Documents of this kind have no Ispratnica or level value here, so
                            ' those fields are blanked instead of filled.
                            txtIspratnica.Text = ""

                            txtDatum_dok.Value = .Datum_dok
                            txtRok.Text = .Rok_Dosp.ToString
                            ' The format groups thousands and keeps two decimals, for example
                            ' 1234.5 becomes "1,234.50".
                            txtToc200.Text = Format(.Toc200, "##,###,###,###.00")

                            '-------------------------------------------------------

                            Call PresmDospevanje(True)

                            txtKto.Text = .Kto.Trim

                            ' The object list is loaded only when the document names a partner.
                            If .Sifra_Kup.Trim <> "" Then
                                Call ZemiListaObj(.Sifra_Kup, .Sifra_Obj)
                            End If

                            txtNivo.Text = ""

                            ' The name labels are cleared so that names from an earlier document
                            ' are not shown.
                            lblImeKup.Text = ""
                            lblImePat.Text = ""

                        End If

                    End With

                Else
                    With MojDokr

                        .Odnovo()
                        ' A filled receiving unit switches the lookup to receiving-unit documents,
                        ' the same rule ProveriDok applies through FinRoden.
                        If txtOrgEdPr.Text <> "" Then DaliPodlogi = "D"

                        If .Podigni(txtOrgEd.Text, txtSifDok.Text, txtBrDok.Text, txtOrgEdPr.Text, DaliPodlogi, PodigniOpcii.Postoecki, pgGreski) = Podloga Then

                            txtSifra_kup.Text = .Sifra_Kup
                            lstObj.BrisiCelaLista()
                            txtSifra_Pat.Text = .Sifra_Pat
                            txtIdentif_br.Text = .Identif_Br
                            txtIspratnica.Text = .Ispratnica

                            txtDatum_dok.Value = .Datum_dok
                            txtRok.Text = .Rok.ToString

                            ' Set directly from the stored term; the PresmDospevanje call below
                            ' computes the same date from the text boxes.
                            txtDatum_dosp.Value = .Datum_dok.AddDays(.Rok)
                            txtToc200.Text = Format(.Toc200, "##,###,###,###.00")

                            '-------------------------------------------------------

                            Call PresmDospevanje(True)

                            txtKto.Text = .Kto.Trim

                            If .Sifra_Kup.Trim <> "" Then
                                Call ZemiListaObj(.Sifra_Kup, .Sifra_Obj)
                            End If

                            txtNivo.Text = .Sifra_Nivo

                            lblImeKup.Text = ""
                            lblImePat.Text = ""

                            If TekParam.SladDali = "D" Then
                                txtProdMest.Text = .Sifra_Mest
                            End If

                        End If

                    End With
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the object list for a partner and preselects SifObj. The result is published into
    ''' MojDokr.Sifra_Obj and decides whether the list is shown.
    ''' </summary>
    Private Sub ZemiListaObj(ByVal SifKup As String, ByVal SifObj As String)

        Dim ImaObopminki As String

        Dim ToaKomint As BazaKomint = New BazaKomint
        Dim pgKomint As Greski

        Dim BrojObj As Integer = 0

        lstObj.BrisiCelaLista()

        ' An unknown partner is treated as one without objects.
        If ToaKomint.Podigni(SifKup, PodigniOpcii.Postoecki, pgKomint) Then
            ImaObopminki = ToaKomint.ImaObj
        Else
            ImaObopminki = "N"
        End If

        If ImaObopminki = "D" Then

            Dim CmdKomObj As New SqlClient.SqlCommand
            Dim ImeStp As String = "SP_PregledKObjekti"
            Dim DrPomStp As SqlClient.SqlDataReader
            Dim ROK200 As Boolean
            Dim PomObj As String
            Dim ImeObj As String

            Try

                With CmdKomObj
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = ImeStp
                    .Connection = cn

                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", SifKup))
                    .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    DrPomStp = .ExecuteReader(CommandBehavior.Default)
                    While DrPomStp.Read

                        PomObj = DrPomStp("Sifra_Obj").ToString
                        ImeObj = DrPomStp("ImeObj").ToString

                        lstObj.Dodaj(PomObj, ImeObj)

                        ' A row with code "0" is listed but not counted. For example, rows "0",
                        ' "12" and "15" give BrojObj = 2, which keeps the list visible.
                        If PomObj <> "0" Then BrojObj = BrojObj + 1

                    End While
                    DrPomStp.Close()
                    ' The return value is set only after the reader is closed.
                    If System.Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                        ROK200 = True
                    Else
                        ROK200 = False
                    End If

                    ' A nonzero return value from the procedure discards everything read, as if
                    ' the partner had no objects.
                    If ROK200 Then
                        lstObj.OdberiZapis(SifObj)
                    Else
                        lstObj.BrisiCelaLista()
                        BrojObj = 0
                    End If
                End With

            Catch ex As Exception

                ' On an exception, the reader is closed if it is open, and BrojObj keeps whatever
                ' was counted before the failure.
                ROK200 = False

                MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
                If Not DrPomStp Is Nothing Then
                    If Not DrPomStp.IsClosed Then DrPomStp.Close()
                End If

            End Try

        End If

        If BrojObj > 0 Then
            MojDokr.Sifra_Obj = lstObj.SelektiranaSifra
            lstObj.Visible = True
            lblSifra_Obj.Visible = True
        Else
            MojDokr.Sifra_Obj = ""
            ' Focus is moved on with a Tab before the list is hidden, so a hidden control never
            ' keeps the focus.
            If ActiveControl Is lstObj Then SendKeys.Send(vbTab)
            lstObj.Visible = False
            lblSifra_Obj.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Keeps the date, term and due date in step. True derives the due date from the document date
    ''' plus the term, for example the 1st plus 30 days gives the 31st. False derives the term as
    ''' the day count between the two dates. txtRok must hold a number for the first case.
    ''' </summary>
    Private Sub PresmDospevanje(ByVal PresmDatum As Boolean)

        If PresmDatum Then
            txtDatum_dosp.Value = DateAdd(DateInterval.Day, System.Convert.ToDouble(txtRok.Text), txtDatum_dok.Value)
        Else
            txtRok.Text = System.Convert.ToString(DateDiff(DateInterval.Day, txtDatum_dok.Value, txtDatum_dosp.Value))
        End If

    End Sub


    Private Sub txtSifDok_Validated(ByVal Sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated

        Dim DaliMozeDod As Boolean = True

        txtSifDok.Text = txtSifDok.Text.Trim()

        Dim ToaTabDok As BazaTipDok = New BazaTipDok
        Dim pgTabDok As Greski

        ' DaliMozeDod is True, so the layout is switched only when the document type was found.
        If ToaTabDok.Podigni(txtSifDok.Text, PodigniOpcii.Postoecki, pgTabDok) = DaliMozeDod Then
            ' Type "3" works with a receiving unit instead of a partner, so the partner is cleared
            ' and its fields are hidden. Other types clear the receiving unit instead.
            If ToaTabDok.Sifra_Za = "3" Then
                txtSifra_kup.Text = ""
                Call KomintIliPrima("P")
            Else
                txtOrgEdPr.Text = ""
                Call KomintIliPrima("K")
            End If
        End If

        Call Dodeli()

    End Sub
    Private Sub txtBrDok_Validated(ByVal Sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated

        txtBrDok.Text = txtBrDok.Text.Trim()

        Call Dodeli()

    End Sub

    Private Sub txtOrgEdPr_Validated(ByVal Sender As Object, ByVal e As System.EventArgs) Handles txtOrgEdPr.Validated

        txtOrgEdPr.Text = txtOrgEdPr.Text.Trim()


        Call Dodeli()

    End Sub

    Private Sub txtDatum_Dok_Validated(ByVal Sender As Object, ByVal e As System.EventArgs) Handles txtDatum_dok.Validated
        Call PresmDospevanje(True)
    End Sub

    Private Sub txtRok_Validated(ByVal Sender As Object, ByVal e As System.EventArgs) Handles txtRok.Validated

        Call PresmDospevanje(True)

    End Sub
    Private Sub txtDatum_dosp_Validated(ByVal Sender As Object, ByVal e As System.EventArgs) Handles txtDatum_dosp.Validated

        ' Editing the due date updates the term; editing the document date or the term updates the
        ' due date.
        Call PresmDospevanje(False)

    End Sub

    Private Sub txtKto_Validated(ByVal Sender As Object, ByVal e As System.EventArgs) Handles txtKto.Validated

        txtKto.Text = txtKto.Text.Trim()

    End Sub

    ''' <summary>
    ''' "K" shows the partner and object controls and hides the receiving-unit controls; any other
    ''' value does the reverse.
    ''' </summary>
    Private Sub KomintIliPrima(ByVal KomPrima As String)

        If KomPrima = "K" Then

            txtOrgEdPr.Visible = False
            lblOrgEdPr.Visible = False
            lblImeOrgEdPr.Visible = False

            txtSifra_kup.Visible = True
            lblSifra_kup.Visible = True
            lblImeKup.Visible = True
            lstObj.Visible = True
            lblSifra_Obj.Visible = True
        Else
            txtSifra_kup.Visible = False
            lblSifra_kup.Visible = False
            lblImeKup.Visible = False
            lstObj.Visible = False
            lblSifra_Obj.Visible = False

            txtOrgEdPr.Visible = True
            lblOrgEdPr.Visible = True
            lblImeOrgEdPr.Visible = True
        End If

    End Sub

    Private Sub txtSifra_kup_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_kup.Enter

        lblSifra_Obj.Visible = True
        lstObj.Visible = True

    End Sub

    ''' <summary>
    ''' The reload depends on the loaded document having a partner. It looks up the typed code and
    ''' preselects the document's stored object.
    ''' </summary>
    Private Sub txtSifra_kup_Validated(ByVal Sender As Object, ByVal e As System.EventArgs) Handles txtSifra_kup.Validated
        With MojDokr
            If .Sifra_Kup.Trim <> "" Then
                Call ZemiListaObj(txtSifra_kup.Text, .Sifra_Obj)
            End If
        End With

    End Sub
	''' <summary>
	''' Read by ImeObrabotka and NacrtajEkran, so it affects the title and layout only when it is
	''' set before they run.
	''' </summary>
	Public Property KojIzv() As String
		Get
			Return sKojIzv
		End Get
		Set(ByVal Value As String)
			sKojIzv = Value
		End Set
	End Property
End Class
