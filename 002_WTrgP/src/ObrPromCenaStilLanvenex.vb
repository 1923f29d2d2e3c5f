' Sets a new price for one style, either in a single organisational unit or in every unit of a
' unit group, and can preview the affected articles first. The user enters a unit or a group, a
' style and a price, and the Validated handlers keep the unit and group fields mutually exclusive.
' The preview button runs sp_DajCeniArt_PoStil_Lanvenex through ZemiArtikliZaPromena and shows the
' first result table in grd_Data. IzvrsiObrabotka validates the input and asks for confirmation.
' It then calls NapraviPromenaCenaZaEdnaOE once per unit, each call in its own transaction on the
' shared connection cn, and reports progress in TekstPoraki.
Imports System.Net.Dns
Imports System.Security.Cryptography
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Data.OleDb

Partial Public Class ObrPromCenaStilLanvenex

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    ''' <summary>
    ''' Passed to BazaGrOrg.Podigni when KoiOrgEd loads the unit group.
    ''' </summary>
    Private greska As Greski

    ''' <summary>
    ''' Set to True only at the end of a run in which every unit was changed and committed.
    ''' </summary>
    Private daliUspesnaObrabotka As Boolean = False
    ''' <summary>
    ''' Resource source for the final success and failure lines appended by IzvrsiObrabotka.
    ''' </summary>
    Private resPor As ResN = ResNasi.ResPorDaj()

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        ' The grid and the preview button are created here, not by the designer; NacrtajEkran adds
        ' them to Controls and DrugoLoad sizes them, so both rely on these instances existing.
        grd_Data = New System.Windows.Forms.DataGrid
        cmdPreglArtikli = New System.Windows.Forms.Button
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Function ImeObrabotka() As String
        Return "ObrPromCenaStilLanvenex"
    End Function

    ''' <summary>
    ''' Builds one ungrouped block of four inputs: unit, unit group and style, each with a
    ''' description label, then the new price.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        ' The form height comes from TocnaVisina, which returns 600.
        OpstiPodatociForma("", TocnaVisina, TekProm.fontTekNum, 9, 1100)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovBezGroup()
        DodPoleOpisMe("p-OE", 4, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 4, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("p-stil", 6, lblStil, txtStil, lblImeStil, 20)
        DodPoleMe("novacena", 8, lblNovaCena, txtNovaCena)
        ZavrsiNovBezGroup()
        Me.Controls.Add(grd_Data)
        Me.Controls.Add(cmdPreglArtikli)
    End Sub


    Protected Overrides Sub DrugoLoad()
        ' The message box is moved 330 down; the grid, 200 high, is placed just below the price
        ' row.
        TekstPoraki.Top += 330
        TekstPoraki.Font = New System.Drawing.Font(TekProm.fontTekNum, 10)
        TekstPoraki.ReadOnly = True
        TekstPoraki.PrivFiltAkt = True
        TekstPoraki.PrivFiltLock_RO = True

        grd_Data.Width = 400
        grd_Data.Height = 200
        grd_Data.ReadOnly = True
        grd_Data.Top = lblNovaCena.Top + lblNovaCena.Height + 5
        grd_Data.Left = lblNovaCena.Left
        cmdPreglArtikli.Width = 100
        ' The preview button sits on the price row, 5 pixels right of the price box.
        cmdPreglArtikli.Top = lblNovaCena.Top
        cmdPreglArtikli.Left = txtNovaCena.Left + txtNovaCena.Width + 5
        ' The button caption comes from ResTekDaj, while the result messages use ResPorDaj.
        Dim LocRes As ResN = ResNasi.ResTekDaj()
        cmdPreglArtikli.Text = LocRes.GetStrRob("cmd-preg")

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return (600)
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        Dim loc_da As Boolean = True

        ' Clears the message box and the grid first, so each run's output stands on its own.
        ResetirajParam()
        If Not ProveriPolinja() Then
            Exit Sub
        Else
            Dim locObrOk As Boolean = True
            Try

                ' A zero price is allowed only if the user explicitly confirms it; the default
                ' answer is No.
                If Me.NOVACena = 0 Then
                    If Not Msg.Norrelor("nema-cena", "(0)", DaNe.Ne) Then
                        Exit Sub
                    End If
                End If

                If locObrOk Then
                    ' Declining this confirmation sets locObrOk to False, so the run ends with the
                    ' red failure message and nothing is changed.
                    If Msg.Norrelor("prom_cenisite", "OE:" & Me.GrOrged & Me.SifOrgEd & " STIL:" & Me.Stil & ".NOVACena:" & Me.NOVACena, DaNe.Ne, False) = loc_da Then
                        ' A single unit takes precedence; the group branch runs only when the unit
                        ' field is blank.
                        If Me.SifOrgEd.Trim() <> "" Then
                            locObrOk = NapraviPromenaCenaZaEdnaOE(Me.SifOrgEd)
                        ElseIf Me.GrOrged = "" Then
                        Else
                            ' Each unit code is processed and committed on its own, and a failure
                            ' does not stop the loop. With "12,15,20", if 15 fails then 12 and 20
                            ' stay changed but the run is reported as failed. If the group could
                            ' not be loaded, KoiOrgEd is empty, Split yields one empty element and
                            ' that call returns False.
                            Dim locString As String = Me.KoiOrgEd
                            Dim locNiza() As String = locString.Split(","c)
                            Dim i As Integer = 0
                            For i = 0 To locNiza.Length - 1
                                If Not NapraviPromenaCenaZaEdnaOE(locNiza(i)) Then
                                    locObrOk = False
                                End If
                            Next
                        End If
                    Else
                        locObrOk = False
                    End If
                End If
            Catch ex As Exception
                ' Any exception here is shown in a message box and the run counts as failed.
                MsgBox(ex.Message)
                locObrOk = False
            End Try

            If locObrOk Then
                Me.TekstPoraki.BackColor = Color.LightGreen
                Me.TekstPoraki.AppendText(vbNewLine & resPor.GetStrRob("Uspesno"))
                Me.daliUspesnaObrabotka = True
            Else
                Me.TekstPoraki.BackColor = Color.Red
                Me.TekstPoraki.AppendText(vbNewLine & resPor.GetStrRob("Nespesno"))

            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the procedure returned at least one row, which is then bound to the
    ''' grid.
    ''' </summary>
    Private Function ZemiArtikliZaPromena() As Boolean
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter()
        Dim ds As New DataSet()
        Dim dali As Boolean = False
        Dim kojaOe As String = Me.KoiOrgEd

        If Me.SifOrgEd = "" AndAlso kojaOe = "" Then
            Msg.Por("VnOrgEdGOrgEd")
            Me.txtOrgEd.Focus()
            NaprajPozadinaCrvena(txtOrgEd)
            Return False
        Else

            Try

                With cmd
                    .Connection = cn
                    .CommandTimeout = TekOpc.TimeOutGolem()
                    .CommandType = CommandType.StoredProcedure
                    .Parameters.Clear()
                    .CommandText = "sp_DajCeniArt_PoStil_Lanvenex"

                    ' A unit code that converts to 0, such as an empty field, is sent as NULL so
                    ' the procedure can select by group instead.
                    If Konv.TxtVoInt(SifOrgEd) = 0 Then
                        .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
                    End If
                    ' @KoiOE is filled only when no single unit is given and the group resolved to
                    ' a list. For example, unit "" and group list "3,7" give @Sifra_OE NULL and
                    ' @KoiOE "3,7".
                    If (SifOrgEd <> "") OrElse (kojaOe = "") Then
                        .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@KoiOE", kojaOe))
                    End If

                    .Parameters.Add(New SqlParameter("@Sifra_Stil", Me.Stil))
                End With

                da = New SqlDataAdapter(cmd)
                da.Fill(ds)

                If ds.Tables.Count > 0 Then
                    If ds.Tables(0).Rows.Count > 0 Then
                        grd_Data.CaptionText = "OE:" & Me.GrOrged & Me.SifOrgEd & " STIL:" & Me.Stil
                        grd_Data.DataSource = ds.Tables(0)
                        grd_Data.Refresh()
                        TekstPoraki.AppendText("Prevzemeni podatoci za stil." & vbNewLine)
                        dali = True
                    Else
                        ' An empty result replaces the message text with a yellow notice instead
                        ' of appending to it.
                        Me.TekstPoraki.BackColor = Color.Yellow
                        Me.TekstPoraki.Text = "NEMA PODATOCI"
                    End If
                Else
                    Me.TekstPoraki.BackColor = Color.Yellow
                    Me.TekstPoraki.Text = "NEMA PODATOCI"
                End If

            Catch ex As System.Exception
                ' Query errors are shown in red in the message box, and the function returns
                ' False.
                Me.TekstPoraki.BackColor = Color.Red
                Me.TekstPoraki.Text = "Greska pri proverka na prodazba:" & ex.Message
            End Try
            Return dali
        End If

    End Function
    Private Function NapraviPromenaCenaZaEdnaOE(ByVal kojaOe As String) As Boolean
        ' A blank or missing code returns False without touching the database, which is how empty
        ' list entries fail.
        If kojaOe Is Nothing Then Return False
        If kojaOe.Trim = "" Then Return False

        Dim cmd As New SqlCommand
        Dim trans As SqlTransaction = Nothing
        Dim dali As Boolean = False

        ' The change is dated today, with no time part.
        Dim pocenDatum As Date = Date.Today

        Try
            Dim locCenadoBezDanok As String = ""
            Dim locbaz As New BazaOrgEd
            Dim locBrPromeni As Integer = 0
            Dim greska As Greski
            ' CeniSoDanok of the unit is passed as @DanKrCena; if the unit cannot be loaded, the
            ' value stays at its initial value.
            If locbaz.Podigni(kojaOe, PodigniOpcii.Postoecki, greska) Then
                locCenadoBezDanok = locbaz.CeniSoDanok
            End If


            ' BeginTransaction needs cn to be already open, and the transaction covers only this
            ' unit.
            trans = cn.BeginTransaction()
            With cmd
                .Connection = cn
                .Transaction = trans
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PromeniCeni_PoSTIL_Lanvenex"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_oe", Konv.ObjVoInt(kojaOe)))
                .Parameters.Add(New SqlParameter("@Sifra_Stil", Stil))
                .Parameters.Add(New SqlParameter("@NovaCena", Me.NOVACena))
                .Parameters.Add(New SqlParameter("@DanKrCena", locCenadoBezDanok))
                .Parameters.Add(New SqlParameter("@Datum", pocenDatum))

                '--- Za javuvanje  na brojot na izmeneti zapisi(update-i)  
                .Parameters.Add(New SqlParameter("@BrIzmeni", SqlDbType.Int))
                ' The procedure reports the number of updated records through this output
                ' parameter, which is read after ExecuteNonQuery.
                .Parameters("@BrIzmeni").Direction = ParameterDirection.Output
                .Parameters("@BrIzmeni").Value = 0

                .ExecuteNonQuery()
                locBrPromeni = Konv.ObjVoInt(.Parameters("@BrIzmeni").Value)
            End With

            ' The commit happens only after the procedure has returned without error, so a failure
            ' leaves this unit unchanged.
            trans.Commit()
            dali = True
            Me.TekstPoraki.AppendText("Promeneto " & locBrPromeni & " zapisi za org.edinica " & kojaOe & " i STIL:" & Stil & vbNewLine)
        Catch ex As Exception

            ' The rollback is wrapped in its own Try because trans is Nothing if BeginTransaction
            ' threw, and because the rollback itself can fail; the original error is the one
            ' reported.
            Try
                trans.Rollback()
            Catch ex2 As Exception

            End Try

            Me.TekstPoraki.BackColor = Color.Red
            TekstPoraki.AppendText(vbNewLine & "Postapkata e NEuspesno zavrsena! -" & ex.Message)
            dali = False
        End Try

        Return dali
    End Function

    Private Sub ResetirajParam()
        Me.TekstPoraki.BackColor = Color.White
        Me.TekstPoraki.Text = ""
        Me.grd_Data.DataSource = Nothing
    End Sub
    Private Sub NaprajPozadinaCrvena(ByVal txtBx As OpstTextBox)
        txtBx.BackColor = Color.Red
    End Sub
    ''' <summary>
    ''' Checks, in order, unit-or-group, style and price, and stops at the first gap by focusing
    ''' that field and colouring it red. The price is only checked for being non-blank; a zero price
    ''' is handled in IzvrsiObrabotka.
    ''' </summary>
    Private Function ProveriPolinja() As Boolean
        If Me.SifOrgEd = "" AndAlso Me.GrOrged = "" Then
            Msg.Por("VnOrgEdGOrgEd")
            Me.txtOrgEd.Focus()
            NaprajPozadinaCrvena(txtOrgEd)
            Return False
        End If
        If Me.Stil = "" Then
            Msg.Por("VnStil")
            Me.txtStil.Focus()
            NaprajPozadinaCrvena(txtStil)
            Return False
        End If
        If Me.txtNovaCena.Text.Trim = "" Then
            Msg.Por("VnNovaCena")
            Me.txtNovaCena.Focus()
            NaprajPozadinaCrvena(txtNovaCena)
            Return False
        End If
        Return True
    End Function

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' Entering a group clears the unit, and the handler below does the reverse, so only one of
        ' the two is ever used.
        If Me.txtGOrgEd.Text.Trim() <> "" Then Me.txtOrgEd.Text = ""
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If Me.txtOrgEd.Text.Trim() <> "" Then Me.txtGOrgEd.Text = ""
    End Sub

    Private Sub txtStil_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStil.Validated
        ' Changing the style clears the price, so a new price must be entered for each style.
        Me.txtNovaCena.Text = ""
    End Sub
    Private Sub cmdPregled_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreglArtikli.Click
        ' Same checks as ProveriPolinja except the price, which the preview does not use.
        If Me.SifOrgEd = "" AndAlso Me.GrOrged = "" Then
            Msg.Por("VnOrgEdGOrgEd")
            Me.txtOrgEd.Focus()
            NaprajPozadinaCrvena(txtOrgEd)
            Exit Sub
        End If
        If Me.Stil = "" Then
            Msg.Por("VnStil")
            Me.txtStil.Focus()
            NaprajPozadinaCrvena(txtStil)
            Exit Sub
        End If
        Me.ZemiArtikliZaPromena()
    End Sub
    Private ReadOnly Property Stil() As String
        Get
            Stil = txtStil.Text.Trim
        End Get
    End Property

    Private ReadOnly Property SifOrgEd() As String
        Get
            SifOrgEd = txtOrgEd.Text.Trim
        End Get
    End Property

    Private ReadOnly Property GrOrged() As String
        Get
            GrOrged = txtGOrgEd.Text.Trim
        End Get
    End Property

    ''' <summary>
    ''' Loads the group from the database on every read and returns its unit list, or an empty
    ''' string when the group field is blank or the group is not found. IzvrsiObrabotka reads it
    ''' once into a local variable.
    ''' </summary>
    Private ReadOnly Property KoiOrgEd() As String
        Get
            Dim dali As Boolean = True
            Dim locKoiOrgEd As String = ""

            If txtGOrgEd.Text.Trim <> "" Then
                With New BazaGrOrg

                    If .Podigni(txtGOrgEd.Text.Trim, PodigniOpcii.Postoecki, greska) = dali Then
                        locKoiOrgEd = .DajNizaOrgEd
                    End If
                End With
            End If
            KoiOrgEd = locKoiOrgEd.Trim
        End Get
    End Property

    Private ReadOnly Property NOVACena() As Decimal
        Get
            ' Converted from the text box on every read; IzvrsiObrabotka reads it several times
            ' during a run.
            NOVACena = Konv.ObjVoDec(txtNovaCena.Text)
        End Get
    End Property
End Class
