' Loads documents from the stored procedure sp_OtkupnaLista_Isplatna into an editable grid,
' filtered by org unit, document type, date range, customer and an only-unmarked flag, and lets
' the user type a list number into each row's identif_br cell. A second processing run writes back
' every row whose identif_br no longer matches stidentif_br. Each such row gets its own
' transaction that calls SP_stavi_id_lista. When chKnizUpl is checked, the same transaction
' deletes any earlier closing financial document for the row and saves a new type "280" document.
' The next free list number comes from sp_daj_max_otkuplista and is kept in txtLista, which blank
' or "+" cells copy.
Imports System.Data.SqlClient

Public Class ObrMarkIspLista

    ''' <summary>
    ''' Name given both to the grid and to the loaded DataTable, so the grid binds to the table by
    ''' this name.
    ''' </summary>
    Private bImeTabela As String = "Az_OtkupnaLista_Isplatna"
    Private GreskaProv As New ErrorProvider
    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    ''' <summary>
    ''' Each TugaSifra is built with the label that shows the name for the code typed into it.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Dim lblTipDok As New Label
    Dim lblImeTipDok As New Label
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)

    Dim lblDatDok As New Label
    Private WithEvents txtDatDokOd As New DatumTextBox
    Private WithEvents txtDatDokDo As New DatumTextBox

    Dim lblSifKup As New Label
    Dim lblImeKup As New Label
    Private WithEvents txtSifKup As New TugaSifra("Komint", 6, lblImeKup, Nothing)
    Dim lblKnizUpl As New Label
    Dim lblDatUpl As New Label
    Dim lblBrNal As New Label
    Dim chKnizUpl As New OpstCheckBox
    Dim txtDatUpl As New DatumTextBox
    Dim txtBrNal As New NumTextBox
    Dim lblLista As New Label
    Dim lblOpisLista As New Label
    Dim txtLista As New OpstTextBox
    Dim lblSamoNeMark As New Label
    Dim chkSamoNeMark As New OpstCheckBox

    ''' <summary>
    ''' Table from the last NapolniGrid call. DaliImaZastavanjeVoLista walks it, so it is only read
    ''' once GridPrikazan is true.
    ''' </summary>
    Private TekTabela As DataTable
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Becomes true after the first load, so every later load clears and resets the grid before
    ''' binding new data.
    ''' </summary>
    Private bEdnasVleze As Boolean = False
    ''' <summary>
    ''' Account taken in DrugoLoad from document type "280". It is used as Kto on every financial
    ''' document that PromeniLista saves.
    ''' </summary>
    Private wKtoUpl As String
    Private WithEvents btnPrikLista As New System.Windows.Forms.Button
    Private WithEvents btnPregled As New System.Windows.Forms.Button

    ''' <summary>
    ''' Passes an empty string and AktMoznost to the base form before the designer setup runs.
    ''' </summary>
    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        Dim fontTekBold As New Font(TekProm.fontTekNum, 10)
        Dim fontTek As New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 1280)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        DodPoleMe("datum", 8, lblDatDok, txtDatDokOd)
        DodPoleMeDesnoTxt(1, 8, lblDatDok, txtDatDokDo)

        NadoluTekMe(0.4)

        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)

        DodPoleDesnoOpisMe("komint", 6, lblSifKup, txtSifKup, lblImeKup, 20)

        DodPoleMe("m-vnesupl", 1, lblKnizUpl, chKnizUpl)
        DodPoleMeDesno("p-dat_upl", 8, lblDatUpl, txtDatUpl)
        DodPoleMeDesno("m-brnal-skr", 6, lblBrNal, txtBrNal)

        ' lblOpisLista is AutoSize, so its width follows this text, and the two buttons placed
        ' after it are positioned from that width.
        DodPoleOpisMe("stavi-broj-na-lista", 6, lblLista, txtLista, lblOpisLista, 35)
        lblOpisLista.Text = resTek.GetStrRob("mark-so-space-x")
        lblOpisLista.AutoSize = True
        DodPoleMe("prazen", 8, lblSamoNeMark, chkSamoNeMark)
        chkSamoNeMark.Text = resTek.GetStrRob("m-samonemark")
        With btnPrikLista
            .Location = New System.Drawing.Point(lblOpisLista.Left + lblOpisLista.Width + 10, lblOpisLista.Top)
            .Size = New System.Drawing.Size(100, 30)
            .Text = resTek.GetStrRob("pec-lista")
            .TabStop = False
            .BackColor = Color.LightGreen
        End With
        Me.Controls.Add(Me.btnPrikLista)
        With btnPregled
            .Location = New System.Drawing.Point(btnPrikLista.Left + btnPrikLista.Width + 5, btnPrikLista.Top)
            .Size = New System.Drawing.Size(100, 30)
            .Text = resTek.GetStrRob("priv-pregled")
            .TabStop = True
            .BackColor = Color.LightGreen
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With

        Me.Controls.Add(Me.btnPregled)

        ZavrsiNovBezGroup()
        ' Creates pnlIzv. DajSledenBrojLista calls Refreshiraj on it, so the grid must exist
        ' before the next list number is fetched.
        OtvoriLista()
        DefContainer()
    End Sub


    Protected Overrides Sub DrugoLoad()
        Me.Width = 1000
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        TekstPoraki.Visible = False

        ' The start date is prefilled from DatVre.PrvDatumGod of the current moment. The end date
        ' keeps its default.
        txtDatDokOd.Value = DatVre.PrvDatumGod(Now())

        ' Checked by default, so saving a list also posts financial documents unless the user
        ' clears it.
        chKnizUpl.Checked = True
        DajSledenBrojLista()

        chkSamoNeMark.Checked = True
        chkSamoNeMark.Width += 100

        ' Moves the voucher-number field next to the payment date, 15 px after txtDatUpl and then
        ' 10 px after its label.
        lblBrNal.Left = txtDatUpl.Left + txtDatUpl.Width + 15
        txtBrNal.Left = lblBrNal.Left + lblBrNal.Width + 10

        Dim wGreska As Greski
        Dim wBrNal As String = ""
        Dim wTipDok As New BazaTipDok
        ' Reads document type "280" for the posting account and its Sifra_Nal. If the type is not
        ' found, wBrNal stays "" and the BazaBrNal lookup below gets an empty key.
        If wTipDok.Podigni("280", PodigniOpcii.Postoecki, wGreska) Then
            wKtoUpl = BazaTipDok.PrvoKonto("280")
            wBrNal = wTipDok.Sifra_Nal.ToString
        End If

        Dim wBrNalRec As New BazaBrNal
        If wBrNalRec.Podigni(wBrNal, "", PodigniOpcii.Postoecki, wGreska) Then
            txtBrNal.Text = wBrNalRec.Broj_nal
        End If


        DefKontrola()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    Dim GridPrikazan As Boolean = False
    ''' <summary>
    ''' Pending grid edits are saved only here, before reloading. For example, the user loads the
    ''' grid, types 15 into two rows, then runs processing again: both rows are written, and the
    ''' grid reloads with the new filters.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        If GridPrikazan Then
            DaliImaZastavanjeVoLista()
        End If
        NapolniGrid(txtOrgEd.Text.Trim, txtTipDok.Text.Trim, txtDatDokOd.Value, txtDatDokDo.Value, txtSifKup.Text.Trim)

        DajSledenBrojLista()
        cmdObrabotka.Enabled = False
        JaviPoraka("", False)
        GridPrikazan = True
        cmdObrabotka.Enabled = True
    End Sub

    Private Sub DaliImaZastavanjeVoLista()
        Dim wLista As String
        Dim wStLista As String
        ' Each row whose list number differs from the stored one goes through its own transaction
        ' in ProbajStaviLista. The loop covers every row of the table.
        For k As Integer = 0 To TekTabela.Rows.Count - 1
            Dim wRow As DataRow = TekTabela.Rows(k)
            ' Both values are trimmed before comparison, so "12 " equals "12" and is skipped. A
            ' row going from "" to "12", or from "12" to "", is saved.
            wLista = Konv.ObjVoStr(wRow("identif_br")).Trim
            wStLista = Konv.ObjVoStr(wRow("stidentif_br")).Trim
            If wLista <> wStLista Then
                ProbajStaviLista(wRow)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Dodaj is ignored. The text is shown in a message box with PrefixNeKod in front of it.
    ''' </summary>
    Private Sub JaviGreska(ByVal wPor As String, ByVal Dodaj As Boolean)
        Msg.Kazi(PrefixNeKod + wPor)
    End Sub

    Private Sub JaviPoraka(ByVal wPor As String, ByVal Dodaj As Boolean)
        CistoJavi(wPor, Dodaj)
        TekstPoraki.BackColor = SystemColors.ControlLightLight
    End Sub

    ''' <summary>
    ''' With Dodaj False the panel is replaced. With True the text is appended on a new line, so "a"
    ''' then "b" gives "a", newline, "b".
    ''' </summary>
    Private Sub CistoJavi(ByVal wPor As String, ByVal Dodaj As Boolean)
        If Dodaj = False Then TekstPoraki.Text = ""
        If TekstPoraki.Text <> "" Then TekstPoraki.Text &= vbNewLine
        TekstPoraki.Text &= wPor
    End Sub

    ''' <summary>
    ''' The next list number depends on the org unit passed to sp_daj_max_otkuplista, so it is
    ''' fetched again once a unit is entered.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text <> "" Then
            DajSledenBrojLista()
        End If
        JaviPoraka("", False)
    End Sub

    Private Sub txt_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDatDokOd.Validated, txtDatDokDo.Validated
        JaviPoraka("", False)

    End Sub
    Private Sub DefKontrola()
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' The grid sits at y=190, below the filter fields, and is 1000 px wide to match the form width
    ''' set in DrugoLoad.
    ''' </summary>
    Private Sub OtvoriLista()
        pnlIzv = New NasEditGrid(Me, Me, bImeTabela)
        pnlIzv.Location = New System.Drawing.Point(0, 190)
        pnlIzv.Size = New System.Drawing.Size(1000, 320)
        Me.Controls.Add(pnlIzv)
        DodajHandleri()
    End Sub

#Region " Handleri "

    Private WithEvents pnlIzv As NasEditGrid
    ''' <summary>
    ''' Entering any filter field sets bGridAktiven to False, and entering the grid sets it to True.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtOrgEd.Enter, AddressOf Pole_Enter
        AddHandler txtTipDok.Enter, AddressOf Pole_Enter
        AddHandler txtSifKup.Enter, AddressOf Pole_Enter
        AddHandler txtDatDokOd.Enter, AddressOf Pole_Enter
        AddHandler txtDatDokDo.Enter, AddressOf Pole_Enter
        AddHandler pnlIzv.Enter, AddressOf Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Cell-leave callback handed to the grid in NapolniGrid, and only identif_br is handled. A
    ''' blank or "+" cell takes txtLista, so with txtLista "15" a "+" becomes "15". "x" or "X"
    ''' clears the cell, and any other value is kept. This changes only the DataRow; the database is
    ''' written on the next IzvrsiObrabotka.
    ''' </summary>
    Private Sub IzlezOdPole(ByVal DataRedica As System.Data.DataRow, ByVal ImePole As String, ByVal VrednostNaPoleto As String)
        'vlez stavka
        Dim wIme As String = ImePole.ToLower
        Select Case wIme
            Case "identif_br"
                Dim wVrakja As String = Konv.ObjVoStr(DataRedica("identif_br")).Trim
                If wVrakja = "" OrElse wVrakja = "+" Then
                    wVrakja = txtLista.Text.Trim
                ElseIf wVrakja = "x" OrElse wVrakja = "X" Then
                    wVrakja = ""
                End If
                DataRedica("identif_br") = wVrakja
        End Select
    End Sub

    ''' <summary>
    ''' Key callback handed to the grid. Only F7 acts, by redrawing the grid.
    ''' </summary>
    Private Sub SprovediFunk(ByVal TekRedNulaBaziran As Integer, _
                             ByVal ImeNaPoleto As String _
                             , ByVal MojKey As System.Windows.Forms.Keys _
                             , ByVal EveVrednost As String _
                             , ByVal EveRedica As System.Data.DataRow)
        If MojKey = Keys.F7 Then
            CistoRefresh()
        End If
    End Sub

    Private Sub CistoRefresh()
        pnlIzv.Refreshiraj()
    End Sub

#End Region

    'Citanje od Baza
#Region " Read from DB "
    ''' <summary>
    ''' Empty org unit, document type and customer are sent as DBNull, while both dates are always
    ''' sent. Two extra columns, BrojRed and prazen_00, are added to the result before it is posted
    ''' to the grid.
    ''' </summary>
    Private Function NapolniGrid(ByVal Sifra_Oe As String, _
    ByVal Sifra_Dok As String, _
    ByVal Datum_dok_Od As Date, _
    ByVal Datum_dok_Do As Date, _
    ByVal Sifra_Kup As String) _
    As Boolean
        Dim wBool As Boolean = True
        Dim wSqlComm As New SqlCommand
        Dim wNazivProc As String
        wNazivProc = "sp_OtkupnaLista_Isplatna"
        Dim wDataSet As DataSet
        Dim sqlDA As New SqlDataAdapter
        Dim wColumn As DataColumn
        Dim wSamoMark As String

        ' wBool is True, so this tests whether the only-unmarked box is checked, and then sends
        ' "N" as @SamoMark.
        If chkSamoNeMark.Checked = wBool Then
            wSamoMark = "N"
        End If
        With wSqlComm
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = wNazivProc
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(Sifra_Oe = "", DBNull.Value, Sifra_Oe)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", IIf(Sifra_Dok = "", DBNull.Value, Sifra_Dok)))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Datum_dok_Od))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Datum_dok_Do))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(Sifra_Kup = "", DBNull.Value, Sifra_Kup)))

            .Parameters.Add(New SqlParameter("@SamoMark", wSamoMark))
        End With
        wDataSet = New DataSet
        With sqlDA
            .SelectCommand = wSqlComm
            .Fill(wDataSet, wNazivProc)
        End With

        ' Only the first result set of the procedure is used.
        TekTabela = wDataSet.Tables(0)
        wColumn = New DataColumn("BrojRed", GetType(Integer))
        TekTabela.Columns.Add(wColumn)
        wColumn = New DataColumn("prazen_00", GetType(String))
        TekTabela.Columns.Add(wColumn)
        TekTabela.TableName = bImeTabela
        If bEdnasVleze Then
            pnlIzv.Controls.Clear()
            pnlIzv.ResetGrid()
        End If
        bEdnasVleze = True

        ' If binding fails, the message is shown, but TekTabela already holds the new table.
        Try
            pnlIzv.PostTekRep(wDataSet, AddressOf IzlezOdPole, AddressOf SprovediFunk)
            pnlIzv.Startuvaj()
            pnlIzv.Show()
            pnlIzv.dgIzv.Focus()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rows lacking an org unit, document type or document number are skipped. For all others the
    ''' grid is refreshed after PromeniLista, whatever that returned.
    ''' </summary>
    Private Sub ProbajStaviLista(ByVal wRow As DataRow)
        Dim wSifOe As String
        Dim wSifDok As String
        Dim wBrojDok As String
        Dim wStLista As String
        Dim wLista As String
        Dim wSifKup As String
        Dim wIznos As Decimal
        Dim wFakID As Integer

        wLista = Konv.ObjVoStr(wRow("identif_br")).Trim
        wSifOe = Konv.ObjVoStr(wRow("sifra_oe")).Trim
        wSifDok = Konv.ObjVoStr(wRow("sifra_dok")).Trim
        wBrojDok = Konv.ObjVoStr(wRow("broj_dok")).Trim
        wSifKup = Konv.ObjVoStr(wRow("sifra_kup")).Trim
        wIznos = Konv.ObjVoDec(wRow("VrNeto"))
        wFakID = Konv.ObjVoInt(wRow("AnID"))
        wStLista = Konv.ObjVoStr(wRow("StIdentif_Br")).Trim

        If wSifOe = "" Then Exit Sub
        If wSifDok = "" Then Exit Sub
        If wBrojDok = "" Then Exit Sub

        PromeniLista(wSifOe, wSifDok, wBrojDok, wLista, wSifKup, wIznos, wFakID, wStLista)

        pnlIzv.Refreshiraj()

    End Sub

    ''' <summary>
    ''' Lookups and the new document are prepared first, then one transaction covers the list
    ''' update, the deletion of the old closing document and the save of the new one. Commit happens
    ''' only if every step reports success.
    ''' </summary>
    Private Function PromeniLista(ByVal wSifOe As String, _
    ByVal wSifDok As String, _
    ByVal wBrojDok As String, _
    ByVal wLista As String, _
    ByVal wSifKup As String, _
    ByVal wIznos As Decimal, _
    ByVal wFakID As Integer, _
    ByVal wStLista As String _
    ) As Boolean
        Dim wOk As Boolean = False
        Dim wFinZatv() As FinZatv
        Dim wSqlComm As New SqlCommand
        Dim wTrans As SqlTransaction
        Dim wGreska As Greski
        Dim wAnID As Integer = 0
        Dim wPlatRec As BazaFinDok
        Dim wFinZatvRec As BazaFinDok

        wFinZatvRec = New BazaFinDok
        wPlatRec = New BazaFinDok

        Try

            With wSqlComm
                .CommandType = CommandType.StoredProcedure
                .Connection = cn
            End With
            ' Looks for the earlier closing document whenever the row is being cleared or already
            ' had a stored list. For example, "12" to "13" deletes and reposts, while "" to "13"
            ' only posts.
            If wLista = "" OrElse wStLista <> "" Then
                With wSqlComm
                    .CommandText = "sp_NajdiFinDokZatv"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@AnID", wFakID))
                    ' Output parameter receives the ID of the closing document. A value of 0 or
                    ' less means none was found, and nothing is deleted.
                    .Parameters.Add(New SqlParameter("@AnIDZatv", SqlDbType.Int))
                    .Parameters("@AnIDZatv").Direction = ParameterDirection.Output
                    .Parameters("@AnIDZatv").Value = ""
                    .ExecuteNonQuery()
                    wAnID = Konv.ObjVoInt(.Parameters("@AnIDZatv").Value)
                End With

                If wAnID > 0 Then
                    wPlatRec.PodigniSoID(wAnID)
                End If
            End If

            ' The new document is built before the transaction: Dolzi holds the row amount and
            ' Pobaruva is 0. Brojdok holds the list number, the date comes from txtDatUpl, and one
            ' closing item ties it to the row's AnID for the full amount.
            If chKnizUpl.Checked = True AndAlso wLista <> "" Then
                ReDim wFinZatv(0)
                With wFinZatv(0)
                    .AnID = wFakID
                    .IznZaZatv = wIznos
                End With
                With wFinZatvRec
                    .Odnovo()
                    .ForsNov = True
                    .Sifra_OE = wSifOe
                    .Sifra_Dok = "280"
                    .Broj_dok = .SledenBroj
                    .Sifra_Kup = wSifKup
                    .Sifra_pat = ""
                    .Datum_Dok = txtDatUpl.Value
                    .Pobaruva = 0
                    .Dolzi = wIznos
                    .Brojdok = wLista
                    .Opis = ""
                    .Kto = wKtoUpl
                    .Broj_Nal = Konv.TxtVoInt(txtBrNal.Text)
                    .StavkiZatv = wFinZatv
                End With
            End If
            ' Every database write after this point uses wTrans, so they commit or roll back
            ' together.
            wTrans = cn.BeginTransaction


            With wSqlComm
                .CommandText = "SP_stavi_id_lista"
                .Transaction = wTrans
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@sifra_oe", wSifOe))
                .Parameters.Add(New SqlParameter("@sifra_dok", wSifDok))
                .Parameters.Add(New SqlParameter("@broj_dok", wBrojDok))
                .Parameters.Add(New SqlParameter("@identif_br", wLista))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                ' The procedure's return value is the status, and 0 means success.
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                If System.Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    wOk = True
                End If
            End With

            ' Each step runs only while wOk is still True, so a failed list update skips both the
            ' deletion and the save.
            If chKnizUpl.Checked Then
                If wOk Then
                    If wAnID > 0 Then
                        ' Deletion happens only when PodigniSoID actually loaded the record from
                        ' the database.
                        If wPlatRec.SostObj = SostDataObj.DefiniranOdBaza Then
                            If wPlatRec.Brisi(wGreska, wTrans) Then
                                wOk = True
                            Else
                                wOk = False
                            End If


                        End If
                    End If
                    If wLista <> "" Then
                        If wOk Then
                            If wFinZatvRec.Zacuvaj(wGreska, wTrans) Then
                                wOk = True
                            Else
                                wOk = False
                            End If

                        End If
                    End If
                End If
            End If


            ' On rollback the message names the document, formatted by UnvFormat.OeDokBroj, and
            ' appends wGreska.Poraka.
            If wOk Then
                wTrans.Commit()
            Else
                wTrans.Rollback()
                JaviGreska("Ne e zapisana listata za dokument " & UnvFormat.OeDokBroj(wSifOe, wSifDok, wBrojDok) & " " & wGreska.Poraka, False)
            End If
        Catch ex As Exception
            Try
                wTrans.Rollback()
            Catch ex1 As Exception
            End Try
            wOk = False
            JaviGreska(ex.Message, False)
        End Try

        Return wOk
    End Function

    Private Function DajSledenBrojLista() As Boolean
        Dim wSqlComm As SqlCommand
        Dim wNazivProc As String
        Dim wOk As Boolean = False
        Dim wSledenBroj As Integer = 0

        wSqlComm = New SqlCommand
        wNazivProc = "sp_daj_max_otkuplista"
        Try
            With wSqlComm
                .CommandType = CommandType.StoredProcedure
                .CommandText = wNazivProc
                .Connection = cn
                .Parameters.Clear()
                If txtOrgEd.Text <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_OE", txtOrgEd.Text))
                End If
                .Parameters.Add(New SqlParameter("@identif_br", wSledenBroj))
                .Parameters("@identif_br").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                ' Exceptions are swallowed. If this call throws, wSledenBroj stays 0 and txtLista
                ' becomes "1".
                .ExecuteNonQuery()
                wSledenBroj = Konv.ObjVoInt(.Parameters("@identif_br").Value)

                If System.Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    wOk = True
                End If
            End With

        Catch ex As Exception

        End Try

        ' A negative result leaves txtLista unchanged.
        If wSledenBroj >= 0 Then
            txtLista.Text = Konv.ObjVoStr(wSledenBroj + 1)
        End If

        ' Redraws the grid and pumps the message queue, so it repaints before control returns.
        pnlIzv.Refreshiraj()
        pnlIzv.Invalidate()
        Application.DoEvents()
        Return wOk
    End Function

    ''' <summary>
    ''' Prints the list for the current filters and txtLista value. The flag passed is False when no
    ''' list number is entered.
    ''' </summary>
    Private Sub btnPrikLista_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrikLista.Click
        Dim wLista As String = txtLista.Text.Trim
        Dim wLDaliPostoi As Boolean = True
        If wLista = "" Then
            wLDaliPostoi = False
        End If
        IzvEdnost.OtkupnaLista("G", txtOrgEd.Text.Trim, txtTipDok.Text.Trim, txtDatDokOd.Value, txtDatDokDo.Value, wLDaliPostoi, txtSifKup.Text.Trim, True, wLista, "", "")

    End Sub
#End Region

    ''' <summary>
    ''' Opens the preview with the org unit untrimmed and both dates converted to strings.
    ''' </summary>
    Private Sub btnPregled_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPregled.Click
        IzvEdnost.PreglOtkupListi("G", txtOrgEd.Text, txtDatDokOd.Value.ToString, txtDatDokDo.Value.ToString)
    End Sub

End Class
