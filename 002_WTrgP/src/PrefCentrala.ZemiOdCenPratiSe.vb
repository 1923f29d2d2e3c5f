' Runs a two-way transfer between the local database and a central side. ZemiPostavenost chooses
' which transfer options the form offers, and the two buttons call Raboti, which hands off to
' ZemiOdCen for downloads or to PratiSe for uploads. ZemiPostavenost fills ZapisiKonfObj and
' ZapisiKonfObjMatic from row counts, and later steps branch on those two fields. PratiSe uses
' NajdiKombinacii to list untransferred documents and orders that the per-object configuration
' lets this object send. Each import or export routine returns a Boolean, and the callers turn
' failures into a message and a RezultatiPrefrlanje value that Raboti shows in lblStatus.
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class PrefCentrala
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets up the option checkboxes. If KonfNasObjDok has rows, the per-table configuration
    ''' decides each option. Otherwise the letters in wPratiVoCen and wZemiOdCen decide them.
    ''' </summary>
    Private Sub ZemiPostavenost()
        Dim cmdKon As SqlCommand
        Dim cmdM As SqlCommand
        Dim Vleci, Turni As Boolean

        txtSifOE.Text = TekParam.DefOrg

        ' The count goes into a shared field. ZemiOdCen reads it and skips bar codes whenever it
        ' is 1 or more.
        cmdM = New SqlCommand("SELECT Count(*) FROM KonfNasObjMatic", cn)
        ZapisiKonfObjMatic = Konv.ObjVoInt(cmdM.ExecuteScalar)

        ' NajdiKombinacii reads this count too and returns Nothing when it is below 1, so a table
        ' without configuration rows leads to the single zero-code pass in PratiSe.
        cmdKon = New SqlCommand("SELECT Count(*) FROM KonfNasObjDok", cn)
        ZapisiKonfObj = Konv.ObjVoInt(cmdKon.ExecuteScalar)
        If ZapisiKonfObj > 0 Then
            ' When OdrZaTabela fails, the checkbox keeps its designer state. It is neither checked
            ' nor hidden.
            If OdrZaTabela("AnFinDok", Vleci, Turni) Then
                If Vleci Then
                    chFinDok.Checked = True
                Else
                    chFinDok.Visible = False
                End If
            End If
            If OdrZaTabela("Naracki", Vleci, Turni) Then
                If Turni Then
                    chPratiNar.Checked = True
                Else
                    chPratiNar.Visible = False
                End If
            End If
            If OdrZaTabela("Dokr", Vleci, Turni) Then
                If Turni Then
                    chPratiDok.Checked = True
                    ' Whenever document sending is enabled by configuration, the cutoff date moves
                    ' two days back, so NajdiKombinacii only picks documents dated on or before
                    ' that day.
                    txtDatDo.Value = Today.AddDays(-2)
                Else
                    chPratiDok.Visible = False
                End If
            End If
            ' With configuration in use, the inventory, IOS and collection downloads are always
            ' hidden.
            chZemiIOS.Visible = False
            chZemiNapl.Visible = False
            chZemiZal.Visible = False
        Else
            'ako ne se koristi KONF i ova sto e zapirsano vo XML
            If wPratiVoCen.IndexOf("N") < 0 Then chPratiNar.Visible = False : txtDatDo.Value = Today.AddDays(-2) Else chPratiNar.Checked = True
            If wPratiVoCen.IndexOf("D") < 0 Then chPratiDok.Visible = False Else chPratiDok.Checked = True
            If wZemiOdCen.IndexOf("Z") < 0 Then chZemiZal.Visible = False Else chZemiZal.Checked = True
            ' chZemiIOS is never checked here; the user can only tick it by hand when "I" is
            ' present.
            If wZemiOdCen.IndexOf("I") < 0 Then chZemiIOS.Visible = False
            If wZemiOdCen.IndexOf("U") < 0 Then chZemiNapl.Visible = False Else chZemiNapl.Checked = True
            chFinDok.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Asks the stored procedure whether this object may pull and push the given table. The two
    ''' Char(1) output values become the Zemi and Prati flags, and only the value "D" counts as yes.
    ''' </summary>
    Private Function OdrZaTabela(ByVal ImeTabela As String, ByRef Zemi As Boolean, ByRef Prati As Boolean) As Boolean
        Dim cmd As New SqlCommand, rez As Boolean = True, i As Integer = 0
        ' The flags are cleared before the call, so they stay False if the procedure throws.
        Zemi = False : Prati = False
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NajdiMozePrenosKonfObj"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Tabela", ImeTabela))
                .Parameters.Add(New SqlParameter("@KojObj", TekParam.ImeOvojObj))
                .Parameters.Add(New SqlParameter("@Vleci", SqlDbType.Char, 1)) : .Parameters("@Vleci").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Turni", SqlDbType.Char, 1)) : .Parameters("@Turni").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                Dim Vl As String, Tu As String
                Vl = Konv.ObjVoStr(.Parameters("@Vleci").Value)
                Tu = Konv.ObjVoStr(.Parameters("@Turni").Value)
                If Vl = "D" Then Zemi = True
                If Tu = "D" Then Prati = True
            End With
        Catch
            ' Any exception, including a missing procedure or connection, turns into a False
            ' return instead of propagating. Callers then leave that checkbox untouched.
            rez = False
        End Try
        OdrZaTabela = rez
    End Function

    Private Sub PrefDokVoObj_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Location = New Point(10, 40)
    End Sub

    ''' <summary>
    ''' Upload button. The buttons are disabled while Raboti runs, because Raboti calls
    ''' Application.DoEvents, so clicks can still be handled mid-transfer.
    ''' </summary>
    Private Sub cmdPocni_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPocni.Click
        'PRATIME KOMINTENTI (FIRMI)
        'PRATIME ARTIKLI
        'PRATIME DOKUMENTI 
        Me.PostapkataVoTek = True
        Me.cmdPocni.Enabled = False
        Me.cmdZemi.Enabled = False
        Me.cmdKraj.Enabled = False
        ' Raboti catches every exception itself, so the re-enabling lines after it are always
        ' reached.
        Raboti("N")
        Me.cmdPocni.Enabled = True
        Me.cmdZemi.Enabled = True
        Me.cmdKraj.Enabled = True
        Me.PostapkataVoTek = False
    End Sub

    ''' <summary>
    ''' Download button. It passes "Z" to Raboti and disables the same buttons as the upload path,
    ''' except cmdPocni.
    ''' </summary>
    Private Sub cmdZemi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdZemi.Click
        'ZEMAME OD CENTRALA
        'ZEMAME OD CENTRALA POD SIFRARNICI KOMINTENTI
        'ZEMAME OD CENTRALA KOMINTENTI
        'ZEMAME OD CENTRALA POD SIFRARNICI ARTIKLI
        'ZEMAME OD CENTRALA ARTIKLI
        Me.PostapkataVoTek = True
        Me.cmdZemi.Enabled = False
        Me.cmdKraj.Enabled = False
        Raboti("Z")
        Me.cmdZemi.Enabled = True
        Me.cmdKraj.Enabled = True
        Me.PostapkataVoTek = False
    End Sub

    Private Sub cmdKraj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKraj.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Resets all progress bars and labels, then runs a download when ZemiPrati is exactly "Z" and
    ''' an upload for any other value. It colours lblStatus by outcome: NemaNisto yellow, Gotovo
    ''' green, anything else red.
    ''' </summary>
    Private Function Raboti(ByVal ZemiPrati As String) As RezultatiPrefrlanje
        Dim SeraboteZaZemi As Boolean
        Dim rez As RezultatiPrefrlanje
        Dim PorakaRez As String

        Dim cmd As New SqlCommand
        stsGr.Value = 0 : stsKomint.Value = 0 : stsKatArt.Value = 0
        stsDrZaArt.Value = 0 : stsNar.Value = 0 : stsDrZaKom.Value = 0 : stsZal.Value = 0
        lblStsGr.Text = "" : lblStsKom.Text = "" : lblStsArt.Text = "" : lblStsDok.Text = "" : lblStsNar.Text = ""
        lblstsDrZaKom.Text = "" : lblStsZal.Text = ""
        lblTekGr.Text = "" : lblTekKom.Text = "" : lblTekArt.Text = "" : lblTekDok.Text = "" : lblTekNar.Text = ""
        lblTekRazl.Text = "" : lblTekZal.Text = ""
        ' Lets the cleared labels repaint before the long transfer blocks the UI thread.
        Application.DoEvents()
        Try
            lblStatus.Text = "aktiviram vrska..." : Application.DoEvents()
            lblStatus.Text = "prenos..."
            If Not (ZemiPrati = "Z") Then
                ' PorakaRez starts as Nothing. In VB string comparison Nothing equals "", so the
                ' callee's Poraka <> "" check passes until a step assigns an error text.
                rez = PratiSe(PorakaRez)
            Else
                rez = ZemiOdCen(PorakaRez)
            End If
            lblStatus.Text = PorakaRez
            If rez = RezultatiPrefrlanje.NemaNisto Then
                Me.lblStatus.BackColor = Color.Yellow
            ElseIf rez = RezultatiPrefrlanje.Gotovo Then
                Me.lblStatus.BackColor = Color.LightGreen
            Else
                Me.lblStatus.BackColor = Color.Red
            End If
        Catch Ex As Exception
            MessageBox.Show(Ex.Message)
            rez = RezultatiPrefrlanje.Neuspeh
            Me.lblStatus.BackColor = Color.Red
        Finally
            ' Closes the central connection whatever happened. Errors from closing are swallowed
            ' so they cannot replace the result.
            Try : cnCen.Close() : Catch : End Try
        End Try
        Raboti = rez
    End Function

    ''' <summary>
    ''' Runs each ticked download group in a fixed order: customer sub-codes, customers, article
    ''' sub-codes, articles, inventory, IOS, collections, financial documents. Inside a group every
    ''' importer runs even after an earlier one fails, so Poraka holds the text of the last failure.
    ''' </summary>
    Private Function ZemiOdCen(ByRef Poraka As String) As RezultatiPrefrlanje
        Dim Uslov As Boolean
        Dim CelaTabela As Boolean
        Try
            If Me.chZemiPodSifrKom.Checked = True Then
                If Not VnesiGrad() Then Poraka = "greska-gradovi"
                If Not VnesiGRegion() Then Poraka = "greska-region"
                If Not VnesiGTipKup() Then Poraka = "greska-tipkup"
                If Not VnesiKDrugo1() Then Poraka = "greska-kdrugo1"
                If Not VnesiKDrugo2() Then Poraka = "greska-kdrugo2"
                If Not VnesiKDrugo3() Then Poraka = "greska-kdrugo3"
                If Not VnesiKDrugo4() Then Poraka = "greska-kdrugo4"
                If Not VnesiKDrugo5() Then Poraka = "greska-kdrugo5"
                If Not VnesiNivo() Then Poraka = "greska-nivo"

                If Not VnesiPatnik() Then Poraka = "greska-komercijalisti"
                ' The sub-code checkbox is cleared after one attempt, whether or not any importer
                ' failed.
                chZemiPodSifrKom.Checked = False
            End If

            If chZemiKom.Checked = True Then
                ' CelaTabela remembers whether both customer imports succeeded. Only then is the
                ' box unticked, so a partial failure leaves it ticked for the next run.
                CelaTabela = True
                If Not VnesiKomint() Then Poraka = "greska-komintenti" : CelaTabela = False

                If Not VnesiKObjekti() Then Poraka = "greska-objekti" : CelaTabela = False
                If CelaTabela Then chZemiKom.Checked = False
            End If

            If chZemiPodSifrArt.Checked = True Then
                If Not VnesiGrupi() Then Poraka = "greska-grupi"
                If Not VnesiPodgrupi() Then Poraka = "greska-podgrupi"
                If Not VnesiZbirniBrandovi() Then Poraka = "greska-zb.brendovi"
                If Not VnesiBrandovi() Then Poraka = "greska-brendovi"
                If Not VnesiDrugoArt() Then Poraka = "greska-dr.podelbi za art."
                If Not VnesiTarifi() Then Poraka = "greska-tarifi"
                If Not VnesiAmbalazi() Then Poraka = "greska-ambalazi"
                chZemiPodSifrArt.Checked = False
            End If

            If chZemiArt.Checked Then
                CelaTabela = True
                If Not VnesiArtikli() Then Poraka = "greska-artikli" : CelaTabela = False
                ' Bar codes are imported only when KonfNasObjMatic had no rows at startup.
                If ZapisiKonfObjMatic < 1 Then
                    If Not VnesiBarKodovi() Then Poraka = "greska-bar kodovi" : CelaTabela = False
                End If
                If CelaTabela Then
                    chZemiArt.Checked = False
                End If
            End If

            If Me.chZemiZal.Checked = True Then
                ' These three boxes are unticked only on failure, the opposite of the customer and
                ' article groups.
                If ZemiZaliha() = False Then Poraka = "greska-zaliha" : chZemiZal.Checked = False
            End If

            If Me.chZemiIOS.Checked = True Then
                If ZemiIOS() = False Then Poraka = "greska-ios" : chZemiIOS.Checked = False
            End If

            If Me.chZemiNapl.Checked = True Then
                If ZemiNaplata() = False Then Poraka = "greska-naplata" : chZemiNapl.Checked = False
            End If

            If (chFinDok.Checked = True) Then
                ' The Boolean from ZemiFinDokSe is discarded. A failure there shows its own
                ' message boxes but leaves Poraka unchanged, so the run can still end as GOTOVO.
                Call ZemiFinDokSe()
            End If

            ' GOTOVO is reported only when none of the steps above set a message.
            If Poraka <> "" Then Return RezultatiPrefrlanje.Neuspeh
            Poraka = "GOTOVO"
            ZemiOdCen = RezultatiPrefrlanje.Gotovo
        Catch Ex As Exception
            MessageBox.Show(Ex.Message)
            Return RezultatiPrefrlanje.Neuspeh
        End Try
    End Function

    ''' <summary>
    ''' Upload counterpart of ZemiOdCen. It sends sub-codes, customers with their objects, articles,
    ''' material documents and orders in that order. Each group clears its checkbox only after
    ''' success.
    ''' </summary>
    Private Function PratiSe(ByRef Poraka As String) As RezultatiPrefrlanje
        Dim i As Integer
        Dim NoDef As Boolean = False
        Dim KomintPrenesen As Boolean
        Dim BrKomKonf As Integer
        Dim PozKom As Integer
        Dim NajdiKoiKomOdKonfig() As SrvKonfObj.NasKonfDokObj
        Dim NajdiKoiNarOdKonfig() As SrvKonfObj.NasKonfDokObj
        Dim NajdiKoiIskraznoDokOdKonfig() As SrvKonfObj.NasKonfDokObj
        Dim SeNajdeElementZaObrabotka As Boolean
        Dim SifOE As Integer, SifObj As Integer, SifPrim As Integer, SifVoObj As Integer
        Try
            If Me.chPratiPodSifr.Checked = True Then
                If (PratiSitePodSifr()) = True Then chPratiPodSifr.Checked = False
            End If

            If Me.chPratiKom.Checked = True Then
                KomintPrenesen = PratiKomint()
                ' Both customer exports always run. The box is cleared only when both PratiKomint
                ' and PratiKObjekti return True.
                Dim KObjPrenesen As Boolean = PratiKObjekti()
                If KObjPrenesen Then
                    If KomintPrenesen Then chPratiKom.Checked = False
                End If
            End If

            If Me.chPratiArt.Checked = True Then
                If PratiArtikli() Then chPratiArt.Checked = False
            End If

            If Me.chPratiDok.Checked = True Then
                ' In document-number mode, missing code or range fields stop the whole upload with
                ' NemaNisto, which Raboti shows in yellow. The later order step does not run.
                If PratiSoBrojDok = "D" Then
                    If txtSifDok.Text = "" OrElse txtBrDokOd.Text = "" OrElse txtBrDokDo.Text = "" Then
                        MessageBox.Show("Mora da se vnese sifra na dokument i broevi na dok.od-do")
                        Return RezultatiPrefrlanje.NemaNisto
                    End If
                End If

                Call NajdiKombinacii(NajdiKoiNarOdKonfig, "dokr", "T")

                ' With no configuration (Nothing), NoDef forces one pass of the loop below with
                ' all codes at 0. An empty array from NajdiKombinacii instead has UBound -1 and
                ' takes the "no new documents" branch.
                If NajdiKoiNarOdKonfig Is Nothing Then
                    SifOE = 0 : SifObj = 0 : SifPrim = 0
                    i = 0 : BrKomKonf = 0
                    NoDef = True
                Else
                    BrKomKonf = UBound(NajdiKoiNarOdKonfig)
                End If

                If BrKomKonf < 0 Then
                    lblNar.Text = resTek.GetStrRob("p-matdok")
                    lblTekNar.Text = "NEMA novi dok."
                Else

                    For i = 0 To BrKomKonf

                        If Not (NoDef) Then
                            SifOE = NajdiKoiNarOdKonfig(i).Sifra_OE
                            SifObj = NajdiKoiNarOdKonfig(i).Sifra_Dok
                            SifPrim = NajdiKoiNarOdKonfig(i).Sifra_Prim
                            SifVoObj = NajdiKoiNarOdKonfig(i).Vo_Sifra_Dok
                        End If

                        ' A failed document does not stop the loop. The remaining combinations are
                        ' still sent and the message only records that some failed.
                        If Not (PratiDokum(SifOE, SifObj, SifPrim, SifVoObj)) Then Poraka = "greska - mat.dokumenti"

                    Next

                End If

            End If

            If Me.chPratiNar.Checked = True Then

                ' The same array variable is reused for orders. Here both Nothing and an empty
                ' array fall back to the single zero-code pass.
                Call NajdiKombinacii(NajdiKoiNarOdKonfig, "naracki", "T")

                If NajdiKoiNarOdKonfig Is Nothing OrElse UBound(NajdiKoiNarOdKonfig) < 0 Then
                    SifOE = 0 : SifObj = 0 : SifPrim = 0
                    i = 0 : BrKomKonf = 0
                    NoDef = True
                Else
                    BrKomKonf = UBound(NajdiKoiNarOdKonfig)
                End If

                For i = 0 To BrKomKonf

                    If Not (NoDef) Then
                        SifOE = NajdiKoiNarOdKonfig(i).Sifra_OE
                        SifObj = NajdiKoiNarOdKonfig(i).Sifra_Dok
                        SifPrim = NajdiKoiNarOdKonfig(i).Sifra_Prim
                    End If

                    ' Only the organisational unit and order code are passed. Sifra_Prim is read
                    ' but not used by this call.
                    If Not (PratiNaracki(SifOE, SifObj)) Then Poraka = "greska - naracki"

                Next
            End If

            If Poraka <> "" Then Return RezultatiPrefrlanje.Neuspeh
            Poraka = "GOTOVO"
            PratiSe = RezultatiPrefrlanje.Gotovo
        Catch Ex As Exception
            MessageBox.Show(Ex.Message)
            Return RezultatiPrefrlanje.Neuspeh
        End Try
    End Function

    ''' <summary>
    ''' Lists distinct untransferred rows of dokr or naracki up to the date in txtDatDo. Each row is
    ''' checked against the per-object configuration through SrvKonfObj.NajdiOdKonfObj, and the
    ''' matching combinations are returned in NajdiKoiDokOdKonfig. The result is Nothing when there
    ''' are no configuration rows, and an empty array (UBound -1) when nothing matches.
    ''' </summary>
    Private Sub NajdiKombinacii(ByRef NajdiKoiDokOdKonfig() As SrvKonfObj.NasKonfDokObj, ByVal ImeTabela As String, ByVal TurniVleci As String)
        Dim i As Integer
        Dim BrKomKonf As Integer
        Dim PozKom As Integer
        Dim SeNajdeElementZaObrabotka As Boolean
        Dim PristapenDokObj() As SrvKonfObj.NasKonfDokObj
        Dim PojdeIzvestajDokObj() As SrvKonfObj.NasKonfDokObj
        Dim Dok As SrvKonfObj.NasKonfDokObj
        NajdiKoiDokOdKonfig = Nothing

        If ZapisiKonfObj < 1 Then Exit Sub
        ' Lower-casing makes the table comparisons below, and the name passed to NajdiOdKonfObj,
        ' independent of the caller's casing.
        ImeTabela = ImeTabela.ToLower
        Dim rs As SqlDataReader
        Dim cmd As New SqlCommand, RowCnt As Integer = -1
        Dim Cap As Integer = 30
        Dim idk As Integer
        Dim Sql As String
        ReDim PristapenDokObj(Cap)

        ' The select list depends on the table. dokr adds Sifra_Dok, Sifra_Prim and VlIzl, naracki
        ' adds Sifra_Nar, and anfindok adds Sifra_Dok with no WHERE clause.
        Sql = "SELECT DISTINCT Sifra_OE, "
        If ImeTabela = "dokr" Then
            Sql = Sql & "Sifra_Dok, Sifra_Prim, VlIzl"
        ElseIf ImeTabela = "anfindok" Then
            Sql = Sql & "Sifra_Dok"
        ElseIf ImeTabela = "naracki" Then
            Sql = Sql & "Sifra_Nar"
        End If
        Sql = Sql & " FROM " & ImeTabela
        If ImeTabela = "dokr" OrElse ImeTabela = "naracki" Then
            Sql = Sql & " WHERE (Prenesen IS NULL OR Prenesen<>'D') "
            ' When SamoZaDatum is "D", documents must match the date exactly. Otherwise everything
            ' up to and including it is taken. Orders use Datum_Nar<= in both cases.
            If SamoZaDatum = "D" Then
                If ImeTabela = "dokr" Then
                    Sql = Sql & " AND Datum_Dok='" & VoSqlDatMe(txtDatDo.Value) & "' AND " & _
                     "(ImaDodatna IS NULL OR ImaDodatna IN ('', ' ', 'D')) "
                    ' The document-code filter is sent as the @SifDok parameter rather than
                    ' concatenated, and it is only added when the text box is not blank.
                    If txtSifDok.Text.Trim <> "" Then Sql = Sql & " AND Sifra_Dok = @SifDok" : cmd.Parameters.AddWithValue("@SifDok", txtSifDok.Text.Trim)
                    Sql = Sql & " ORDER BY VlIzl DESC"
                Else
                    Sql = Sql & " AND Datum_Nar<='" & VoSqlDatMe(txtDatDo.Value) & "' "
                End If
            Else
                If ImeTabela = "dokr" Then
                    Sql = Sql & " AND Datum_Dok<='" & VoSqlDatMe(txtDatDo.Value) & "' AND " & _
                     "(ImaDodatna IS NULL OR ImaDodatna IN ('', ' ', 'D')) "
                    If txtSifDok.Text.Trim <> "" Then Sql = Sql & " AND Sifra_Dok = @SifDok" : cmd.Parameters.AddWithValue("@SifDok", txtSifDok.Text.Trim)
                    Sql = Sql & " ORDER BY VlIzl DESC"
                Else
                    Sql = Sql & " AND Datum_Nar<='" & VoSqlDatMe(txtDatDo.Value) & "' "
                End If
            End If
        End If
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = Sql
                Console.WriteLine(Sql)
                rs = .ExecuteReader()
            End With
            With rs
                Do While .Read
                    RowCnt += 1
                    ' The buffer starts with 31 slots (0..30) and grows by 10. Example: the 32nd
                    ' row makes RowCnt 31, which exceeds 30, so Cap becomes 40. A 42nd row makes
                    ' it 50.
                    If RowCnt > Cap Then
                        Cap += 10
                        ReDim Preserve PristapenDokObj(Cap)
                    End If
                    ' Sifra_OE and Sifra_Dok go through Convert.ToInt32, while Sifra_Prim uses
                    ' Konv.ObjVoInt. The first two therefore must not be NULL.
                    PristapenDokObj(RowCnt).Sifra_OE = Convert.ToInt32(.Item("Sifra_OE"))
                    If ImeTabela = "dokr" Then
                        PristapenDokObj(RowCnt).Sifra_Dok = Convert.ToInt32(.Item("Sifra_Dok"))
                        PristapenDokObj(RowCnt).Sifra_Prim = Konv.ObjVoInt(.Item("Sifra_Prim"))
                    ElseIf ImeTabela = "naracki" Then
                        PristapenDokObj(RowCnt).Sifra_Dok = Convert.ToInt32(.Item("Sifra_Nar"))
                        PristapenDokObj(RowCnt).Sifra_Prim = 0
                    End If
                Loop : .Close()
            End With
            ' Trims the buffer to the rows actually read. With no rows RowCnt is still -1, so both
            ' arrays become zero-length and the loop below does not run.
            Cap = RowCnt
            ReDim Preserve PristapenDokObj(Cap)

            ReDim NajdiKoiDokOdKonfig(Cap)
            idk = -1
            For RowCnt = 0 To Cap
                If SrvKonfObj.NajdiOdKonfObj(ImeTabela, PristapenDokObj(RowCnt).Sifra_OE, PristapenDokObj(RowCnt).Sifra_Dok, PristapenDokObj(RowCnt).Sifra_Prim, Dok) Then
                    'ako moze da prenese vo MatObj spored parametri od Konf Obj
                    If TurniVleci = "T" Then
                        ' For "T", a row is kept only if this object is the configured source and
                        ' sending is allowed. The configured target document code is copied into
                        ' Vo_Sifra_Dok.
                        If Dok.Izvor = TekParam.ImeOvojObj AndAlso Dok.Turni = "D" Then
                            idk += 1
                            NajdiKoiDokOdKonfig(idk).Sifra_OE = PristapenDokObj(RowCnt).Sifra_OE
                            NajdiKoiDokOdKonfig(idk).Sifra_Dok = PristapenDokObj(RowCnt).Sifra_Dok
                            NajdiKoiDokOdKonfig(idk).Sifra_Prim = PristapenDokObj(RowCnt).Sifra_Prim
                            NajdiKoiDokOdKonfig(idk).Vo_Sifra_Dok = Dok.Vo_Sifra_Dok
                        End If
                    ElseIf TurniVleci = "V" Then
                        ' For "V", a row is kept when this object's name appears anywhere in
                        ' PrenosVoObj and pulling is allowed. Sifra_Prim is left at its default.
                        If Dok.PrenosVoObj.IndexOf(TekParam.ImeOvojObj) > -1 AndAlso Dok.Vleci = "D" Then
                            idk += 1
                            NajdiKoiDokOdKonfig(idk).Sifra_OE = PristapenDokObj(RowCnt).Sifra_OE
                            NajdiKoiDokOdKonfig(idk).Sifra_Dok = PristapenDokObj(RowCnt).Sifra_Dok
                            NajdiKoiDokOdKonfig(idk).Vo_Sifra_Dok = Dok.Vo_Sifra_Dok
                        End If
                    End If

                End If
            Next
            ' Shrinks the result to the matches kept. Example: 5 rows read and 2 kept leaves idk =
            ' 1, so the array has two elements.
            ReDim Preserve NajdiKoiDokOdKonfig(idk)
        Catch Ex As Exception
            ' Closes the reader if it was opened, then rethrows. PratiSe's handler turns the
            ' exception into Neuspeh.
            Try : rs.Close() : Catch : End Try
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Asks the web service for the financial document combinations this object may pull up to
    ''' txtDatDo. Each one is downloaded with ZemiFinDok, and the received rows are then marked with
    ''' OznaciPrateniFinDok. It returns False only if the list request fails or an exception
    ''' escapes.
    ''' </summary>
    Private Function ZemiFinDokSe() As Boolean
        Dim xij As Integer
        Dim rez As Boolean
        Dim wts As WebRefSrv.wTrgSrv
        Dim ds As DataSet
        Dim dsOEDoc As DataSet

        Try
            wts = New WebRefSrv.wTrgSrv
            rez = wts.NajdiKombinacii(ds, txtDatDo.Value, "AnFinDok", TekParam.ImeOvojObj, "V")
            If rez = False Then
                MessageBox.Show("NE DOBIV fin.dok.")
                Return False
            End If

            ' An empty list counts as success, and the IOS label shows that there is nothing new.
            If ds.Tables(0).Rows.Count < 1 Then
                lblTekIOS.Text = "NEMA novi dok."
                Return True
            End If

            For xij = 0 To ds.Tables(0).Rows.Count - 1
                dsOEDoc = New DataSet
                ' A failed download unticks chFinDok but does not stop the loop. The marking below
                ' still runs on whatever rows dsOEDoc received.
                If Not (ZemiFinDok(dsOEDoc, ds.Tables(0).Rows(xij).Item("Sifra_OE").ToString, ds.Tables(0).Rows(xij).Item("Sifra_Dok").ToString)) Then
                    MessageBox.Show("greska-fin.dok.")
                    chFinDok.Checked = False
                End If
                If dsOEDoc.Tables(0).Rows.Count > 0 Then
                    lblStatus.Text = "Oznacuvam preneseni fin.dok. " & dsOEDoc.Tables(0).Rows.Count
                    Application.DoEvents()
                    ' A marking failure is only reported. It does not change the return value.
                    If Not (OznaciPrateniFinDok(dsOEDoc)) Then MsgBox("Greska pri oznacuvanje na preneseni fin.dok.")
                End If
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Downloads groups and saves each row through BazaGrupi. Returns True only when the loop
    ''' finishes without an exception and every Zacuvaj succeeded. An empty list returns True.
    ''' </summary>
    Private Function VnesiGrupi() As Boolean
        Dim xij As Integer
        Dim rez As Boolean
        Dim bwp As Integer
        Dim wts As WebRefSrv.wTrgSrv
        Dim ds As DataSet
        Dim bg As BazaGrupi
        Dim Greski As Greski
        Dim BrojObrab As Integer = 0
        Dim ZemiGotovo As Boolean = False
        Dim NemaPromena As Boolean
        Dim BrSipat, Idd, MaxPreziv As Integer
        Dim ImeGr As String
        bg = New BazaGrupi
        ds = New DataSet
        ' The value typed in txtBrDena goes to the service as the MaxPreziv argument of
        ' ZemiPodelbi.
        MaxPreziv = Konv.TxtVoInt(txtBrDena.Text)

        Try
            wts = New WebRefSrv.wTrgSrv
            rez = wts.ZemiPodelbi("Grupi", MaxPreziv, ds)
            If rez = False Then
                MessageBox.Show("NE DOBIV GRUPI")
                Return False
            End If
        Catch Ex As Exception
            MessageBox.Show(Ex.Message)
            Return False
        End Try

        ' The progress bar maximum equals the row count. With zero rows the loop is skipped and
        ' ZemiGotovo stays True.
        BrSipat = ds.Tables(0).Rows.Count
        stsGr.Maximum = BrSipat
        stsGr.Value = 0
        Try
            With ds.Tables(0)
                ZemiGotovo = True
                For Idd = 0 To .Rows.Count - 1
                    BrojObrab += 1
                    ImeGr = .Rows(Idd).Item("Sifra_Gr").ToString
                    lblTekGr.Text = ImeGr
                    Application.DoEvents()
                    ' The one BazaGrupi instance is reused for every row. Podigni is called with
                    ' PostoiNepostoi before each save, so Zacuvaj works on the record loaded for
                    ' this code, whether or not it already existed.
                    If bg.Podigni(ImeGr, PodigniOpcii.PostoiNepostoi, Greski) Then
                        NemaPromena = True
                    Else
                        NemaPromena = False
                    End If
                    bg.ImeGrupa = Konv.ObjVoStr(.Rows(Idd).Item("Ime_Gr"))
                    If Not bg.Zacuvaj(Greski) Then
                        ZemiGotovo = False
                    End If
                    ' The bar is set to the zero-based index, so it lags the label by one. With 5
                    ' rows it ends at 4 while the label reads "5/5".
                    stsGr.Value = Idd
                    lblStsGr.Text = (Idd + 1).ToString & "/" & BrSipat.ToString
                Next
            End With
        Catch ex As Exception
            ' An exception stops the remaining rows and makes the whole import report failure,
            ' even if earlier rows were saved.
            ZemiGotovo = False
            MsgBox(ex.Message)
        End Try

        Return ZemiGotovo
    End Function

End Class
