' Builds new documents by splitting selected source documents into pieces whose value is capped by
' an amount limit. A filter panel loads a grid of documents through a stored procedure. Rows are
' marked with keys or with the all-rows button, and the marked rows are totalled into three
' labels. Processing collects the keys of the marked rows and loads each document's items. For
' each open leading article it asks SrvPomBrojDok for a "DF" template from the previous 30 days
' and creates one new document per pass, then places any leftovers without a template. The helpers
' share each item array because arrays are reference types even when passed ByVal, so quantity
' decrements and closed flags carry over between passes.
Imports System.Data.SqlClient
Public Class ObrFormDNPDok
    ''' <summary>
    ''' Passed, together with bKodOperator, to every SrvPomBrojDok call in this form.
    ''' </summary>
    Private bKodBr As String = "FormDNPDok"
    Private bKodOperator As String = "bash"
    ''' <summary>
    ''' The same name is given to the grid panel and to the loaded table, so both use one table
    ''' name.
    ''' </summary>
    Private bImeTabela As String = "Az_Mark_Pren"
    Private PorakaCekajPec As JaviPor
    ''' <summary>
    ''' Read once when the form is created. "D" makes new documents use the discounted source price;
    ''' any other value uses the rounded warehouse price (see NapolniArtKolCen).
    ''' </summary>
    Private MetodFormDokMag As String = TekParam.ZemiStr("metod_form_dok_mag")
    ''' <summary>
    ''' Table behind the grid. It stays Nothing until the first load, and the sum, select-all and
    ''' processing methods check for that.
    ''' </summary>
    Private TekTabela As DataTable
    ''' <summary>
    ''' Set True by Pole_Enter1 when the grid panel is entered, and False by Pole_Enter when any
    ''' filter field is entered.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Becomes True after the first grid load, so each later load clears and resets the panel
    ''' before new data is posted.
    ''' </summary>
    Private bEdnasVleze As Boolean = False
    ''' <summary>
    ''' One generator lives as long as the form, so repeated draws in NajdiRandomSuma come from one
    ''' sequence instead of from fresh time-seeded instances.
    ''' </summary>
    Private bRand As New Random

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Funkcii za dizajnot"

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function BojaPozadina() As System.Drawing.Color
        Return PodgOpst.BojaPozadinaPodg
    End Function

    ''' <summary>
    ''' Lays out the filter group (unit, document types, date range, the amount limit with three
    ''' total labels, and two buttons), then creates the grid panel below it.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim cFont As New Drawing.Font(TekProm.fontTekNum, 10, FontStyle.Regular)
        Dim cFont1 As New Drawing.Font(TekProm.fontTek, 10, FontStyle.Regular)

        GreskaProv.ContainerControl = Me


        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 900)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)


        '-------------------------- LEVA STRANA -------------------------
        NovContainer(pnlLev)

        NovGroup(grboxOsn)

        'Organizaciona jedinica
        DodPoleOpis("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        ' Default filter values are unit 1 and document type list 4; the dates run from
        ' DatVre.PrvDatumGod of today up to today.
        txtOrgEd.Text = "1"

        DodPoleDesno("p-TD", 20, lblTipDokList, txtTipDokList)
        txtTipDokList.Text = "4"

        DodPole("m-datdok", 8, lblDatOd, txtDatOd)
        txtDatOd.Value = DatVre.PrvDatumGod(Date.Today)
        DodPoleDesnoTxt(1, 8, lblDatOd, txtDatDo)
        ' txtDatDo is moved to sit 20 px to the right of txtDatOd on the same row.
        txtDatDo.Location = New Point(Me.txtDatOd.Left + Me.txtDatOd.Width + 20, Me.txtDatDo.Top)
        txtDatDo.Value = Date.Today

        DodLabelaDesno(1, 12, lblNaslovSumaDok, "Vlera me TVSH", 30)
        lblNaslovSumaDok.TextAlign = ContentAlignment.MiddleRight
        DodLabelaDesno(2, 12, lblNaslovSumaNab, "Kost me TVSH", 30)
        lblNaslovSumaNab.TextAlign = ContentAlignment.MiddleRight
        DodLabelaDesno(3, 12, lblNaslovSumaNabMarza, "Vlera me marzha", 30)
        lblNaslovSumaNabMarza.TextAlign = ContentAlignment.MiddleRight

        'MaxIznos
        DodPole("m-limit", 8, lblMaxIznos, txtMaxIznos)
        ' The limit comes from parameter form_ska_limit and falls back to 200 when it is zero or
        ' negative. Processing falls back to 100 instead if the box later holds zero or less.
        Dim numVred As Decimal = New Decimal(TekParam.ZemiInt("form_ska_limit"))
        If numVred <= 0 Then numVred = 200
        txtMaxIznos.Text = numVred.ToString
        DodPoleDesno("prazen", 8, lblSumaDok, lbltxtSumaDok)
        ' The first total label is shifted right. The next two are chained 15 px apart from it and
        ' copy its size, so moving this label moves all three.
        lbltxtSumaDok.Left += 105
        lbltxtSumaDok.BorderStyle = BorderStyle.FixedSingle
        With lbltxtSumaNab
            .Location = New Point(Me.lbltxtSumaDok.Left + Me.lbltxtSumaDok.Width + 15, Me.lbltxtSumaDok.Top)
            .Size = Me.lbltxtSumaDok.Size
            .BorderStyle = BorderStyle.FixedSingle
            grboxOsn.Controls.Add(lbltxtSumaNab)
        End With

        With lbltxtSumaNabMarza
            .Location = New Point(Me.lbltxtSumaNab.Left + Me.lbltxtSumaNab.Width + 15, Me.lbltxtSumaNab.Top)
            .Size = Me.lbltxtSumaDok.Size
            .BorderStyle = BorderStyle.FixedSingle
            grboxOsn.Controls.Add(lbltxtSumaNabMarza)
        End With

        'promena lokacii na naslovnite labeli
        With lblNaslovSumaDok
            ' The headings were placed before the value labels were positioned, so here each
            ' heading is aligned to its value label's left edge and width. These lines must stay
            ' after the value labels are placed.
            .Left = Me.lbltxtSumaDok.Left
            .Width = Me.lbltxtSumaDok.Width
        End With
        With lblNaslovSumaNab
            .Left = Me.lbltxtSumaNab.Left
            .Width = Me.lbltxtSumaNab.Width
        End With
        With lblNaslovSumaNabMarza
            .Left = Me.lbltxtSumaNabMarza.Left
            .Width = Me.lbltxtSumaNabMarza.Width
        End With


        'Cmd Prikazi
        With cmdPrikazi
            ' Placed 15 px to the right of the limit box; cmdSite is then chained 5 px to the
            ' right of this button.
            .Location = New Point(Me.txtMaxIznos.Left + Me.txtMaxIznos.Width + 15, Me.txtMaxIznos.Top)
            .Size = New Size(100, 30)
            .Text = resTek.GetStrRob("p-prik")
            .BackColor = Color.FromArgb(204, 232, 214)

            grboxOsn.Controls.Add(cmdPrikazi)
            cmdPrikazi.BringToFront()
        End With

        With cmdSite
            .Location = New Point(Me.cmdPrikazi.Left + Me.cmdPrikazi.Width + 5, Me.cmdPrikazi.Top)
            .Size = New Size(100, 30)
            .Text = resTek.GetStrRob("site") + "  *"
            .BackColor = Color.FromArgb(204, 232, 214)

            grboxOsn.Controls.Add(cmdSite)
            cmdSite.BringToFront()
        End With


        ZavrsiGroup(880)

        ' The grid is created after the filter group, and its focus handlers are attached at the
        ' same time.
        OtvoriLista()

        '---------------------------- DESNA STRANA --------------------------------
        NovContainer(pnlDesen)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.Width = grboxOsn.Width + 170
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9, FontStyle.Regular)
        TekstPoraki.Visible = False

        PorakaCekajPec = New JaviPor(JaviPor.OpasNivo.Pregled, Me, JaviPor.JaviDodOpc.Nisto)

        DefKontrola()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 580
    End Function

    Private Sub cmdPrikazi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrikazi.Click
        ' Unit and document type must not be empty. The dates are passed on without checks.
        If txtOrgEd.Text.Trim = "" Then
            JaviGreska("Nj.Org must be specified", False)
            Exit Sub
        End If

        If Me.txtTipDokList.Text.Trim = "" Then
            JaviGreska("Tip dok. must be specified", False)
            Exit Sub
        End If

        NapolniGrid(Me.txtOrgEd.Text, Me.txtTipDokList.Text.Trim, Me.txtDatOd.Value, Me.txtDatDo.Value)

        ' New rows carry no mark, so the totals reset after each load.
        PresmSuma()

    End Sub

#End Region

#Region "Obrabotka"
    Protected Overrides Sub IzvrsiObrabotka()
        ' Disabled so it cannot be triggered again while CistObr is still working. It is
        ' re-enabled afterwards even when nothing was marked.
        cmdObrabotka.Enabled = False
        JaviPoraka("", False)
        CistObr()
        cmdObrabotka.Enabled = True
    End Sub

#End Region

#Region "Javi poraki"

    ''' <summary>
    ''' Shows the text in a message box instead of the message area.
    ''' </summary>
    Private Sub JaviGreska(ByVal wPor As String, ByVal Dodaj As Boolean)
        MsgBox(wPor)
    End Sub


    Private Sub JaviPoraka(ByVal wPor As String, ByVal Dodaj As Boolean)
        CistoJavi(wPor, Dodaj)

        TekstPoraki.BackColor = System.Drawing.SystemColors.ControlLightLight
    End Sub

    ''' <summary>
    ''' With Dodaj False the area is emptied first. Otherwise the text is appended, and a CRLF is
    ''' inserted only when something is already there: existing "A" plus "B" gives "A", CRLF, "B".
    ''' </summary>
    Private Sub CistoJavi(ByVal wPor As String, ByVal Dodaj As Boolean)
        If Dodaj = False Then
            TekstPoraki.Text = ""
        End If

        If TekstPoraki.Text <> "" Then
            TekstPoraki.Text += Chr(13) + Chr(10)
        End If

        TekstPoraki.Text += wPor
    End Sub

#End Region

#Region "Osnovni Metodi"

    ''' <summary>
    ''' Leaving a filter field clears the message area.
    ''' </summary>
    Private Sub txt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated, txtDatOd.Validated, txtDatDo.Validated
        JaviPoraka("", False)
    End Sub

    Private Sub DefKontrola()
        Me.ActiveControl = txtOrgEd
    End Sub

    'end-NE SE SMENUVA MENJAJ OVAJ
    Protected Overrides Function DefMeniLevo() As String()
        ' An upper bound of -1 gives a zero-length array, so there are no left-menu entries.
        Dim sMeni(-1) As String
        DefMeniLevo = sMeni
    End Function
#End Region

#Region "Lista"

    Private Sub OtvoriLista()
        ' The grid sits at y 129 below the filter group and is kept out of the tab order.
        pnlIzv = New NasEditGrid(Me, Me, Me.bImeTabela)
        With pnlIzv
            .Location = New System.Drawing.Point(0, 129)
            .Size = New System.Drawing.Size(850, 333)
        End With

        Me.Controls.Add(Me.pnlIzv)
        Me.pnlIzv.TabStop = False
        Me.pnlIzv.dgIzv.TabStop = False

        DodajHandleri()
    End Sub

    Private Sub DodajHandleri()
        ' Entering any filter field clears bGridAktiven; entering the grid panel sets it.
        AddHandler Me.txtOrgEd.Enter, AddressOf Me.Pole_Enter
        AddHandler Me.txtTipDokList.Enter, AddressOf Me.Pole_Enter
        AddHandler Me.txtDatOd.Enter, AddressOf Me.Pole_Enter
        AddHandler Me.txtDatDo.Enter, AddressOf Me.Pole_Enter

        AddHandler Me.pnlIzv.Enter, AddressOf Me.Pole_Enter1

    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        Me.bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        Me.bGridAktiven = True
    End Sub


    Private Sub SprovediFunk(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal MojKey As System.Windows.Forms.Keys, ByVal EveVrednost As String, ByVal EveRedica As DataRow)
        ' F7 from the grid redraws it from the current table.
        If MojKey = Keys.F7 Then
            Me.CistoRefresh()
        End If
    End Sub

    Private Sub CistoRefresh()
        pnlIzv.Refreshiraj()
    End Sub

    'VLEZNA TOCKA
    Private Function NapolniGrid(ByVal wSifOe As String, ByVal wSifDokList As String, ByVal DatOd As Date, ByVal DatDo As Date) As Boolean
        ' Loads documents for the unit, type list and date range through sp_Anal_MatDok_List on
        ' the shared connection cn. The first result table becomes TekTabela.
        Dim cm As SqlCommand = New SqlCommand
        Dim ImeSp As String
        Dim dsIzv As DataSet
        Dim da As SqlDataAdapter
        Dim Riz As DataColumn

        ImeSp = "sp_Anal_MatDok_List"

        da = New SqlDataAdapter
        With cm
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeSp

            .Parameters.Add(New SqlParameter("@Sifra_OE", wSifOe))
            .Parameters.Add(New SqlParameter("@Sifra_Dok_List", wSifDokList))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DatOd))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DatDo))
        End With

        dsIzv = New DataSet

        da.SelectCommand = cm
        ' Fill names the table after the procedure; the table is renamed to bImeTabela below.
        da.Fill(dsIzv, ImeSp)

        'Dodadi 2 kolni za chekiranje      
        TekTabela = dsIzv.Tables(0)
        ' MarkDok holds "*" for a marked row, and every mark test compares it to "*". prazen_00 is
        ' added beside it as an empty text column.
        Riz = New DataColumn("MarkDok", GetType(System.String))
        TekTabela.Columns.Add(Riz)

        Riz = New DataColumn("prazen_00", GetType(System.String))
        TekTabela.Columns.Add(Riz)

        TekTabela.TableName = Me.bImeTabela

        ' On the second and later loads, the panel's controls are cleared and its grid is reset
        ' before the new data set is posted.
        If bEdnasVleze Then
            Me.pnlIzv.Controls.Clear()
            pnlIzv.ResetGrid()
        End If
        bEdnasVleze = True

        Try

            ' Registers the leave-field, key-function and key-press callbacks. Errors while
            ' posting or starting are shown in a message box and stop there, while errors from
            ' Fill above propagate.
            pnlIzv.PostTekRep(dsIzv, AddressOf Me.IzlezOdPole, AddressOf Me.SprovediFunk, AddressOf Me.VidiPress)
            pnlIzv.Startuvaj()
            pnlIzv.Show()
            pnlIzv.dgIzv.Focus()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Function


    Private Sub IzlezOdPole(ByVal EveRedica As DataRow, ByVal ImeNaPoleto As String, ByVal EveVrednost As String)
        'izlez od pole
    End Sub

    ''' <summary>
    ''' In a row, "*" or "+" marks it, "-" unmarks it and a space toggles it. Each change redraws
    ''' the grid and recomputes the totals; other keys and calls without a row do nothing.
    ''' </summary>
    Private Sub VidiPress(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal EveVrednost As String, ByVal EveRedica As DataRow)
        If EveRedica Is Nothing Then
            Return
        End If
        If EveVrednost = "*" OrElse EveVrednost = "+" Then
            EveRedica.Item("MarkDok") = "*"
            CistoRefresh()
            PresmSuma()
        ElseIf EveVrednost = "-" Then
            EveRedica.Item("MarkDok") = ""
            CistoRefresh()
            PresmSuma()
        ElseIf EveVrednost = " " Then
            Dim pom As String = Konv.ObjVoStr(EveRedica.Item("MarkDok"))
            If pom = "*" Then
                pom = ""
            Else
                pom = "*"
            End If
            EveRedica.Item("MarkDok") = pom
            CistoRefresh()
            PresmSuma()
        End If

    End Sub

    ''' <summary>
    ''' Collects the keys of rows that are marked and have Sifra_Oe above zero, builds new documents
    ''' from each one, then empties the grid so the same rows cannot be processed twice.
    ''' </summary>
    Private Sub CistObr()
        If TekTabela Is Nothing Then
            Exit Sub
        End If

        Dim TekRed As Integer
        Dim brRedicaGrid As Integer = TekTabela.Rows.Count
        Dim DataRow As DataRow

        Dim tekBrOeDokBr, BrOeDokBr As Integer
        Dim MaxStalnOeDok As Integer = 1000
        ' The key buffer starts with 1001 slots (0 to 1000) and grows by 1000 whenever the next
        ' index passes the bound.
        Dim MaxOeDokBr(MaxStalnOeDok) As OeDokBr
        Dim MaxOeDok As OeDokBr
        Dim StrMarkDok As String
        Dim tcMaxIznos As Decimal

        tekBrOeDokBr = -1

        'popolnuvanje na nizata
        For TekRed = 0 To brRedicaGrid - 1
            DataRow = TekTabela.Rows(TekRed)
            With DataRow
                StrMarkDok = Konv.ObjVoStr(.Item("MarkDok"))
                If StrMarkDok.Trim = "*" AndAlso Konv.ObjVoInt(.Item("Sifra_Oe")) > 0 Then
                    MaxOeDok.Sifra_Oe = Konv.ObjVoStr(.Item("Sifra_Oe"))
                    MaxOeDok.Sifra_Dok = Konv.ObjVoStr(.Item("Sifra_Dok"))
                    MaxOeDok.Broj_Dok = Konv.ObjVoStr(.Item("Broj_Dok"))

                    tekBrOeDokBr += 1
                    ' Example: the 1002nd marked row gets index 1001, which passes 1000, so the
                    ' bound becomes 2000.
                    If tekBrOeDokBr > MaxStalnOeDok Then
                        MaxStalnOeDok += 1000
                        ReDim Preserve MaxOeDokBr(MaxStalnOeDok)
                    End If
                    MaxOeDokBr(tekBrOeDokBr) = MaxOeDok
                End If

            End With
        Next

        ' Trims the buffer to the used count. With nothing marked the index is still -1, which
        ' gives a zero-length array and no processing.
        ReDim Preserve MaxOeDokBr(tekBrOeDokBr)

        ' Called once, before any document is processed.
        SrvPomBrojDok.InicObrab(bKodBr, bKodOperator)

        ' The limit is read at run time; a value of zero or less becomes 100.
        tcMaxIznos = Konv.TxtVoDec(txtMaxIznos.Text)
        If tcMaxIznos <= 0 Then
            tcMaxIznos = 100
        End If

        For BrOeDokBr = 0 To MaxOeDokBr.Length - 1
            ' Documents are processed one at a time in grid order. Each runs to the end, including
            ' its message box, before the next one starts.
            Form_Dok_Od_1_Pren(MaxOeDokBr(BrOeDokBr), tcMaxIznos)
        Next

        PorakaCekaj.Brisi()
        Application.DoEvents()

        '---------Brishi go pantivo----------------------
        TekTabela.Rows.Clear()
        ' The rows are removed and the change is accepted, so afterwards the grid and the totals
        ' show empty.
        TekTabela.AcceptChanges()
        '----------------------------------------------------
        Me.CistoRefresh()
        Me.PresmSuma()
    End Sub

    ''' <summary>
    ''' Sets status wOznaka on keys 0 through wDosega inclusive within the caller's transaction, and
    ''' stops at the first False returned by Markiraj_1_Dok.
    ''' </summary>
    Private Function MarkirajDok(ByVal sqlTrans As SqlTransaction, ByVal acOeDokBr() As OeDokBr, ByVal wDosega As Integer, ByVal wOznaka As String) As Boolean
        Dim wBroj As Integer

        For wBroj = 0 To wDosega
            If Not Markiraj_1_Dok(sqlTrans, acOeDokBr(wBroj), wOznaka) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Runs sp_Stavi_StatusDok for one document on cn. The command carries sqlTrans because
    ''' SqlClient requires that while the connection has an open local transaction. Returns True
    ''' once the call completes; SQL errors propagate as exceptions.
    ''' </summary>
    Private Function Markiraj_1_Dok(ByVal sqlTrans As SqlTransaction, ByVal wOeDokBr As OeDokBr, ByVal wOznaka As String) As Boolean
        Dim instr As New SqlCommand
        Dim rez As Integer
        '------------------- SP procedurata -----------------------

        With instr
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .Transaction = sqlTrans
            .CommandText = "sp_Stavi_StatusDok"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", wOeDokBr.Sifra_Oe))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", wOeDokBr.Sifra_Dok))
            .Parameters.Add(New SqlParameter("@Broj_Dok", wOeDokBr.Broj_Dok))
            .Parameters.Add(New SqlParameter("@Dokr_Stat", wOznaka))

            rez = .ExecuteNonQuery()
        End With
        Return True
    End Function

    ''' <summary>
    ''' Totals the marked rows with Sifra_Oe above zero: Toc200 goes into the first label and
    ''' NabVredSoDDV into the second. The third is the second raised by the limit box read as a
    ''' percentage; for example, a cost of 1000 with limit 200 shows 1000 × (1 + 200/100) = 3000.
    ''' </summary>
    Private Sub PresmSuma()
        Dim Tekord As Int32
        Dim brRedNaGrid As Int32
        Dim tekDokIznos As Decimal = 0
        Dim tekIznosNabavka As Decimal = 0

        Dim EveRedica As DataRow

        ' With no table yet, all three labels show 0.
        If Not TekTabela Is Nothing Then
            brRedNaGrid = TekTabela.Rows.Count
            For Tekord = 0 To brRedNaGrid - 1
                EveRedica = TekTabela.Rows(Tekord)
                With EveRedica

                    If Konv.ObjVoStr(.Item("MarkDok")) = "*" AndAlso Konv.ObjVoInt(.Item("Sifra_Oe")) > 0 Then
                        tekDokIznos += Konv.ObjVoDec(.Item("Toc200"))
                        tekIznosNabavka += Konv.ObjVoDec(.Item("NabVredSoDDV"))
                    End If

                End With


            Next
        End If
        Me.lbltxtSumaDok.Text = tekDokIznos.ToString
        Me.lbltxtSumaNab.Text = tekIznosNabavka.ToString
        Me.lbltxtSumaNabMarza.Text = (tekIznosNabavka * (1 + Konv.TxtVoDec(txtMaxIznos.Text) / 100)).ToString
    End Sub

    ''' <summary>
    ''' Marks every row whose Sifra_Oe is above zero and leaves the other rows as they are, then
    ''' accepts the changes and refreshes the totals.
    ''' </summary>
    Private Sub cmdSite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSite.Click
        Dim Tekord As Int32
        Dim brRedNaGrid As Int32
        Dim tekDokIznos As Decimal = 0

        Dim EveRedica As DataRow

        If Not TekTabela Is Nothing Then
            brRedNaGrid = TekTabela.Rows.Count
            For Tekord = 0 To brRedNaGrid - 1
                EveRedica = TekTabela.Rows(Tekord)
                With EveRedica

                    If Konv.ObjVoInt(.Item("Sifra_Oe")) > 0 Then
                        .Item("MarkDok") = "*"
                    End If

                End With


            Next
            TekTabela.AcceptChanges()
        End If

        Me.CistoRefresh()
        Me.PresmSuma()
    End Sub

#End Region


#Region "Obrabotka na Ednoto pren"

    ''' <summary>
    ''' Loads one source document's items and splits them into new documents, but only if the load
    ''' succeeded.
    ''' </summary>
    Private Sub Form_Dok_Od_1_Pren(ByVal wOeDokBr As ObrFormDNPDok.OeDokBr, ByVal wMaxIznos As Decimal)
        Dim acKolCena() As ObrFormDNPDok.ArtKolCen
        Dim wDat_Dok As Date

        If NapolniArtKolCen(wOeDokBr.Sifra_Oe, wOeDokBr.Sifra_Dok, wOeDokBr.Broj_Dok, acKolCena, wDat_Dok, wMaxIznos) Then
            ObrabArtKolCen(acKolCena, wDat_Dok, wMaxIznos)
        End If


    End Sub

    ''' <summary>
    ''' Reads a document by its three keys into an item array. Returns False when the document is
    ''' not in state DefiniranOdBaza or has no Stavki.
    ''' </summary>
    Private Function NapolniArtKolCen(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrDok As String, ByRef acPren() As ArtKolCen, ByRef wDatum_Dok As Date, ByVal wMaxIznos As Decimal) As Boolean
        Dim MojDok As New BazaDokr
        Dim bI, brojjj As Integer

        With MojDok
            .Sifra_oe = wSifOe
            .Sifra_dok = wSifDok
            .Broj_dok = wBrDok
            If .SostObj = SostDataObj.DefiniranOdBaza Then
                If .Stavki Is Nothing Then
                    Return False
                End If

                wDatum_Dok = .Datum_dok
                brojjj = .Stavki.Length
                ' An empty Stavki array gives a zero-length result and still returns True.
                ReDim acPren(brojjj - 1)

                For bI = 0 To brojjj - 1
                    acPren(bI).Sifra_Art = .Stavki(bI).STSifra_Art
                    acPren(bI).Kolic = .Stavki(bI).STKolic
                    ' The price after the line discount, rounded to 3 places; for example, a price
                    ' of 10 with STUces 5 gives 10 × 0.95 = 9.500.
                    acPren(bI).RealiziranaCena = System.Math.Round(.Stavki(bI).STDokCena * (1 - .Stavki(bI).STUces / 100), 3)
                    If MetodFormDokMag = "D" Then
                        acPren(bI).DokCena = acPren(bI).RealiziranaCena
                    Else
                        acPren(bI).DokCena = System.Math.Round(.Stavki(bI).STMagCena, 3)
                    End If
                    ' Every item starts open ("N"); ProbajSoOvojVodeckiArt closes it with "D".
                    acPren(bI).Zaklucen = "N"
                Next

                Return True
            End If

        End With
        Return False
    End Function


    ''' <summary>
    ''' Example: with 5 items and wBeseKade 2, indices 3 and 4 are checked first and then 0 through
    ''' 4. The search therefore wraps around, and an earlier item can be returned again.
    ''' </summary>
    Private Function NajdiPrvArtikl(ByVal acPren() As ArtKolCen, ByVal wKolku As Integer, ByVal wBeseKade As Integer) As Integer
        'Vrakja prv nezaklucen artikl so kolicina, baran po wBeseKade, pa od pocetok. Ako ne postoi vrakja -1 

        Dim bI As Integer
        For bI = wBeseKade + 1 To wKolku - 1
            With acPren(bI)
                If .Zaklucen = "N" AndAlso .Kolic > 0 Then
                    Return bI
                End If
            End With
        Next

        For bI = 0 To wKolku - 1
            With acPren(bI)
                If .Zaklucen = "N" AndAlso .Kolic > 0 Then
                    Return bI
                End If
            End With
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Handles one source document. The amount to cover starts as quantity × discounted price, each
    ''' open leading article gets a template pass, and VidiPreostanati places what is left before
    ''' the uncovered amount is shown.
    ''' </summary>
    Private Function ObrabArtKolCen(ByVal acPren() As ArtKolCen, ByVal wDatum_Dok As Date, ByVal wMaxIznos As Decimal) As Boolean
        Dim tKolku, tKade, tVoPatov As Integer

        If acPren Is Nothing Then
            Return True
        End If

        tKolku = acPren.Length   ' Brojka na stavki vo dokumentot
        ' The remainder uses RealiziranaCena, but the amounts taken off it use DokCena, so the two
        ' agree only when MetodFormDokMag is "D".
        Dim wKunulSiteSmetkiOstatok As Decimal = NajdiSumaVoTekNaObrabotka(acPren, tKolku)

        tKade = -1
        ' Each pass either saves a document, which lowers at least one quantity, or closes the
        ' leading item. The loop exits when no open item has quantity left.
        While True
            tVoPatov = NajdiPrvArtikl(acPren, tKolku, tKade)
            If tVoPatov < 0 Then
                Exit While
            End If
            ' Remembering the index makes the next search start after it, so the leading role
            ' rotates through the articles.
            tKade = tVoPatov

            ProbajSoOvojVodeckiArt(acPren, tVoPatov, tKolku, wDatum_Dok, wMaxIznos, wKunulSiteSmetkiOstatok)
        End While

        Call VidiPreostanati(acPren, wDatum_Dok, wMaxIznos, wKunulSiteSmetkiOstatok)
        MsgBox("Nepokrien iznos: " + wKunulSiteSmetkiOstatok.ToString())
        Return True
    End Function


    Private Function ProbajSoOvojVodeckiArt(ByVal acPren() As ArtKolCen, ByVal wKade As Integer, ByVal wKolku As Integer, ByVal wDatum_Dok As Date, ByVal wMaxIznos As Decimal, ByRef wKumulSiteSmetkiOstatok As Decimal) As Boolean
        Dim PrvSifraArt As String
        Dim PrvOeDok, PrvSifraDok, PrvBrDok As String
        PrvSifraArt = acPren(wKade).Sifra_Art
        ' Queries with kind "DF", the window from 30 days before the source date up to that date,
        ' and the leading article. On True, the three Prv keys name the template.
        If SrvPomBrojDok.NajdiDokVoKojEAriklot(bKodBr, bKodOperator, "DF", wDatum_Dok.AddDays(-30), wDatum_Dok, PrvSifraArt, PrvOeDok, PrvSifraDok, PrvBrDok) Then
            If KreirajEdenDok(PrvOeDok, PrvSifraDok, PrvBrDok, acPren, wKolku, wMaxIznos, wKumulSiteSmetkiOstatok, wDatum_Dok) Then
                ' The template is reported to SrvPomBrojDok only after a successful save.
                SrvPomBrojDok.DodajObrab(bKodBr, bKodOperator, PrvOeDok, PrvSifraDok, PrvBrDok)
            Else
                ' When there is no template, or nothing was taken and saved, the leading item is
                ' closed so NajdiPrvArtikl stops choosing it. Its quantity stays for
                ' VidiPreostanati.
                acPren(wKade).Zaklucen = "D"
            End If
        Else
            acPren(wKade).Zaklucen = "D"
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds one new document from a template by walking the template items in order and taking
    ''' matching source quantities until the target is reached. Returns True only when something was
    ''' taken and saved.
    ''' </summary>
    Private Function KreirajEdenDok(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrojDok As String, ByVal acPren() As ArtKolCen, ByVal wKolku As Integer, ByVal wMaxIznos As Decimal, ByRef wKumulSiteSmetkiOstatok As Decimal, ByVal wDatum_Dok As Date) As Boolean


        Dim acPrenDokr() As ArtKolCen
        Dim bI, tK As Integer
        Dim wVoNovite As Boolean
        Dim wDatumDokr As Date

        If Not NapolniArtKolCen(wSifOe, wSifDok, wBrojDok, acPrenDokr, wDatumDokr, wMaxIznos) Then
            Return False
        End If

        If acPrenDokr Is Nothing Then
            Return False
        End If

        Dim cena As Decimal
        Dim kolicHere, KolicOd2nd As Decimal
        Dim wmac01 As Integer
        Dim wTekSmetkiTekDok As Decimal
        wmac01 = acPrenDokr.Length - 1
        Dim nizNovi() As ArtKolCen
        Dim wmacNovi As Integer = -1
        ReDim nizNovi(wmacNovi)
        wVoNovite = False
        ' Quantities are copied here so that a failed save can restore them.
        Dim wKolicPred(wKolku - 1) As Decimal
        For bI = 0 To wKolku - 1
            wKolicPred(bI) = acPren(bI).Kolic
        Next

        ' The target for this document is the whole remainder when it fits the limit, and
        ' otherwise a random amount capped by the remainder. Example: a limit of 200 and a
        ' remainder of 750 give a value from 80 to 199.
        If wKumulSiteSmetkiOstatok <= wMaxIznos Then
            wTekSmetkiTekDok = wKumulSiteSmetkiOstatok
        Else   '  VODECOT e pogolem od maximumot vnatre ima random, pomalo, od max-golem
            wTekSmetkiTekDok = NajdiRandomSuma(wMaxIznos)
            If wTekSmetkiTekDok > wKumulSiteSmetkiOstatok Then
                wTekSmetkiTekDok = wKumulSiteSmetkiOstatok
            End If
        End If

        Dim ima000000, wSoFaktori, kolicHereVodec As Decimal
        Dim SifraArtVodec As String
        wSoFaktori = 0
        ' Template items are walked in order. For each, the first source line with the same
        ' article supplies the quantity, capped by the template's quantity and then by what still
        ' fits under the target.
        For tK = 0 To wmac01
            SifraArtVodec = acPrenDokr(tK).Sifra_Art
            KolicOd2nd = acPrenDokr(tK).Kolic
            kolicHereVodec = 0
            For bI = 0 To wKolku - 1
                If acPren(bI).Sifra_Art = SifraArtVodec Then
                    kolicHere = acPren(bI).Kolic
                    cena = acPren(bI).DokCena
                    If kolicHere > 0 AndAlso kolicHere > KolicOd2nd Then
                        kolicHere = KolicOd2nd
                    End If

                    If kolicHere > 0 Then
                        If wSoFaktori + (kolicHere * cena) > wTekSmetkiTekDok AndAlso cena > 0 Then
                            ' Example: target 150, 100 already placed, price 12 and 10 units
                            ' available. 100 + 120 exceeds 150, so floor(50 / 12) = 4 units are
                            ' taken. Lines priced at zero are never capped.
                            ima000000 = CType(Math.Floor(CType((wTekSmetkiTekDok - wSoFaktori) / cena, Double)), Decimal)
                            If ima000000 > 0 Then
                                kolicHere = ima000000
                            Else
                                kolicHere = 0
                            End If
                        End If
                        kolicHereVodec = kolicHere


                        If kolicHereVodec > 0 Then
                            ' Exiting here keeps bI on the matched source line, which the
                            ' subtraction below depends on. A result of zero keeps searching later
                            ' lines with the same article.
                            Exit For
                        End If
                    End If

                End If
            Next

            ' This block runs only when a match was found, so bI is a valid index here; after a
            ' full inner loop, bI equals wKolku.
            If kolicHereVodec > 0 Then
                acPren(bI).Kolic = acPren(bI).Kolic - kolicHereVodec
                wVoNovite = True
                wmacNovi += 1
                ReDim Preserve nizNovi(wmacNovi)

                With nizNovi(wmacNovi)
                    .Sifra_Art = SifraArtVodec
                    .Kolic = kolicHereVodec
                    ' The new line takes the source line's DokCena, not the template's price.
                    .DokCena = cena
                End With

                wSoFaktori += nizNovi(wmacNovi).Kolic * nizNovi(wmacNovi).DokCena
            End If
        Next

        If wVoNovite Then
            ' The remainder drops by the amount placed only when the save succeeds. A failed save
            ' puts the taken quantities back and the function returns False.
            Dim wKumulSerDoc As Boolean = FormirajDokument(nizNovi, wDatum_Dok)
            If wKumulSerDoc Then
                wKumulSiteSmetkiOstatok = wKumulSiteSmetkiOstatok - wSoFaktori
            Else
                For bI = 0 To wKolku - 1
                    acPren(bI).Kolic = wKolicPred(bI)
                Next
                wVoNovite = False
            End If
        End If
        Return wVoNovite
    End Function

    ''' <summary>
    ''' Places what the template passes left over. It repeats untemplated documents until a pass
    ''' takes nothing, or returns False on the first failed save.
    ''' </summary>
    Private Function VidiPreostanati(ByVal acPren() As ArtKolCen, ByVal wDatum_Dok As Date, ByVal wMaxIznos As Decimal, ByRef wKumulSiteSmetkiOstatok As Decimal) As Boolean
        Dim wImaUste As Boolean
        Dim wKolku As Integer
        If acPren Is Nothing Then
            Return True
        End If

        wKolku = acPren.Length
        wImaUste = True
        While wImaUste
            If Not Vidi_1_Preostanati(acPren, wKolku, wDatum_Dok, wMaxIznos, wImaUste, wKumulSiteSmetkiOstatok) Then
                Return False
            End If

        End While
        Return True
    End Function

    ''' <summary>
    ''' Builds one document from every source line that still has quantity, ignoring the closed
    ''' flag, up to a target chosen the same way as in KreirajEdenDok.
    ''' </summary>
    Private Function Vidi_1_Preostanati(ByVal acPren() As ArtKolCen, ByVal wKolku As Integer, ByVal wDatum_Dok As Date, ByVal wMaxIznos As Decimal, ByRef wImaUste As Boolean, ByRef wKumulSiteSmetkiOstatok As Decimal) As Boolean
        Dim acPrenDokr() As ArtKolCen
        Dim bI As Integer
        Dim wmacNovi As Integer = -1

        ReDim acPrenDokr(wmacNovi)

        Dim wzapcKade, cena, wKolFaktArtikl As Decimal
        Dim ima000000, kolicHere, wSoFaktori As Decimal
        Dim SifraArt As String

        If wKumulSiteSmetkiOstatok <= wMaxIznos Then
            wzapcKade = wKumulSiteSmetkiOstatok
        Else   '  VODECOT e pogolem od maximumot vnatre ima random, pomalo, od max-golem
            wzapcKade = NajdiRandomSuma(wMaxIznos)
            If wzapcKade > wKumulSiteSmetkiOstatok Then
                wzapcKade = wKumulSiteSmetkiOstatok
            End If
        End If
        wSoFaktori = 0

        ' wImaUste tells the caller whether anything was taken. When the target is too small for
        ' any priced line it stays False, and VidiPreostanati stops looping.
        wImaUste = False
        For bI = 0 To wKolku - 1
            If acPren(bI).Kolic > 0 Then
                SifraArt = acPren(bI).Sifra_Art
                cena = acPren(bI).DokCena
                kolicHere = acPren(bI).Kolic
                If wSoFaktori + (kolicHere * cena) > wzapcKade AndAlso cena > 0 Then

                    ima000000 = CType(Math.Floor(CType((wzapcKade - wSoFaktori) / cena, Double)), Decimal)
                    If ima000000 > 0 Then
                        kolicHere = ima000000
                    Else
                        kolicHere = 0
                    End If
                End If
                wKolFaktArtikl = kolicHere
                If wKolFaktArtikl > 0 Then
                    acPren(bI).Kolic = acPren(bI).Kolic - wKolFaktArtikl
                    wImaUste = True

                    wmacNovi = wmacNovi + 1
                    ReDim Preserve acPrenDokr(wmacNovi)

                    With acPrenDokr(wmacNovi)
                        .Sifra_Art = SifraArt
                        .Kolic = wKolFaktArtikl
                        .DokCena = cena
                    End With

                    wSoFaktori = wSoFaktori + (acPrenDokr(wmacNovi).Kolic * acPrenDokr(wmacNovi).DokCena)
                End If

            End If
        Next

        If wImaUste Then
            ' The remainder is lowered by the placed amount before the save result is returned to
            ' the caller.
            wKumulSiteSmetkiOstatok -= wSoFaktori
            Return FormirajDokument(acPrenDokr, wDatum_Dok)
        Else
            Return True
        End If
    End Function

    Private Function NajdiRandomSuma(ByVal wMaxIznos As Decimal) As Decimal
        'Vrakja slucajna suma od 40% do 100% od wMaxIznos

        Dim rand As Random = bRand
        ' Math.Round rounds halves to the even neighbour here, so 2.5 becomes 2.
        Dim gore As Integer = Convert.ToInt32(Math.Round(wMaxIznos, 0))
        Dim dole As Integer = Convert.ToInt32(Math.Round(Convert.ToDouble(wMaxIznos) * 0.4, 0))


        ' Random.Next excludes its upper bound, so the result runs from round(0.4 × max) to
        ' round(max) − 1; for example, 200 gives 80 to 199. A limit of 1 gives bounds 0 and 1, so
        ' the result is always 0.
        Return rand.Next(dole, gore)
    End Function


    ''' <summary>
    ''' The whole document's amount at discounted prices, rounded to 2 places; for example, 3 ×
    ''' 9.500 + 2 × 4.255 = 37.01.
    ''' </summary>
    Private Function NajdiSumaVoTekNaObrabotka(ByVal acPren() As ArtKolCen, ByVal wKolku As Integer) As Decimal
        Dim bI As Integer
        Dim wZbir As Decimal = 0

        For bI = 0 To wKolku - 1
            wZbir += acPren(bI).Kolic * acPren(bI).RealiziranaCena
        Next
        Return Math.Round(wZbir, 2)
    End Function

#Region "Kreirales edinecen dokument"
    ''' <summary>
    ''' Turns an item array into a saved document: the lines are built first, then the header, then
    ''' Zacuvaj runs and its result is returned. A header error returns False before any save.
    ''' </summary>
    Private Function FormirajDokument(ByVal acKolCen() As ObrFormDNPDok.ArtKolCen, ByVal wDatum_Dok As Date) As Boolean
        Dim acStavr() As Stavr
        Dim Mojgreski As Greski
        Dim MojOpstDokRO As BazaDokr

        Call NapraviStavr(acKolCen, acStavr)

        If Not NapraviDokr(MojOpstDokRO, acStavr, wDatum_Dok) Then
            Return False
        End If

        Return MojOpstDokRO.Zacuvaj(Mojgreski)
    End Function

    ''' <summary>
    ''' Creates a new header with unit, type and customer taken from parameters form_ska_org,
    ''' form_ska_tipd and form_ska_kup, the number from SledenBroj, the source date, and every other
    ''' amount zeroed. Exceptions are shown and return False.
    ''' </summary>
    Private Function NapraviDokr(ByRef MojDokr As BazaDokr, ByVal acStavr() As Stavr, ByVal wDatum As Date) As Boolean

        Try
            MojDokr = New BazaDokr
            With MojDokr
                .ForsNov = True
                .Sifra_oe = TekParam.ZemiInt("form_ska_org").ToString
                .Sifra_dok = TekParam.ZemiInt("form_ska_tipd").ToString()
                ' Set after Sifra_oe and Sifra_dok, so both keys are already in place when
                ' SledenBroj runs.
                .Broj_dok = .SledenBroj()
                .Sifra_prim = ""
                .Imadodatna = ""
                .Broj_nal = 0
                .Identif_Br = ""
                .Ispratnica = ""
                .Opis = ""
                .Sifra_Kup = TekParam.ZemiStr("form_ska_kup")
                .Sifra_Obj = ""
                .Datum_dok = wDatum
                .Uces = 0
                .Kasa = 0
                .KasaPoDDV = 0
                .Rok = 0
                .Sifra_Pat = ""
                .SerBr = ""
                ' Must stay after Sifra_dok is set, since it reads that field.
                .Kto = BazaTipDok.PrvoKonto(.Sifra_dok)
                .Kurs = 1
                .KojaVal = ""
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
                .CenaIznos = ""
                .ProcMarza = 0
                .TekstPosle = ""
                .TekstPred = ""
                .Kod_Danok = ""

                .Stavki = acStavr
                ' Called after Stavki is assigned, so it runs on the new lines.
                .NajdiSmestiZbirovi("D", "D", "")
            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message)

            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Creates one line per item, numbered from 1. The warehouse price equals the document price,
    ''' and each article's tariff and tax base come from UnvMater.NajdiCeniITar.
    ''' </summary>
    Private Sub NapraviStavr(ByVal acKolCen() As ArtKolCen, ByRef acStavr() As Stavr)
        Dim tV As String
        Dim nV As Decimal
        Dim brojjj, bI As Integer

        If acKolCen Is Nothing Then
            ' With no items, no lines are produced.
            acStavr = Nothing
            Return
        End If


        brojjj = acKolCen.Length
        ReDim acStavr(brojjj - 1)

        For bI = 0 To brojjj - 1
            With acStavr(bI)
                .STSifra_Art = acKolCen(bI).Sifra_Art
                .STKolic = acKolCen(bI).Kolic
                ' Negative quantities are clamped to 0.
                If .STKolic < 0 Then .STKolic = 0
                .STDokCena = acKolCen(bI).DokCena

                ' tV becomes the line's tariff, and nV becomes both STPOsn and STPOsnPren.
                UnvMater.NajdiCeniITar("1", .STSifra_Art, 0, tV, nV, "", "", "")
                .STRBr = bI + 1
                .STVlIzl = "I"
                .STMagCena = .STDokCena
                .STPOsn = nV
                .STPOsnPren = .STPOsn
                .STPTar = tV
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
    End Sub

#End Region

    ''' <summary>
    ''' Working copy of one item line. Kolic is decremented as documents take quantity, DokCena
    ''' prices the new lines, Zaklucen "D" stops the item from leading a template pass, and
    ''' RealiziranaCena is used only for the remainder total.
    ''' </summary>
    Private Structure ArtKolCen
        Public Sifra_Art As String
        Public Kolic As Decimal
        Public DokCena As Decimal
        Public Zaklucen As String
        Public RealiziranaCena As Decimal
    End Structure

    Private Structure OeDokBr        ' struktura koja vo DG se cuvaat Organ.ED, Tip-Dok i Br-Dok
        Public Sifra_Oe As String
        Public Sifra_Dok As String
        Public Broj_Dok As String
    End Structure


#End Region

End Class
