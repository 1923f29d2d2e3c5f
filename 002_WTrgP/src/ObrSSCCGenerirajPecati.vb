' Lets the user generate a chosen number of codes and reprint existing ones. IzvrsiObrabotka
' passes the count and the SSCCPrefix setting to Generiraj_I_Pecati_SSCC. For each code, that
' method runs the stored procedures sp_SSCCGenerator and sp_ZacuvajSSCC in a transaction of its
' own on the shared connection cn, then hands the committed code to PecEtikNov. On the right
' panel, entering an org unit, document type and number looks the document up through MojDokr and
' shows its code in lblSSCCKod. The print button passes either that shown code or every item row's
' code of the document to PecEtikNov.
Partial Public Class ObrSSCCGenerirajPecati

    Private GreskaProv As New ErrorProvider
    Private lblKolkuSSCC As Label = New Label
    Private txtKolkuSSCC As NumTextBox = New NumTextBox("0+")
    ''' <summary>
    ''' Read once when the form is created, then passed unchanged to every generation run.
    ''' </summary>
    Private SSCCPrefix As String = TekParam.ZemiStr("SSCCPrefix")
    Private lblOrgEd As Label = New Label
    Private lblImeOrgEd As Label = New Label
    Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblSifraDok As Label = New Label
    Private lblImeDok As Label = New Label
    Private WithEvents txtSifraDok As TugaSifra = New TugaSifra("TipDok", 6, lblImeDok, GreskaProv)
    Private lblBrDok As Label = New Label
    Private WithEvents txtBrDok As NumTextBox = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblPrepecSporedSt As Label = New Label
    Private chPrepecSporedSt As OpstCheckBox = New OpstCheckBox
    Private WithEvents btnPecati As System.Windows.Forms.Button = New System.Windows.Forms.Button
    ''' <summary>
    ''' Reused for every lookup rather than recreated, so Odnovo runs before the keys are set.
    ''' </summary>
    Private MojDokr As BazaDokr = New BazaDokr
    Dim gr As Greski

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' The left panel holds only the count field; the right panel holds the document keys, the code
    ''' display and the reprint controls.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        Me.OpstiPodatociForma("meni-promlok", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.5)
        DodPoleMe("kolku_sscc", 2, lblKolkuSSCC, txtKolkuSSCC)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        NovBezGroup()
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-SifDok", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)
        DodPoleMe("m-brdok", 6, lblBrDok, txtBrDok)
        DodPoleMe("sscc-kod", 16, lblSSCC, lblSSCCKod)
        DodPoleMe("prepec-spored-st", 12, lblPrepecSporedSt, chPrepecSporedSt)
        DodButtonMe("prepecati_SSCC", 10, btnPecati)

        ZavrsiNovBezGroup()
    End Sub
    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Height = 100
        ' Both widths move by the same 80 so the text box stays clear of the wider label.
        txtKolkuSSCC.Left += 80
        lblKolkuSSCC.Width += 80
        MyBase.ActiveControl = txtKolkuSSCC
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 470
    End Function

    ''' <summary>
    ''' The count is converted from the text box; a count of 0 skips the loop and leaves an empty
    ''' message. The last generated code returned in noviSSCC is not used here.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim Por As String
        Dim noviSSCC As String
        Generiraj_I_Pecati_SSCC(Konv.TxtVoInt(txtKolkuSSCC.Text), Por, noviSSCC, SSCCPrefix)
        TekstPoraki.Text = Por
    End Sub

    Private Sub txtBrDok_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBrDok.KeyDown
        'Ako se stisnal F12
        If e.KeyCode = Keys.F12 Then
            ' The number is filled in only when both org unit and document type are non-blank
            ' after trimming.
            If txtOrgEd.Text.Trim <> "" AndAlso txtSifraDok.Text.Trim <> "" Then _
            txtBrDok.Text = UnvPreglBrDok.PreglBrDok(txtOrgEd.Text, txtSifraDok.Text)

        End If
    End Sub
    Private Sub txt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
    txtSifraDok.Validated, txtBrDok.Validated, txtOrgEd.Validated

        Dim SSCC As String
        ' Any empty key clears the label, so a code from an earlier lookup is never left showing.
        ' These checks are untrimmed, so spaces alone count as filled.
        If txtBrDok.Text <> "" And txtSifraDok.Text <> "" And txtOrgEd.Text <> "" Then

            With MojDokr
                .Odnovo()
                .Sifra_oe = txtOrgEd.Text
                .Sifra_dok = txtSifraDok.Text
                .Broj_dok = txtBrDok.Text
                lblSSCCKod.Text = .SSCC_Oznaka

            End With
        Else
            lblSSCCKod.Text = ""
        End If


    End Sub


    ''' <summary>
    ''' Success requires the trimmed output to be at least 18 characters. For example, a
    ''' 17-character result returns False and the caller rolls back.
    ''' </summary>
    Private Shared Function GenerirajSSCC(ByVal mojaTrans As SqlClient.SqlTransaction, _
                                          ByRef SSCC_Oznaka As String, ByVal SSCCPrefix As String) As Boolean
        Dim cmd As New SqlClient.SqlCommand
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SSCCGenerator"

                .Transaction = mojaTrans

                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@SSCCPrefix", SSCCPrefix))
                ' Declared as fixed-width Char 18, so trailing padding is removed by the Trim
                ' below before the length check.
                .Parameters.Add(New SqlClient.SqlParameter("@SSCCFinal", SqlDbType.Char, 18))
                .Parameters("@SSCCFinal").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                SSCC_Oznaka = Konv.ObjVoStr(.Parameters("@SSCCFinal").Value).Trim
                If SSCC_Oznaka = "" OrElse SSCC_Oznaka.Length < 18 Then
                    GenerirajSSCC = False
                Else
                    GenerirajSSCC = True
                End If
            End With
        Catch ex As Exception
            ' After the message the function returns its default False, which makes the caller
            ' roll back.
            MsgBox(ex.ToString)
        End Try
    End Function
    Private Shared Function ZacuvajSSCC(ByVal mojaTrans As SqlClient.SqlTransaction, _
                                        ByVal SSCC_Oznaka As String) As Boolean
        Dim cmd As New SqlClient.SqlCommand
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZacuvajSSCC"

                .Transaction = mojaTrans

                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@SSCC_Oznaka", SSCC_Oznaka))
                ' Every code is stored with "N" in @Upotreben at creation.
                .Parameters.Add(New SqlClient.SqlParameter("@Upotreben", "N"))
                .ExecuteNonQuery()
            End With
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Each code gets its own transaction, so one failure rolls back only that iteration and the
    ''' loop goes on. For example, with wKolku 3 and the second generation failing, Poraka gets two
    ''' lines and KojSSCC holds the third code. An exception stops the remaining iterations, and the
    ''' function then returns its default False.
    ''' </summary>
    Public Shared Function Generiraj_I_Pecati_SSCC( _
        ByVal wKolku As Integer, ByRef Poraka As String, ByRef KojSSCC As String, ByVal SSCCPrefix As String _
        ) As Boolean
        Dim i As Integer
        Dim mojaTrans As SqlClient.SqlTransaction
        Dim SSCC As String

        Try
            Poraka = ""
            For i = 1 To wKolku
                mojaTrans = cn.BeginTransaction
                If GenerirajSSCC(mojaTrans, SSCC, SSCCPrefix) Then
                    If ZacuvajSSCC(mojaTrans, SSCC) Then
                        mojaTrans.Commit()
                        ' Label creation is skipped only when KojaFirma equals that one value and
                        ' DaliSSCCEdenArtPriem is "D".
                        If TekParam.KojaFirma <> "OBBEVIA" OrElse TekParam.DaliSSCCEdenArtPriem <> "D" Then
                            Try
                                ' Errors here are ignored because the code has already been
                                ' committed and must stay saved.
                                Dim PecEtik As New PecEtikNov(Nothing, SSCC, "C:\ib\Etiketi\SSCC.xml")
                            Catch ex As Exception

                            End Try
                        End If


                        ' Lets the form process pending messages between codes during long runs.
                        Windows.Forms.Application.DoEvents()
                        Poraka &= vbCrLf & "Generiran SSCC: " & SSCC
                        KojSSCC = SSCC
                    Else
                        mojaTrans.Rollback()
                    End If
                Else
                    mojaTrans.Rollback()
                End If

            Next
            Generiraj_I_Pecati_SSCC = True

        Catch ex As Exception
            MsgBox(ex.ToString)
            Try
                ' Tries to roll back the current iteration's transaction. Any error, such as one
                ' from an already committed transaction, is ignored.
                mojaTrans.Rollback()
            Catch ex1 As Exception

            End Try
        End Try
    End Function
    Protected Overrides Sub NaknPoPotv()
        ' Focus returns to the count field so the next run can be typed at once.
        MyBase.ActiveControl = txtKolkuSSCC
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-izv_prom_ceni", "a-katart", "a-pregart", "a-kartart", "a-tekzal", "a-ispfakt"}
    End Function
    ''' <summary>
    ''' The checkbox picks the source. Checked loads the existing document by its three keys and
    ''' passes each item row's code; unchecked uses the code shown in lblSSCCKod.
    ''' </summary>
    Private Sub btnPecati_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPecati.Click
        Dim broj As Integer
        Dim podigDokr As New BazaDokr
        Dim mojStavr As New BazaMagStavr
        Dim gr As Greski = Nothing

        If chPrepecSporedSt.Checked Then
            If podigDokr.Podigni(txtOrgEd.Text, txtSifraDok.Text, txtBrDok.Text, , , PodigniOpcii.Postoecki, gr) Then
                Dim MagStav() As BazaMagStavr.MagStavrStav
                Dim PP As PecEtikNov
                BazaMagStavr.UnvPodigniMagStavr(cn, podigDokr.DokrID, MagStav)
                Dim i As Integer = 0
                Dim Dolz As Int32 = MagStav.Length
                ' With no item rows nothing is passed on and no message is shown.
                If Dolz > 0 Then
                    For i = 0 To Dolz - 1
                        PP = New PecEtikNov(Nothing, MagStav(i).SSCC, "C:\ib\Etiketi\SSCC.xml")
                    Next

                End If
            End If
        Else
            If lblSSCCKod.Text <> "" Then
                Dim PP As PecEtikNov
                PP = New PecEtikNov(Nothing, lblSSCCKod.Text, "C:\ib\Etiketi\SSCC.xml")
            Else
                ' Shown when no document code has been looked up or the lookup cleared it.
                Msg.Por("nedefiniran-sscc")
            End If


        End If

    End Sub

End Class
