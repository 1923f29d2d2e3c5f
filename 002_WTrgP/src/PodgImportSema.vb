' Imports the import definitions returned by sp_impifc_daj_master and shows each one as a radio
' button tagged with its DataRow. Checking an option calls sp_impifc_PoslTokenStamp and fills the
' labels with that import's latest token stamp, record count, date and external link. The load
' button opens the ObrImpTxtKalk dialog in Excel or XML mode and then refreshes those labels. The
' step button fetches the step rows from sp_impifc_daj_step and runs each row's stored procedure
' in order. Each step procedure gets the import name and token stamp read back from the labels, so
' the labels must be filled before steps can run.
Imports WTrgP.Konv

Public Class PodgImportSema

    ''' <summary>
    ''' Each row becomes one radio button whose Tag holds the row itself, so OznImpF, ImeImp and
    ''' Tip_File are read back from the row later without a new query.
    ''' </summary>
    Private bTabelaMaster As DataTable
    ''' <summary>
    ''' Replaced by a fresh table on every step run, so rows from an earlier run never mix in.
    ''' </summary>
    Private bTabelaStep As DataTable
    ''' <summary>
    ''' Set by OdrediTekImeImp from the checked option's ImeImp; NajdiPoslTokenStamp and the load
    ''' dialog read it only after that call has refreshed it.
    ''' </summary>
    Private bTekImeImp As String = ""

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        '-------  opsti podatoci :
        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
        '-------  parametarski podatoci za ekran :
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)


        '################################################################################################
        NovGroup(grboxIzv)
        ' VratiPrvAktivenChk later looks for the checked option among grboxIzv.Controls, so the
        ' buttons added here have to end up inside this group.
        NacrtajOpcExport()
        ZavrsiGroup(300)

        '################################################################################################
        NovBezGroup()

        DodLabelaMe("prazen", lblExtOpis)
        lblExtOpis.Font = New Font(TekProm.fontTekNum, 10, FontStyle.Regular)

        DodLabelaMe("prazen", lblDatumVnes)
        lblDatumVnes.Font = lblExtOpis.Font
        ' lblTokenStamp and lblImeImp are more than display: CistoImportPoStep refuses to start
        ' while either is blank, and Izvrsi_Step sends their text as @TokenStamp and @ImeImp.
        DodLabelaMe("prazen", lblTokenStamp)
        lblTokenStamp.Font = lblExtOpis.Font
        DodLabelaMe("prazen", lblImeImp)
        lblImeImp.Font = lblExtOpis.Font
        DodLabelaMe("prazen", lblZapisi)
        lblZapisi.Font = lblExtOpis.Font

        DodButtonMe("vcitaj-file", 15, cmdOdnadvor)
        With cmdOdnadvor
            .BackColor = Color.LightGreen
            .Height = .Height * 2
        End With
        NadoluTekMe(1)

        DodButtonMe("imp-po-sema", 15, cmdImportPoSema)
        With cmdImportPoSema
            .BackColor = Color.LightPink
            .Height = .Height * 2
        End With
        NadoluTekMe(1)

        ' When this field is not blank, its text replaces StepParam3 for every step of the run.
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 20)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()

        grpKadePrikazi.Visible = False
        cmdPrikazi.Visible = False
        cmdDodatni.Visible = False
        DefKontrola()

        ' Fills the labels for the option marked as default. If no option is checked, the user
        ' sees "Import not specified" at load.
        NajdiPoslTokenStamp()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    Private Sub DefKontrola()

    End Sub
    Protected Overrides Sub NaknPoPotv()
        DefKontrola()
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        MsgBox("Function not supported")
        Return

    End Sub


    Private Sub ImportPoSema()
        Dim chAktiven As OpstRadioButton
        Dim tDaliOk As Boolean = True

        If Not tDaliOk Then
            Return
        End If

        Dim tControlType As String

        For Each tKont As Control In grboxIzv.Controls
            tControlType = tKont.GetType().Name

            If tControlType = "OpstCheckBox" Then
                chAktiven = tKont
                If chAktiven.Checked Then
                    Prikaz_1("")
                End If
            End If

        Next
    End Sub

    Private Function LocirajRowMaster(ByVal wKodOpc As String) As DataRow
        Dim i As Integer

        ' Linear scan that returns the first row whose trimmed OznImpF equals the code. Returns
        ' Nothing when no row matches.
        Dim tBroj As Integer = bTabelaMaster.Rows.Count
        Dim tTabela As DataTable = bTabelaMaster

        With tTabela

            For i = 0 To tBroj - 1

                If ObjVoStr(.Rows(i).Item("OznImpF")).Trim = wKodOpc Then
                    Return .Rows(i)
                End If

            Next

        End With

        Return Nothing

    End Function

    Private Sub Prikaz_1(ByVal wKodOpc As String)
        Dim RowToImport As DataRow = LocirajRowMaster(wKodOpc)
        If RowToImport Is Nothing Then Return

    End Sub

    Private Sub NacrtajOpcExport()
        Dim chNew As OpstRadioButton
        Dim lblNew As System.Windows.Forms.Label
        Dim tOpis As String
        Dim tKodNovaOpc As String
        Dim tAktivnaOpc As Boolean

        ' If the query fails, the error has already been shown and no options are drawn.
        If Not Zemi_Master() Then
            Return
        End If
        If bTabelaMaster Is Nothing Then
            Return
        End If
        If bTabelaMaster.Rows Is Nothing Then
            Return
        End If

        Dim i As Integer
        For i = 0 To bTabelaMaster.Rows.Count - 1
            With bTabelaMaster.Rows(i)

                tOpis = ObjVoStr(.Item("OpisImpF_Mask")).Trim
                tKodNovaOpc = ObjVoStr(.Item("OznImpF")).Trim

                ' Only an exact "D" after trimming preselects the option. "d", empty or any other
                ' value leaves it unchecked.
                If ObjVoStr(.Item("Def_Mask")).Trim = "D" Then
                    tAktivnaOpc = True
                Else
                    tAktivnaOpc = False
                End If

            End With

            chNew = New OpstRadioButton
            lblNew = New System.Windows.Forms.Label

            DodPole(PrefixNeKod + tOpis, 9, lblNew, chNew)

            chNew.Checked = tAktivnaOpc
            ' The DataRow kept here is what OdrediTekImeImp casts back to learn which import is
            ' chosen.
            chNew.Tag = bTabelaMaster.Rows(i)

            ' CheckedChanged fires both for the newly checked button and for the one being
            ' unchecked. PromChk ignores the second case.
            AddHandler chNew.CheckedChanged, AddressOf PromChk

        Next

    End Sub

    Private Function Zemi_Master() As Boolean

        Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand
        With cm
            .Connection = WTrgP.modPrv.cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_impifc_daj_master"
            .Parameters.Add(New SqlClient.SqlParameter("@ExpImpDali", "I"))

        End With

        Dim dataAdp As SqlClient.SqlDataAdapter
        Try
            ' A new table on each call, so calling again replaces the option list's source rather
            ' than appending to it.
            bTabelaMaster = New DataTable
            dataAdp = New SqlClient.SqlDataAdapter

            dataAdp.SelectCommand = cm
            dataAdp.Fill(bTabelaMaster)


        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try


        Return True

    End Function

    Private Sub cmdOdnadvor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOdnadvor.Click
        CistoFizickiImport()
    End Sub

    Private Sub CistoFizickiImport()
        Dim TipImport As ObrImpTxtKalk.ImportFormati

        Dim FormImpPasusi As ObrImpTxtKalk

        Dim RowMasterImportInstance As DataRow

        If Not OdrediTekImeImp(RowMasterImportInstance) Then
            MsgBox("Import not specified")
            Return
        End If

        ' Excel is the default. Only a Tip_File of XML in any letter case chooses XML, so " xml "
        ' becomes "XML" after Trim and ToUpper. Empty or any other value stays Excel.
        TipImport = ObrImpTxtKalk.ImportFormati.Excel_F

        Dim tTipFile As String = ObjVoStr(RowMasterImportInstance.Item("Tip_File")).Trim.ToUpper()
        If tTipFile = "XML" Then
            TipImport = ObrImpTxtKalk.ImportFormati.Xml_F
        End If

        FormImpPasusi = New ObrImpTxtKalk("a-qwe", bTekImeImp, TipImport)
        FormImpPasusi.ShowDialog()
        FormImpPasusi.Dispose()

        ' Runs after the modal dialog closes and re-reads the latest stamp for the same import, so
        ' the labels match whatever the load wrote.
        NajdiPoslTokenStamp()
        Return
    End Sub

    Private Function OdrediTekImeImp(ByRef wRowMaster As DataRow) As Boolean
        Dim chAct As OpstRadioButton
        ' Cleared first so callers see Nothing whenever the function returns False.
        wRowMaster = Nothing

        VratiPrvAktivenChk(chAct)
        If chAct Is Nothing Then
            Return False
        End If

        Try
            ' If the Tag is not a DataRow, the cast throws. The Catch reports it and returns
            ' False.
            wRowMaster = CType(chAct.Tag, DataRow)

            With wRowMaster
                bTekImeImp = ObjVoStr(.Item("ImeImp")).Trim

            End With
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try

        Return True

    End Function
    Private Sub VratiPrvAktivenChk(ByRef chAct As OpstRadioButton)
        For Each tKont As Control In grboxIzv.Controls

            ' Returns the first checked radio button in control order. Non-radio controls are
            ' skipped.
            If TypeOf tKont Is OpstRadioButton AndAlso CType(tKont, OpstRadioButton).Checked Then
                chAct = tKont
                Return
            End If

        Next
        chAct = Nothing

    End Sub


    ''' <summary>
    ''' Needs a checked option. It runs the procedure for bTekImeImp and copies four output
    ''' parameters into the labels. On any failure the labels keep their previous text.
    ''' </summary>
    Private Function NajdiPoslTokenStamp() As Boolean
        Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand

        Dim mRowMaster As DataRow = Nothing
        If Not OdrediTekImeImp(mRowMaster) Then
            MsgBox("Import not specified")
            Return False
        End If


        Try

            With cm
                .Connection = WTrgP.modPrv.cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_impifc_PoslTokenStamp"
                .Parameters.Add(New SqlClient.SqlParameter("@ImeImp", bTekImeImp))
                .Parameters.Add(New SqlClient.SqlParameter("@TokenStamp", SqlDbType.BigInt))
                .Parameters("@TokenStamp").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@KolkuZapisi", SqlDbType.BigInt))
                .Parameters("@KolkuZapisi").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Ext_Vrska", SqlDbType.NVarChar, 100))
                .Parameters("@Ext_Vrska").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Vnes", SqlDbType.DateTime))
                .Parameters("@Datum_Vnes").Direction = ParameterDirection.Output
                .ExecuteNonQuery()

                lblTokenStamp.Text = ObjVoStr(cm.Parameters("@TokenStamp").Value).Trim()
                lblExtOpis.Text = ObjVoStr(cm.Parameters("@Ext_Vrska").Value).Trim()
                lblDatumVnes.Text = ObjVoStr(cm.Parameters("@Datum_Vnes").Value).Trim
                Dim tKolkuZapisi As Integer
                tKolkuZapisi = ObjVoInt(cm.Parameters("@KolkuZapisi").Value)

                lblZapisi.Text = tKolkuZapisi.ToString
                lblImeImp.Text = bTekImeImp

            End With

        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try

        Return True

    End Function

    Private Sub cmdImportPoSema_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImportPoSema.Click
        CistoImportPoStep()
    End Sub


    Private Function Zemi_Master_Step(ByVal wOznImpF As String) As Boolean

        Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand
        With cm
            .Connection = WTrgP.modPrv.cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_impifc_daj_step"
            .Parameters.Add(New SqlClient.SqlParameter("@OznImpF", wOznImpF))

        End With

        Dim dataAdp As SqlClient.SqlDataAdapter
        Try
            bTabelaStep = New DataTable
            dataAdp = New SqlClient.SqlDataAdapter

            dataAdp.SelectCommand = cm
            dataAdp.Fill(bTabelaStep)


        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try


        Return True

    End Function

    Private Sub CistoImportPoStep()
        Dim tS As String

        ' Both labels are filled only by a successful NajdiPoslTokenStamp, so this check requires
        ' a current import instance to have been looked up.
        If lblTokenStamp.Text.Trim = "" OrElse lblImeImp.Text.Trim = "" Then
            MsgBox("Undefined import instance")
            Return
        End If

        Dim RowMasterImportInstance As DataRow
        If Not OdrediTekImeImp(RowMasterImportInstance) Then
            MsgBox("Import steps can not start")
            Return
        End If

        ' The step list is keyed by the checked option's OznImpF, not by the name shown in
        ' lblImeImp.
        tS = ObjVoStr(RowMasterImportInstance.Item("OznImpF")).Trim
        If Not Zemi_Master_Step(tS) Then Return

        ' Steps run in the order the procedure returns them. The first step that fails or is
        ' declined stops the run, and steps already done stay done.
        Dim tBroj As Integer = bTabelaStep.Rows.Count
        Dim i As Integer
        With bTabelaStep
            For i = 0 To tBroj - 1
                If Not Import_Step(bTabelaStep.Rows(i)) Then
                    MsgBox("Import procedure NOT COMPLETED")
                    Return
                End If
            Next
        End With

        MsgBox("Import procedure completed")

    End Sub

    Private Function Import_Step(ByVal wRowStep As DataRow) As Boolean
        Dim wMsgPred As String
        Dim wMsgPo As String

        Dim wParam1 As Int32
        Dim wParam2 As String
        Dim wParam3OE As String
        ' Read once for this step and applied to StepParam3 below.
        Dim tOrgEd As String = txtOrgEd.Text.Trim

        Dim tStoredProc As String
        Dim tImeIzv As String

        With wRowStep
            wMsgPred = ObjVoStr(.Item("MsgPred")).Trim
            wMsgPo = ObjVoStr(.Item("MsgPo")).Trim

            wParam1 = ObjVoInt(.Item("StepParam1"))
            wParam2 = ObjVoStr(.Item("StepParam2")).Trim

            ' With txtOrgEd holding "12", @Test3 is "12" whatever StepParam3 holds. With txtOrgEd
            ' empty, StepParam3 is used and may itself be empty.
            If tOrgEd <> "" Then
                wParam3OE = tOrgEd
            Else
                wParam3OE = ObjVoStr(.Item("StepParam3")).Trim
            End If

            tStoredProc = ObjVoStr(.Item("StoredProc")).Trim
            tImeIzv = ObjVoStr(.Item("ImeIzv")).Trim


            MsgBox("NEXT STEP: " & wMsgPred)
            ' A False answer counts as declining and ends the whole run with "NOT COMPLETED".
            If Not Msg.Norrelor("prodolzi-import", DaNe.Ne) Then
                Return False
            End If

            If Not Izvrsi_Step(tStoredProc, wParam1, wParam2, wParam3OE, tImeIzv) Then
                Return False
            End If


            ' The closing message appears only after the step's procedure succeeded and only if
            ' MsgPo is not blank.
            If wMsgPo <> "" Then
                MsgBox(wMsgPo)
            End If

        End With


        Return True

    End Function

    Private Function Izvrsi_Step(ByVal wImeProc As String, ByVal wTest1 As Int32, ByVal wTest2 As String, ByVal wTest3 As String, ByVal wImeIzv As String) As Boolean
        Dim cm As SqlClient.SqlCommand = New SqlClient.SqlCommand

        Try

            With cm
                .Connection = WTrgP.modPrv.cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = wImeProc
                .Parameters.Add(New SqlClient.SqlParameter("@ImeImp", lblImeImp.Text.Trim))
                ' The stamp is taken from the label text, which NajdiPoslTokenStamp last filled.
                .Parameters.Add(New SqlClient.SqlParameter("@TokenStamp", TxtVoLong(lblTokenStamp.Text)))
                .Parameters.Add(New SqlClient.SqlParameter("@Test", wTest1))

                If (ObjVoStr(wTest2).Trim) <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Test2", wTest2))
                If (ObjVoStr(wTest3).Trim) <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Test3", wTest3))


                Dim dataAdp As SqlClient.SqlDataAdapter
                Dim dt As DataTable
                Dim tNumRows As Integer

                Try
                    dt = New DataTable
                    dataAdp = New SqlClient.SqlDataAdapter

                    dataAdp.SelectCommand = cm
                    ' Fill executes the procedure and loads its first result set into dt.
                    dataAdp.Fill(dt)

                    If dt Is Nothing OrElse dt.Rows Is Nothing Then
                        tNumRows = 0
                    Else
                        tNumRows = dt.Rows.Count
                    End If

                    ' Zero rows still counts as success. Exit Try skips the display and the
                    ' function returns True.
                    If tNumRows = 0 Then
                        MsgBox("Step result: No items")
                        Exit Try
                    End If

                    MsgBox(tNumRows.ToString & " Items will be displayed")
                    Dim tDs As DataSet = New DataSet
                    ' The table is wrapped in a DataSet for IzvBrz.ImpRezList, together with the
                    ' step's ImeIzv.
                    tDs.Tables.Add(dt)
                    IzvBrz.ImpRezList(tDs, wImeIzv)


                Catch ex As Exception
                    ' Errors from running the procedure or showing the result are reported here.
                    ' The outer Catch covers failures while building the command.
                    MsgBox(ex.Message)
                    Return False
                End Try

            End With

        Catch ex As Exception
            MsgBox(ex.Message)
            Return False

        End Try

        Return True

    End Function

    ''' <summary>
    ''' Reacts only when the sender becomes checked. When checking one option unchecks another, this
    ''' gives a single lookup instead of two.
    ''' </summary>
    Private Sub PromChk(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tChk As OpstRadioButton
        tChk = CType(sender, OpstRadioButton)
        If tChk.Checked Then
            NajdiPoslTokenStamp()

        End If

    End Sub

End Class
