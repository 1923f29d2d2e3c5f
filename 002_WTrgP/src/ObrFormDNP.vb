' Lets the user filter documents by an organisational-unit code, a comma-separated list of
' document-type codes and a date range, then mark some of them and turn the marked ones into one
' new document. The Show button runs NapolniGrid, which fills TekTabela from sp_Anal_MatDok_List
' and shows it in the grid. VidiPress and cmdSite_Click set the MarkDok column, and PresmSuma
' totals the marked rows. IzvrsiObrabotka runs CistObr, which gathers the marked documents, asks
' NajdiArtKolic for their item quantities and builds a document with NapraviDokr. In one
' transaction it then stamps each source document with status "F" and saves the new one. A load
' must come before marking or processing, because every later step reads TekTabela.
Imports System.Data.SqlClient

Partial Public Class ObrFormDNP
    Inherits ObrOpst

    ''' <summary>
    ''' The grid is created in OtvoriLista and reused for every load. NapolniGrid clears and resets
    ''' it on each later load.
    ''' </summary>
    Private WithEvents pnlIzv As NasEditGrid
    ''' <summary>
    ''' The grid is built with this name, and NapolniGrid renames each loaded table to it, so both
    ''' sides refer to the same table.
    ''' </summary>
    Private bImeTabela As String = "Az_Mark_Ispr"

    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox
    Private PorakaCekajPec As JaviPor

    Private lblDatOd As New Label
    Private WithEvents txtDatOd As New DatumTextBox
    Private lblDatDo As New Label
    Private WithEvents txtDatDo As New DatumTextBox
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
    Private lblTipDokList As New Label
    Private txtTipDokList As New OpstTextBox
    Private lblMarza As New Label
    Private txtMarza As New NumTextBox


    Private lblNaslovSumaDok As New Label
    Private lblNaslovSumaNab As New Label
    Private lblNaslovSumaNabMarza As New Label
    Private lblSumaDok As New Label
    Private lbltxtSumaDok As New Label
    Private lbltxtSumaNab As New Label
    Private lbltxtSumaNabMarza As New Label

    Private WithEvents cmdPrikazi As New Button
    Private WithEvents cmdSite As New Button

    ''' <summary>
    ''' Identifies one marked source document by unit, type and number. CistObr collects these and
    ''' MarkirajDok sends them to sp_Stavi_StatusDok.
    ''' </summary>
    Private Structure OeDokBr
        Public Sifra_Oe As String
        Public Sifra_Dok As String
        Public Broj_Dok As String
    End Structure

    ''' <summary>
    ''' Holds the last loaded result plus the added MarkDok column. It is Nothing until the first
    ''' load and is emptied after a successful processing run.
    ''' </summary>
    Private TekTabela As DataTable
    ''' <summary>
    ''' Set to True when focus enters the grid and to False when it enters any filter field (see
    ''' DodajHandleri).
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Becomes True after the first NapolniGrid call, so only later loads clear and reset the grid
    ''' before posting new data.
    ''' </summary>
    Private bEdnasVleze As Boolean = False

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()

        Dim Font10 As New Font(TekProm.fontTekNum, 10)
        Dim FontT10 As New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", TocnaVisina(), TekProm.fontTekNum, 9, 900)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        '-------------------- leva strana ---------------
        NovContainer(pnlLev)
        NovGroup(grboxOsn)

        DodPoleOpis("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        txtOrgEd.Text = "21"
        DodPoleDesno("p-TD", 20, lblTipDokList, txtTipDokList)
        ' Default type codes. Spaces typed between codes are removed by IscistiBlank before the
        ' list reaches a stored procedure.
        txtTipDokList.Text = "6,7,8,9"

        DodPole("m-datdok", 8, lblDatOd, txtDatOd)
        ' The range defaults to run from DatVre.PrvDatumGod(today) up to today.
        txtDatOd.Value = DatVre.PrvDatumGod(Date.Today)
        DodPoleDesnoTxt(1, 8, lblDatOd, txtDatDo)
        ' Places the end date on the same row, 20 pixels to the right of the start date.
        txtDatDo.Location = New Point(txtDatOd.Left + txtDatOd.Width + 20, txtDatDo.Top)
        txtDatDo.Value = Date.Today

        DodLabelaDesno(1, 12, lblNaslovSumaDok, "Vlera me TVSH", 30)
        lblNaslovSumaDok.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        DodLabelaDesno(2, 12, lblNaslovSumaNab, "Kost me TVSH", 30)
        lblNaslovSumaNab.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        DodLabelaDesno(3, 12, lblNaslovSumaNabMarza, "Vlera me marzha", 30)
        lblNaslovSumaNabMarza.TextAlign = System.Drawing.ContentAlignment.MiddleRight

        DodPole("m-DMarza", 8, lblMarza, txtMarza)
        ' The default percentage is used twice as a factor (1 + m/100): in PresmSuma for the third
        ' total and in NajdiArtKolic for each item price.
        txtMarza.Text = "5"

        DodPoleDesno("prazen", 8, lblSumaDok, lbltxtSumaDok)
        ' The three total labels sit in a row 15 pixels apart, all the same size as this one. The
        ' caption labels are then moved over them so each caption lines up with its value.
        lbltxtSumaDok.Left += 105
        lbltxtSumaDok.BorderStyle = BorderStyle.FixedSingle
        With lbltxtSumaNab
            .Location = New Point(lbltxtSumaDok.Left + lbltxtSumaDok.Width + 15, lbltxtSumaDok.Top)
            .Size = lbltxtSumaDok.Size
            .BorderStyle = BorderStyle.FixedSingle
            grboxOsn.Controls.Add(lbltxtSumaNab)
        End With
        With lbltxtSumaNabMarza
            .Location = New Point(lbltxtSumaNab.Left + lbltxtSumaNab.Width + 15, lbltxtSumaNab.Top)
            .Size = lbltxtSumaDok.Size
            .BorderStyle = BorderStyle.FixedSingle
            grboxOsn.Controls.Add(lbltxtSumaNabMarza)
        End With

        With lblNaslovSumaDok
            .Left = lbltxtSumaDok.Left
            .Width = lbltxtSumaDok.Width
        End With
        With lblNaslovSumaNab
            .Left = lbltxtSumaNab.Left
            .Width = lbltxtSumaNab.Width
        End With
        With lblNaslovSumaNabMarza
            .Left = lbltxtSumaNabMarza.Left
            .Width = lbltxtSumaNabMarza.Width
        End With

        With cmdPrikazi
            ' The Show and All buttons follow the percentage field on the same row.
            .Location = New Point(txtMarza.Left + txtMarza.Width + 15, txtMarza.Top)
            .Size = New Size(100, 30)
            .Text = resTek.GetStrRob("p-prik")

            .BackColor = Color.FromArgb(204, 232, 214)
            grboxOsn.Controls.Add(cmdPrikazi)
            .BringToFront()
        End With
        With cmdSite
            .Location = New Point(cmdPrikazi.Left + cmdPrikazi.Width + 5, cmdPrikazi.Top)
            .Size = New Size(100, 30)
            .Text = resTek.GetStrRob("site") & "  *"

            .BackColor = Color.FromArgb(204, 232, 214)
            grboxOsn.Controls.Add(cmdSite)
            .BringToFront()
        End With

        ZavrsiGroup(880)

        ' Creates the grid only after the filter group is finished. The grid is placed below it,
        ' at y = 129.
        OtvoriLista()

        '-------------------- desna strana ---------------
        NovContainer(pnlDesen)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        ' The form is widened to the filter group's width plus 170 pixels.
        Me.Width = grboxOsn.Width + 170
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        TekstPoraki.Visible = False

        ' A separate wait message, shown only while the new document is printing in CistObr.
        PorakaCekajPec = New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Nisto)

        DefKontrola()
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 580
    End Function


    Private Sub cmdPrikazi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrikazi.Click

        ' Both the unit and the type list are required before loading. The dates always hold a
        ' value.
        If txtOrgEd.Text.Trim = "" Then
            JaviGreska("Nj.Org must be specified", False)
            Exit Sub
        End If
        If txtTipDokList.Text.Trim = "" Then
            JaviGreska("Tip dok. must be specified", False)
            Exit Sub
        End If

        ' Reloading replaces TekTabela with fresh rows, so all earlier marks are lost and the
        ' totals drop back to the new table's marked rows.
        Call NapolniGrid(txtOrgEd.Text, txtTipDokList.Text.Trim, txtDatOd.Value, txtDatDo.Value)
        Call PresmSuma()
    End Sub

#Region "Obrabotka"
    Protected Overrides Sub IzvrsiObrabotka()

        ' The button stays disabled while CistObr runs and is enabled again when it returns.
        cmdObrabotka.Enabled = False
        Call JaviPoraka("", False)

        Call CistObr()

        cmdObrabotka.Enabled = True
    End Sub

#End Region

#Region "Poraki i greski"
    ''' <summary>
    ''' Errors go to a modal message box, not to the TekstPoraki area.
    ''' </summary>
    Private Sub JaviGreska(ByVal wPor As String, ByVal Dodaj As Boolean)
        MsgBox(wPor)
    End Sub

    Private Sub JaviPoraka(ByVal wPor As String, ByVal Dodaj As Boolean)
        CistoJavi(wPor, Dodaj)
        TekstPoraki.BackColor = SystemColors.ControlLightLight
    End Sub

    ''' <summary>
    ''' When Dodaj is False the message replaces the text. When it is True the message is added on a
    ''' new line: "A" then "B" with Dodaj = True gives "A" &amp; vbCrLf &amp; "B".
    ''' </summary>
    Private Sub CistoJavi(ByVal wPor As String, ByVal Dodaj As Boolean)
        If Dodaj = False Then TekstPoraki.Text = ""
        If TekstPoraki.Text <> "" Then TekstPoraki.Text &= vbCrLf
        TekstPoraki.Text &= wPor
    End Sub

#End Region

    ''' <summary>
    ''' Leaving any filter field clears the message area.
    ''' </summary>
    Private Sub txt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatOd.Validated, txtDatDo.Validated, txtOrgEd.Validated
        Call JaviPoraka("", False)
    End Sub

    Private Sub DefKontrola()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' An array declared with bound -1 has zero elements, so the form shows no left-menu
        ' entries.
        Dim maMeni(-1) As String
        Return maMeni
    End Function


#Region "Crtanje i rabota so lista"
    Private Sub OtvoriLista()

        pnlIzv = New NasEditGrid(Me, Me, bImeTabela)

        With pnlIzv
            .Location = New Point(0, 129)
            .Size = New Size(850, 333)
        End With
        Me.Controls.Add(pnlIzv)

        ' Keeps Tab moving between the filter fields instead of stopping on the grid.
        pnlIzv.TabStop = False
        pnlIzv.dgIzv.TabStop = False

        Call DodajHandleri()
    End Sub
    Private Sub DodajHandleri()
        AddHandler txtOrgEd.Enter, AddressOf Me.Pole_Enter
        AddHandler txtTipDokList.Enter, AddressOf Me.Pole_Enter
        AddHandler txtDatOd.Enter, AddressOf Me.Pole_Enter
        AddHandler txtDatDo.Enter, AddressOf Me.Pole_Enter

        AddHandler pnlIzv.Enter, AddressOf Me.Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' A key callback from the grid. Only F7 acts here, redrawing the grid from TekTabela.
    ''' </summary>
    Private Sub SprovediFunk(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal MojKey As Keys, ByVal EveVrednost As String, ByVal EveRedica As DataRow)
        If MojKey = Keys.F7 Then
            Call CistoRefresh()
        End If
    End Sub
    Private Sub CistoRefresh()
        pnlIzv.Refreshiraj()
    End Sub
    Private Function NapolniGrid(ByVal wSifOe As String, ByVal wSifDokList As String, ByVal DatOd As Date, ByVal DatDo As Date) As Boolean
        Dim cmd As New SqlCommand
        Const NazivPS As String = "sp_Anal_MatDok_List"
        Dim sqlAdapter As New SqlDataAdapter

        ' The list is passed ByRef, so the spaces are removed from the local copy: "6, 7,8"
        ' becomes "6,7,8".
        Call IscistiBlank(wSifDokList)

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazivPS
            .Parameters.Add(New SqlParameter("@Sifra_OE", wSifOe))
            .Parameters.Add(New SqlParameter("@Sifra_Dok_List", wSifDokList))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DatOd))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DatDo))
            .Parameters.Add(New SqlParameter("@OsvenStat", "F"))
        End With

        Dim dsRez As New DataSet
        With sqlAdapter
            .SelectCommand = cmd
            .Fill(dsRez, NazivPS)
        End With

        ' Only the first result table is used.
        TekTabela = dsRez.Tables(0)

        Dim wCol As DataColumn
        ' MarkDok holds "*" for a marked row. VidiPress, cmdSite_Click, PresmSuma and CistObr all
        ' test for this value.
        wCol = New DataColumn("MarkDok", GetType(System.String))
        TekTabela.Columns.Add(wCol)
        wCol = New DataColumn("prazen_00", GetType(System.String))  'za site nesto da neposle originalnata kolona brojdok (da se koristi za MarkAll)
        TekTabela.Columns.Add(wCol)

        ' Renamed so the table name matches the one the grid was built with.
        TekTabela.TableName = bImeTabela

        ' On a reload, the grid's child controls and state are cleared before the new data set is
        ' posted.
        If bEdnasVleze = True Then
            pnlIzv.Controls.Clear()
            pnlIzv.ResetGrid()
        End If
        bEdnasVleze = True

        Try
            ' Hands the grid the data set and three callbacks: IzlezOdPole (leaving a field),
            ' SprovediFunk (function keys) and VidiPress (typed characters).
            pnlIzv.PostTekRep(dsRez, AddressOf Me.IzlezOdPole, AddressOf Me.SprovediFunk, AddressOf Me.VidiPress)
            pnlIzv.Startuvaj()
            pnlIzv.Show()
            pnlIzv.dgIzv.Focus()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    Private Sub IzlezOdPole(ByVal EveRedica As DataRow, ByVal ImeNaPoleto As String, ByVal EveVrednost As String)
    End Sub

    ''' <summary>
    ''' Handles a typed character on the current row. "*" or "+" marks it, "-" unmarks it, and a
    ''' space toggles it. Any other character is ignored. Each change redraws the grid and
    ''' recalculates the totals.
    ''' </summary>
    Private Sub VidiPress(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal EveVrednost As String, ByVal EveRedica As DataRow)

        ' No current row means there is nothing to mark.
        If EveRedica Is Nothing Then Exit Sub

        If EveVrednost = "*" OrElse EveVrednost = "+" Then
            EveRedica.Item("MarkDok") = "*"
            Call CistoRefresh()
            Call PresmSuma()
        ElseIf EveVrednost = "-" Then
            EveRedica.Item("MarkDok") = ""
            Call CistoRefresh()
            Call PresmSuma()
        ElseIf EveVrednost = " " Then
            ' Any value other than "*" counts as unmarked, so a space on an unmarked row sets "*".
            Dim nst As String = Konv.ObjVoStr(EveRedica.Item("MarkDok"))
            If nst = "*" Then
                nst = ""
            Else
                nst = "*"
            End If
            EveRedica.Item("MarkDok") = nst
            Call CistoRefresh()
            Call PresmSuma()
        End If
    End Sub

#End Region

#Region "Obrabotka"
    ''' <summary>
    ''' Collects the marked documents, builds the new document and saves it together with the status
    ''' stamps.
    ''' </summary>
    Private Sub CistObr()
        '1. Se napolnuva tabela so dok sto treba da se obrabotat
        '2. Se vrakaat Dok i broj
        '3. Za tie dok se naoga kol i iznosi po konkreten art.br. magacin posebno

        If TekTabela Is Nothing Then
            ' PorakaCekaj is cleared on every exit path of this method, including this early one.
            PorakaCekaj.Brisi()
            Exit Sub
        End If

        Dim iTekTab As Integer = TekTabela.Rows.Count

        '------------ napolni tabela so dokumenti-------------
        Dim r As Integer = 1000
        ' The array starts with 1001 slots (0 to 1000) and grows 1000 slots at a time, while i
        ' holds the last filled index. The 1002nd mark makes i = 1001, which is greater than r, so
        ' r becomes 2000.
        Dim acOeDokBr(r) As OeDokBr
        Dim i As Integer = -1

        Dim TekRed As DataRow
        Dim sListaDokBr As String = ""
        Dim acStavr() As Stavr
        For o As Integer = 0 To iTekTab - 1
            TekRed = TekTabela.Rows(o)

            With TekRed
                ' Only marked rows with a Sifra_Oe above 0 are taken, the same rule PresmSuma and
                ' cmdSite_Click apply.
                If Konv.ObjVoStr(.Item("MarkDok")).Trim = "*" AndAlso Konv.ObjVoInt(.Item("Sifra_Oe")) > 0 Then
                    Dim MojOeDokBr As OeDokBr
                    MojOeDokBr.Sifra_Oe = Konv.ObjVoStr(.Item("Sifra_Oe"))
                    MojOeDokBr.Sifra_Dok = Konv.ObjVoStr(.Item("Sifra_Dok"))
                    MojOeDokBr.Broj_Dok = Konv.ObjVoStr(.Item("Broj_Dok"))
                    i += 1
                    If i > r Then
                        r = r + 1000
                        ReDim Preserve acOeDokBr(r)
                    End If
                    acOeDokBr(i) = MojOeDokBr

                    ' The list carries only document numbers, joined by commas, e.g. "12,15,40".
                    ' The unit and type list go to NajdiArtKolic as separate arguments.
                    If sListaDokBr = "" Then
                        sListaDokBr = MojOeDokBr.Broj_Dok
                    Else
                        sListaDokBr &= "," & MojOeDokBr.Broj_Dok
                    End If

                End If
            End With
        Next

        ' This trims the array to the i+1 collected entries. With nothing marked, i stays -1 and
        ' processing stops here without creating a document.
        ReDim Preserve acOeDokBr(i)
        If i < 0 Then
            PorakaCekaj.Brisi()
            Exit Sub
        End If
        '------------ kraj napolni tabela so dokum------------

        Call NajdiArtKolic(acStavr, txtOrgEd.Text, txtTipDokList.Text, sListaDokBr, Konv.TxtVoDec(txtMarza.Text))


        '=====================================================================
        '------------ kreiraj dokument -------------
        Dim MojDokr As BazaDokr
        ' The document is built before the transaction starts. Only the status stamps and the save
        ' run inside it.
        Call NapraviDokr(MojDokr, acStavr, txtOrgEd.Text, txtDatDo.Value)

        Dim sqlTrans As SqlClient.SqlTransaction
        ' Uses one transaction on cn, so the status stamps and the new document are committed or
        ' rolled back together.
        sqlTrans = cn.BeginTransaction

        Dim Uspeh As Boolean = False

        Dim wGreska As Greski ''ova ne ima tuka nikoj nacin da go javi

        Try
            ' Stamps the status first, then saves. If either step fails, both are rolled back. The
            ' last filled index i is passed as the upper bound.
            If MarkirajDok(sqlTrans, acOeDokBr, i, "F") = False Then
                sqlTrans.Rollback()
            ElseIf MojDokr.Zacuvaj(wGreska, sqlTrans) = False Then
                sqlTrans.Rollback()
            Else
                sqlTrans.Commit()
                Uspeh = True
            End If

        Catch ex As Exception
            ' The rollback is wrapped so that a failure during rollback does not hide the original
            ' error message.
            Try
                sqlTrans.Rollback()
            Catch
            End Try
            JaviGreska(ex.Message, False)
        End Try

        PorakaCekaj.Brisi()
        Application.DoEvents()

        ' Prints only after a commit. Izbor.Opcii decides whether to print, and the document is
        ' printed in Primeroci copies using the keys of the saved document.
        If Uspeh = True Then ' pecati dokument
            Dim Primeroci As Integer = 1
            If Izbor.Opcii("pec-dokumenti", "kolku-fakturi", Primeroci) = True Then
                PorakaCekajPec.Javi()
                Application.DoEvents()
                Call IzvMater.FakturaKalkulacija("P", MojDokr.Sifra_oe, MojDokr.Sifra_dok, MojDokr.Broj_dok, "", TipObrazec.Faktura, False, DaNe.Ne, Primeroci, KojaCena.Osnovna, KojaCena.Osnovna, "", DaNe.Ne, DaNe.Da, DaNe.Ne)
                PorakaCekajPec.Brisi()
            End If

        End If

        ' After a failure the loaded rows and marks stay in place so the run can be repeated.
        ' After a success the table is emptied and the totals return to zero.
        If Uspeh = False Then Exit Sub

        '------------ kraj za ovaa tabela od dokumenti-------------
        TekTabela.Rows.Clear()
        TekTabela.AcceptChanges()
        CistoRefresh()
        Call PresmSuma()
    End Sub



    ''' <summary>
    ''' Stamps entries 0 through wDosega inclusive and stops at the first one that returns False.
    ''' </summary>
    Private Function MarkirajDok(ByVal sqlTrans As SqlClient.SqlTransaction, ByVal acOeDokBr() As OeDokBr, ByVal wDosega As Integer, ByVal wOznaka As String) As Boolean
        For i As Integer = 0 To wDosega
            If Markiraj_1_Dok(sqlTrans, acOeDokBr(i), wOznaka) = False Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Runs sp_Stavi_StatusDok on the shared transaction. An exception here reaches CistObr's
    ''' Catch, which rolls everything back.
    ''' </summary>
    Private Function Markiraj_1_Dok(ByVal sqlTrans As SqlClient.SqlTransaction, ByVal wOeDokBr As OeDokBr, ByVal wOznaka As String) As Boolean
        Dim cmd As New SqlCommand
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .Transaction = sqlTrans
            .CommandText = "sp_Stavi_StatusDok"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", wOeDokBr.Sifra_Oe))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", wOeDokBr.Sifra_Dok))
            .Parameters.Add(New SqlParameter("@Broj_Dok", wOeDokBr.Broj_Dok))
            .Parameters.Add(New SqlParameter("@Dokr_Stat", wOznaka))
            .ExecuteNonQuery()
        End With
        Return True
    End Function
    ''' <summary>
    ''' Builds one item per row returned by sp_Kolic_Po_ListaDok for the given documents, replacing
    ''' the caller's array. An empty result gives ReDim acStavr(-1), which is an empty array.
    ''' </summary>
    Private Function NajdiArtKolic(ByRef acStavr() As Stavr, ByVal wSifOe As String, ByVal wSifDokList As String, ByVal wBrojDokLista As String, ByVal wProcMarza As Decimal) As Boolean
        Dim cmd As New SqlCommand
        Const NazivPS As String = "sp_Kolic_Po_ListaDok"
        Dim sqlAdapter As New SqlDataAdapter

        Call IscistiBlank(wSifDokList)

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazivPS
            .Parameters.Add(New SqlParameter("@Sifra_OE", wSifOe))
            .Parameters.Add(New SqlParameter("@Sifra_Dok_List", wSifDokList))
            .Parameters.Add(New SqlParameter("@Broj_Dok_Lista", wBrojDokLista))
        End With

        Dim dsRez As New DataSet
        With sqlAdapter
            .SelectCommand = cmd
            .Fill(dsRez, NazivPS)
        End With

        Dim wTabela As DataTable = dsRez.Tables(0)
        Dim TekRed As DataRow

        Dim iNegativni As Integer = 0

        Dim itab As Integer
        itab = wTabela.Rows.Count

        ' Sized to the result, one Stavr per row.
        ReDim acStavr(itab - 1)

        For o As Integer = 0 To itab - 1
            TekRed = wTabela.Rows(o)

            With acStavr(o)
                .STSifra_Art = Konv.ObjVoStr(TekRed.Item("Sifra_Art"))
                '--------- najdi cena --------
                Dim wCen1 As Decimal
                Dim wPTar As String
                Dim wCen2 As Decimal
                Dim sPodatokCena1Default As String = ""
                Dim sPodatokCena2Default As String = ""
                Dim sPriklucenPolozajPrilivOdliv As String = ""

                ' Looks up prices and tariff for the article within wSifOe. wCen1 becomes
                ' STMagCena, wCen2 becomes STPOsn and STPOsnPren, and wPTar becomes STPTar.
                Call UnvMater.NajdiCeniITar(wSifOe, .STSifra_Art, wCen1, wPTar, wCen2, sPodatokCena1Default, sPodatokCena2Default, sPriklucenPolozajPrilivOdliv)

                .STKolic = Konv.ObjVoDec(TekRed.Item("Kolicina"))
                ' Negative quantities are set to 0 and counted. MafniKolicNePoz later drops every
                ' zero-quantity item, so these rows never reach the saved document.
                If .STKolic < 0 Then
                    .STKolic = 0 '---- istorija ova e nivna greska kol da mora biti po vo pl
                    iNegativni += 1
                End If
                ' The line number is 1-based, following the result order.
                .STRBr = o + 1
                .STVlIzl = "I"
                ' The item price is the purchase value raised by the percentage and rounded to two
                ' decimals: Nabavna 10.00 with 5 gives 10.50, and 3.333 with 5 gives 3.49965,
                ' which rounds to 3.50.
                .STDokCena = Math.Round(Konv.ObjVoDec(TekRed.Item("Nabavna")) * (1 + wProcMarza / 100), 2)
                .STMagCena = wCen1
                .STPOsn = wCen2
                .STPOsnPren = .STPOsn
                .STPTar = wPTar
                .STUces = 0
                .STUcesOsn = 0
                .STUcesKol = 0
                .STUcesDod = 0
                .STDanDokCena = "D"
                .STDanMagCena = "D"

                .STNabCena = 0
                .STTrsCena = 0
                .STCenaIznos = "N"
                .STKod_Danok = "D"

                .STKontrSer = ""
                .STTros = ""
                .STAlt_Kolic = 0

                .STDobav = ""

                .STImeMat = ""
                .STEdMera = ""
                .STSMatUsl = "M"

                .STNarVrska = ""
                .STNarSifra_Nar = 0

                .STNabCenaZadad = ""

            End With
        Next

        If iNegativni > 0 Then
            ' One summary message is shown after all rows are processed, not one per row.
            MsgBox("Ima " & iNegativni.ToString & " negativni kolicini, koi gi svedov na 0")
        End If

        Return True

    End Function

    ''' <summary>
    ''' Fills a new BazaDokr with fixed unit "1" and type "4". The number comes from SledenBroj, the
    ''' date from the caller, and the unit chosen on screen is placed in Sifra_prim. Any exception
    ''' is shown and makes the function return False.
    ''' </summary>
    Private Function NapraviDokr(ByRef MojDokr As BazaDokr, ByVal acStavr() As Stavr, ByVal wSifOe As String, ByVal wDatum As Date) As Boolean
        Try
            MojDokr = New BazaDokr
            With MojDokr
                .ForsNov = True

                '-----------polni-gi slednite promenlivi(od default sto e napraveno vo .new sub-to)------------------
                .Sifra_oe = "1"
                .Sifra_dok = "4"
                .Broj_dok = .SledenBroj
                .Sifra_prim = wSifOe
                .Imadodatna = "D"
                .Broj_nal = 0
                .Identif_Br = ""
                .Ispratnica = ""
                .Opis = ""
                ' The customer code is read from the TekParam setting, not from the screen.
                .Sifra_Kup = TekParam.ZemiStr("sifra_kup_disk")
                .Sifra_Obj = ""
                .Datum_dok = wDatum
                .Uces = 0
                .Kasa = 0
                .KasaPoDDV = 0
                .Rok = 0
                .Sifra_Pat = ""
                .SerBr = ""
                ' The account is the first one BazaTipDok.PrvoKonto returns for the fixed type.
                .Kto = BazaTipDok.PrvoKonto(.Sifra_dok)
                '------------------------------------------------------

                .Kurs = 1
                .KojaVal = ""       ' ova vo ekranot SREDENO STO ZASEGA saka vrednost: 2008/06 kako da ima isto sto vo Kurs. Vo Baza ne gi zema ova
                .Marza = 0
                .Magvr = 0
                .MagVrDan = 0
                .Danok1 = 0
                .Danok2 = 0
                .Pdanok1 = 0
                .Pdanok2 = 0
                .PTrosok = 0
                .DanDokCena = "D"
                .DanMagCena = "D"
                .CenaIznos = ""    'zemi od template ako e postavena P->SCenaIznos vo kontekst menito
                .ProcMarza = 0
                .TekstPosle = ""    'Se zema od tabelite templates. KolOpi bi trebalo da e "TF", i da zema od template No 1 
                .TekstPred = ""     'Se zema od tabelite templates. KolOpi bi trebalo da e "TF", i da zema od template No 1 
                .Kod_Danok = ""    'zemi od template ako e postavena P->SCenaIznos vo kontekst menito

                .Stavki = acStavr

                ' Zero-quantity items are removed before NajdiSmestiZbirovi computes the document
                ' totals, so those totals cover only the remaining items.
                Call MafniKolicNePoz(MojDokr)

                .NajdiSmestiZbirovi("D", "D", "")
            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Sums Toc200 and NabVredSoDDV over the marked rows with a positive Sifra_Oe. The third total
    ''' is the second one times (1 + m/100): 200 with 5 gives 210. With no table loaded, all three
    ''' show 0.
    ''' </summary>
    Private Sub PresmSuma()

        Dim iTekTab As Integer
        Dim SumaDok As Decimal = 0
        Dim SumaNab As Decimal = 0
        Dim SumaNabMarzha As Decimal

        If TekTabela IsNot Nothing Then
            iTekTab = TekTabela.Rows.Count

            Dim TekRed As DataRow

            For o As Integer = 0 To iTekTab - 1
                TekRed = TekTabela.Rows(o)

                With TekRed
                    If Konv.ObjVoStr(.Item("MarkDok")) = "*" AndAlso Konv.ObjVoInt(.Item("Sifra_Oe")) > 0 Then
                        SumaDok += Konv.ObjVoDec(.Item("Toc200"))
                        SumaNab += Konv.ObjVoDec(.Item("NabVredSoDDV"))
                    End If
                End With
            Next

        End If

        lbltxtSumaDok.Text = SumaDok.ToString
        lbltxtSumaNab.Text = SumaNab.ToString
        SumaNabMarzha = SumaNab * (1 + Konv.TxtVoDec(txtMarza.Text) / 100)
        lbltxtSumaNabMarza.Text = SumaNabMarzha.ToString

    End Sub


    ''' <summary>
    ''' Marks every row whose Sifra_Oe is above 0. It never unmarks a row. AcceptChanges commits the
    ''' edits as the rows' current state.
    ''' </summary>
    Private Sub cmdSite_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSite.Click

        Dim iTekTab As Integer
        Dim SumaDok As Decimal = 0
        If TekTabela IsNot Nothing Then
            iTekTab = TekTabela.Rows.Count

            Dim TekRed As DataRow

            For o As Integer = 0 To iTekTab - 1
                TekRed = TekTabela.Rows(o)

                With TekRed
                    If Konv.ObjVoInt(.Item("Sifra_Oe")) > 0 Then
                        .Item("MarkDok") = "*"
                    End If
                End With
            Next
            TekTabela.AcceptChanges()
        End If
        CistoRefresh()
        Call PresmSuma()

    End Sub

    ''' <summary>
    ''' Keeps only items with a quantity above 0, in their original order. The result array grows by
    ''' one slot per kept item. If no item qualifies, Stavki becomes an empty array.
    ''' </summary>
    Private Sub MafniKolicNePoz(ByVal MojDokr As BazaDokr)
        If MojDokr.Stavki Is Nothing Then Exit Sub

        Dim k As Integer
        Dim iDosega As Integer = -1
        ' A bound of -1 gives an empty starting array.
        Dim NovaStavki(iDosega) As Stavr

        For k = 0 To UBound(MojDokr.Stavki)
            If MojDokr.Stavki(k).STKolic > 0 Then
                iDosega += 1
                ReDim Preserve NovaStavki(iDosega)
                NovaStavki(iDosega) = MojDokr.Stavki(k)
            End If
        Next

        MojDokr.Stavki = NovaStavki
    End Sub

    ''' <summary>
    ''' Removes only space characters. Other whitespace stays in the list.
    ''' </summary>
    Private Sub IscistiBlank(ByRef wTipDokList As String)
        wTipDokList = wTipDokList.Replace(" ", "")
    End Sub

#End Region

End Class
