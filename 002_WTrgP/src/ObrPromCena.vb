' Lets a user look up an article's current price for one or more codes held in OrgEd and store a
' new price for it. The Validated handlers of txtOrgEd and txtGOrgEd fill the shared OrgEd array
' through DajOrgEd and pick the price kind KakvaCena through DanCenaOrgEd. Dodeli then reads
' stock, unit and current price for OrgEd(0) and converts that price to KakvaCena's kind.
' IzvrsiObrabotka checks permission and input, saves the price per code with sp_902, and then runs
' the optional follow-up steps: dogcena, the chKasa/chKasaAPT5 transfers and linked prices.
' Entering either code field clears OrgEd, so one of those Validated handlers must run again
' before a save.
Option Explicit On

Imports System.Data.SqlClient

Partial Public Class ObrPromCena
    Inherits ObrOpst

    ''' <summary>
    ''' Created in PostaviPrivFilt and handed to txtSifArt as its filter object.
    ''' </summary>
    Private cPrivFilt As PrivFilt
    ''' <summary>
    ''' Comma-separated list of codes. A code is matched exactly against each list item, with no
    ''' trimming: with "5,7", OrgEd(0) = "7" matches, but with "5, 7" it does not.
    ''' </summary>
    Private PromCenaForsNetoCOrg As String = TekParam.ZemiStr("PromCenaForsNetoCOrg")
    Private KakvaCena As String
    Private KakvaCenaLanveNex As String
    ''' <summary>
    ''' "X" hides both transfer check boxes, and "D" makes chKasa start checked. The constructor may
    ''' replace the TekParam value with the Zemi value.
    ''' </summary>
    Private PratiNaKasa As String
    ''' <summary>
    ''' Codes that the save loops over; Nothing means no code is chosen. Only element 0 drives the
    ''' price lookup in Dodeli and the price kind in DanCenaOrgEd.
    ''' </summary>
    Private OrgEd() As String
    Private bTekPgr As String = ""
    ''' <summary>
    ''' "D" makes chKasaAPT5 start checked.
    ''' </summary>
    Private PratiPromCenaNaKasaW As String = TekParam.ZemiStr("PratiPromCenaNaKasaW")
    Private OgrPromArtIma As String = TekParam.ZemiStr("OgrPromArtIma")
    ''' <summary>
    ''' Any non-blank value keeps chKasa off the form and stops the batch-file transfer in
    ''' SmeniCenaVoDos.
    ''' </summary>
    Private DaliApt5 As String = TekParam.ZemiStr("apt5_kaderabotam").Trim
    ''' <summary>
    ''' "D" adds the txtNabCena row with its margin label, saves that price on each run and keeps
    ''' the margin up to date.
    ''' </summary>
    Private PromcNabC As String = TekParam.ZemiStr("Promc_NabC").Trim
    ''' <summary>
    ''' Outcome of the last PostaviDogCena call; it is read only right after that call.
    ''' </summary>
    Private DogCenaPostavena As Boolean

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Zemi values replace the global settings only when they are non-blank, so a blank
        ' per-user value keeps the TekParam setting.
        PratiNaKasa = TekParam.PratiPromCenaNaKasa
        If Zemi.PratiPromCenaNaKasa <> "" Then
            PratiNaKasa = Zemi.PratiPromCenaNaKasa
        End If
        If Zemi.PratiPromCenaNaKasaW <> "" Then
            PratiPromCenaNaKasaW = Zemi.PratiPromCenaNaKasaW
        End If
    End Sub

    Protected Overrides Function ImeObrabotka() As String

    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Rows are stacked from top to bottom in call order, so moving a call moves the field on
    ''' screen. The optional rows depend on PratiNaKasa, DaliApt5 and PromcNabC, which are set by
    ''' field initialisers and the constructor.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-promcena", 380, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.1)

        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("p-art", 10, lblSifArt, txtSifArt, lblImeArt, 20)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-kolicina"), 8, lblZaliha, lblKolic, lblEdm, 6)
        DodPoleMe("tekcena", 8, lblStCena, lblCena)
        DodLabelaMe("prazen", lblOpisCena)
        DodPoleMe("novacena", 8, lblNovaCena, txtNovaCena)
        DodPoleMe("datum", 8, lblDatum, txtDatum)
        DodPoleMe("prazen", 22, lblAkcProd, chAkcProd)

        NadoluTekMe(0.3)
        ' chKasaAPT5 and chKasa share lblKasa. chKasa is added only when DaliApt5 is blank,
        ' matching the DaliApt5 checks in DrugoLoad and IzvrsiObrabotka.
        If PratiNaKasa <> "X" Then
            DodPoleMe("prazen", 22, lblKasa, chKasaAPT5)
            If DaliApt5 = "" Then
                DodPoleMe("prazen", 22, lblKasa, chKasa)
            End If
        End If

        If PromcNabC = "D" Then
            DodPoleOpisMe("m-nabcena", 8, lblNabCena, txtNabCena, lbltxtNabMarza, 10)
            lbltxtNabMarza.Font = New Font(TekProm.fontTekNum, 11, FontStyle.Regular)
        End If


        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()

    End Sub


    ''' <summary>
    ''' Applies per-user presets after the form loads, sets the initial focus and the check-box
    ''' states, and attaches the article filter.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        ' A forced code is shown and both code fields are locked against editing. OrgEd is still
        ' filled later by txtOrgEd_Validated.
        If Zemi.OgraniciSamoNaOrgedVns <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedVns
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        End If
        ' A fixed code fills OrgEd and KakvaCena here directly. Once the code fields are disabled
        ' they cannot be entered, so their Enter and Validated handlers, which normally clear and
        ' fill OrgEd, do not run.
        If Zemi.MojaOrgEd.Trim <> "" Then
            txtOrgEd.Text = Zemi.MojaOrgEd.Trim
            ReDim OrgEd(0)
            OrgEd(0) = txtOrgEd.Text
            DanCenaOrgEd()
            txtOrgEd.Enabled = False
            txtGOrgEd.Enabled = False
            Me.ActiveControl = txtSifArt
        Else
            Me.ActiveControl = txtOrgEd
        End If


        lblCena.Font = New Font(TekProm.fontTekNum, 11)

        chKasa.Text = " " + resTek.GetStrRob("p-pren_kasa")
        chKasa.TabStop = False

        chKasaAPT5.Text = " " + resTek.GetStrRob("p-pren_kasa") + """APT5"""
        chKasaAPT5.TabStop = False
        ' chKasa's state is set only when DaliApt5 is blank, the only case in which NacrtajEkran
        ' places it on the form.
        If DaliApt5 = "" Then
            If PratiNaKasa = "D" Then
                chKasa.CheckState = CheckState.Checked
            Else
                chKasa.CheckState = CheckState.Unchecked
            End If
        End If
        If PratiPromCenaNaKasaW = "D" Then
            chKasaAPT5.CheckState = CheckState.Checked
        Else
            chKasaAPT5.CheckState = CheckState.Unchecked
        End If


        If Zemi.MeniProdDali = "D" Then
            ' Moving the top down by 90 and cutting the height by 90 keeps the bottom edge of
            ' TekstPoraki where it was.
            TekstPoraki.Top += 90
            TekstPoraki.Height -= 90
        End If
        PostaviPrivFilt()
        chAkcProd.Text = resTek.GetStrRob("p-akcija")
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function


    ''' <summary>
    ''' Saves the price typed in txtNovaCena for every code in OrgEd. A price equal to the shown one
    ''' with a single code only repeats the transfer. The fields are cleared afterwards, and OrgEd
    ''' is kept, so the next article reuses the same codes.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim bAkciska_Prod As String

        Dim j, d As Integer
        Dim TekCena, NovaCena As Decimal
        Dim Pokl As Boolean = True

        TekCena = Konv.TxtVoDec(lblCena.Text.Trim)
        NovaCena = Konv.TxtVoDec(txtNovaCena.Text.Trim)
        ' Pokl is True, so a checked chAkcProd gives "D" and an unchecked one gives "N".
        bAkciska_Prod = Konv.ObjVoStr(IIf(chAkcProd.Checked = Pokl, "D", "N"))
        ' A current price of zero (below 0.001 in absolute value) needs the Vnes right, and any
        ' other price needs Izmena. Example: lblCena "0" leads to the Vnes check. Articles whose
        ' bTekPgr equals TxNePgr1 or TxNePgr2 skip this check.
        If bTekPgr <> TekParam.TxNePgr1 And bTekPgr <> TekParam.TxNePgr2 Then
            If System.Math.Abs(TekCena) < 0.001 Then
                If TekKorisnik.ImaDozvola(AktMoznost, Korisnik.TipOperacija.Vnes) = False Then
                    Korisnik.JaviNeMoze()
                    Exit Sub
                End If
            Else
                If TekKorisnik.ImaDozvola(AktMoznost, Korisnik.TipOperacija.Izmena) = False Then
                    Korisnik.JaviNeMoze()
                    Exit Sub
                End If
            End If
        End If

        ' An article is required, together with either a single code or a group code.
        If (txtOrgEd.Text.Trim = "" And txtGOrgEd.Text = "") Or txtSifArt.Text.Trim() = "" Then
            Windows.Forms.MessageBox.Show("Vnesete org.edinica i artikal")
            Exit Sub
        End If

        ' The purchase price is saved before, and apart from, the sale-price branch. PostaviNabC
        ' ignores values of zero or less.
        If PromcNabC = "D" Then
            PostaviNabC(txtSifArt.Text.Trim, Konv.ObjVoDec(txtNabCena.Text))
        End If

        ' The "no change" path applies only when txtOrgEd has a code. With only a group code, the
        ' else branch saves the price for every code even when it is unchanged. When both check
        ' boxes are ticked, APT5 wins and the batch file is not run.
        If NovaCena = TekCena And txtOrgEd.Text <> "" Then
            TekstPoraki.Text = "Nema promena."
            If chKasa.Checked Or chKasaAPT5.Checked Then
                If NovaCena > 0 Then
                    If chKasaAPT5.Checked Then
                        SmeniCenaVoAPT5(txtSifArt.Text.Trim, txtOrgEd.Text.Trim)
                        TekstPoraki.Text += vbNewLine + "Preneseno na kasa."
                    Else
                        If DaliApt5 = "" Then
                            SmeniCenaVoDos(txtSifArt.Text, NovaCena)
                            TekstPoraki.Text += vbNewLine + "Preneseno na kasa."
                        End If
                    End If
                End If
            End If
        Else
            ' A new price of zero or less is rejected before anything is written.
            If NovaCena <= 0 Then
                MsgBox("Nedozvolena cena " + txtNovaCena.Text.Trim())
                TekstPoraki.Text = "Nedozvolena cena " + txtNovaCena.Text.Trim
            Else
                ' OrgEd is Nothing when a code field was entered and no Validated handler filled
                ' it again, or when the group lookup failed.
                If OrgEd Is Nothing Then
                    TekstPoraki.Text = "NE E NAPRAVENA NIEDNA IZMENA"
                    Exit Sub
                End If

                d = UBound(OrgEd)
                TekstPoraki.Text = ""
                ' Each code gets its own transaction, which covers only sp_902 and is committed at
                ' once. The follow-up steps use the connection without it. An error in a follow-up
                ' step therefore leaves that code's price saved: the Rollback call fails, its
                ' error is swallowed, the message is shown and the loop goes on with the next
                ' code.
                For j = 0 To d
                    Dim cmd As New SqlCommand
                    Dim DatDok As Date = txtDatum.Value

                    Dim trans As SqlTransaction

                    Try
                        trans = cn.BeginTransaction

                        With cmd
                            .Connection = cn
                            .Transaction = trans
                            .CommandType = CommandType.StoredProcedure
                            .CommandText = "sp_902"
                            .Parameters.Clear()
                            ' A code that is not numeric makes Convert.ToInt16 throw. That error
                            ' is caught below and reported for this code only.
                            .Parameters.Add(New SqlParameter("@Sifra_oe", Convert.ToInt16(OrgEd(j))))
                            .Parameters.Add(New SqlParameter("@Sifra_art", txtSifArt.Text))
                            .Parameters.Add(New SqlParameter("@KrCena", NovaCena))
                            .Parameters.Add(New SqlParameter("@DanKrCena", KakvaCena))
                            .Parameters.Add(New SqlParameter("@Datum_Dok", DatDok))
                            .Parameters.Add(New SqlParameter("@Akciska_Prod", bAkciska_Prod))
                            .ExecuteNonQuery()
                        End With
                        trans.Commit()
                        TekstPoraki.Text += "Promeneto za org.edinica " + OrgEd(j) + " i artikal " + txtSifArt.Text + vbNewLine


                        ' The dogcena is written only for the single code in TekParam.VrziDogcOrg.
                        If VrziDogcOvaaOrgEd(OrgEd(j)) Then
                            PostaviDogCena(txtSifArt.Text, NovaCena)
                            If DogCenaPostavena Then
                                TekstPoraki.Text += vbNewLine + "Promeneto vo {ifrovnik."
                            End If
                        End If
                        If chKasa.Checked Or chKasaAPT5.Checked Then
                            If chKasaAPT5.Checked Then
                                SmeniCenaVoAPT5(txtSifArt.Text.Trim, OrgEd(j).Trim)
                                TekstPoraki.Text += vbNewLine + "Preneseno na kasa."
                            Else
                                If DaliApt5 = "" Then
                                    SmeniCenaVoDos(txtSifArt.Text, Konv.TxtVoDec(txtNovaCena.Text))
                                    TekstPoraki.Text += vbNewLine + "Preneseno na kasa."
                                End If
                            End If
                        End If
                        ' Runs after each code's save, so linked prices follow every code in the
                        ' loop that matches the configured codes.
                        ProveriMaloprVrzaniCeni(OrgEd(j), txtSifArt.Text, NovaCena, KakvaCena)
                    Catch ex As Exception
                        Try
                            trans.Rollback()
                        Catch ex2 As Exception
                        End Try
                        MsgBox(ex.Message)
                    End Try
                Next j
            End If
        End If
        ' BlanPolinja also clears bTekPgr and KakvaCenaLanveNex, so the permission bypass and the
        ' price-kind state do not carry over to the next article.
        txtSifArt.Text = ""
        txtNovaCena.Text = ""
        lblImeArt.Text = ""
        BlanPolinja()
        Me.ActiveControl = txtSifArt
    End Sub

    ''' <summary>
    ''' Runs rk_Podatoci_Za_Prenos_EdenArt for one article and code outside any transaction, then
    ''' sends custom command 201 to the Windows service named in sc.ServiceName. An error from the
    ''' procedure is not caught here and goes to the caller.
    ''' </summary>
    Private Sub SmeniCenaVoAPT5(ByVal sSifra_Art As String, ByVal sOrgEd As String)

        Dim cmd As New SqlCommand
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "rk_Podatoci_Za_Prenos_EdenArt"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_oe", Konv.TxtVoInt16(sOrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_artN", sSifra_Art))
            .ExecuteNonQuery()
        End With
        Try
            Dim sc As New System.ServiceProcess.ServiceController
            sc.ServiceName = "IBPosService"
            ' A stopped service is started (waiting at most 30 s) before the custom command is sent. Any service error is
            ' only shown, and the price already saved stays.
            If sc.Status = ServiceProcess.ServiceControllerStatus.Stopped Then
                sc.Start()
                sc.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, TimeSpan.FromSeconds(30))
            End If
            sc.ExecuteCommand(201)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A single code in txtOrgEd takes precedence over the group code. The group code is resolved
    ''' through BazaGrOrg into its OrgEdinici list, and OrgEd becomes Nothing when that lookup
    ''' fails. With both fields empty, OrgEd is left as it is.
    ''' </summary>
    Private Sub DajOrgEd()
        Dim gr As Greski
        Dim NemaGreska As Boolean = True

        If txtOrgEd.Text = "" And txtGOrgEd.Text = "" Then Exit Sub
        If txtOrgEd.Text.Trim <> "" Then
            ReDim OrgEd(0)
            OrgEd(0) = txtOrgEd.Text
        Else
            With New BazaGrOrg
                .Odnovo()
                ' Podigni's Boolean result is compared with NemaGreska, which is True, so this
                ' branch is the successful load.
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, gr) = NemaGreska Then
                    ReDim OrgEd(UBound(.OrgEdinici))
                    OrgEd = .OrgEdinici
                    DanCenaOrgEd()
                Else
                    OrgEd = Nothing
                End If
            End With
        End If
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifArt
    End Sub

    ''' <summary>
    ''' With OgrPromArtIma = "P", the article is checked by sp_Kor_PromCena before its data is
    ''' loaded. A denial or any error clears the field and returns focus to it, so Dodeli never runs
    ''' for that article.
    ''' </summary>
    Private Sub txtSifArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifArt.Validated
        If OgrPromArtIma = "P" Then
            If txtSifArt.Text <> "" Then
                Dim cmd As SqlCommand
                Dim Dozv As String
                Try
                    cmd = New SqlCommand

                    With cmd
                        .Connection = cn
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_Kor_PromCena"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@ImeNaKorisnik", ImeNaUserot))
                        .Parameters.Add(New SqlParameter("@Sifra_Art", txtSifArt.Text))
                        .Parameters.Add(New SqlParameter("@Tip_Podelba", OgrPromArtIma))
                        ' The output starts as "N", so unless the procedure sets another value the
                        ' change is treated as not allowed.
                        .Parameters.Add(New SqlParameter("@Dozv", SqlDbType.Char, 1))
                        .Parameters("@Dozv").Direction = ParameterDirection.Output
                        .Parameters("@Dozv").Value = "N"

                        .ExecuteNonQuery()
                    End With
                    Dozv = Konv.ObjVoStr(cmd.Parameters("@Dozv").Value)
                    If Dozv = "N" Then
                        Msg.Por("nemoze-prom-cena")
                        txtSifArt.Text = ""
                        txtSifArt.Focus()
                        Exit Sub
                    End If
                Catch ex As Exception
                    MsgBox(ex.Message)
                    txtSifArt.Text = ""
                    txtSifArt.Focus()
                    Exit Sub
                End Try
            End If
        End If
        ' Reached when no check is configured, the field is empty, or the change is allowed.
        ' Dodeli then refreshes the shown values.
        Dodeli()
    End Sub

    ''' <summary>
    ''' The order matters: OrgEd must be filled before DanCenaOrgEd reads OrgEd(0), and KakvaCena
    ''' must be set before Dodeli decides whether to convert the price.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        Dim s As String = txtOrgEd.Text.Trim
        DajOrgEd()
        DanCenaOrgEd()
        Dodeli()
    End Sub

    ''' <summary>
    ''' Chooses KakvaCena by priority. First, "N" when OrgEd(0) is in PromCenaForsNetoCOrg. Next,
    ''' the global P_DanCenaPriPromena when it is non-blank. Next, CeniSoDanok of the BazaOrgEd
    ''' record for OrgEd(0). Otherwise it stays blank, and SmestiKakvaCena later turns a blank into
    ''' "D".
    ''' </summary>
    Private Sub DanCenaOrgEd()
        Dim gr As Greski
        Dim BazaOe As BazaOrgEd

        KakvaCena = ""

        If OrgEd IsNot Nothing Then
            If OrgEd.Length >= 1 AndAlso OrgEd(0).Trim <> "" Then
                If Array.IndexOf(PromCenaForsNetoCOrg.Split(","c), OrgEd(0)) >= 0 Then
                    KakvaCena = "N"
                    Exit Sub
                End If
            End If
        End If
        If TekParam.P_DanCenaPriPromena <> "" Then
            KakvaCena = TekParam.P_DanCenaPriPromena
            Exit Sub
        End If

        If OrgEd Is Nothing Then Exit Sub
        If OrgEd(0) <> "" Then
            BazaOe = New BazaOrgEd
            BazaOe.Odnovo()
            If BazaOe.Podigni(OrgEd(0), PodigniOpcii.Postoecki, gr) = True Then
                KakvaCena = BazaOe.CeniSoDanok
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the read-only fields for the article and OrgEd(0) from sp_lanvenex_opsiren. Fields are
    ''' blanked first, so an early exit or a failed call leaves no stale values. For a group, the
    ''' price shown is only that of the first code.
    ''' </summary>
    Private Sub Dodeli()
        Dim LagerVlez, LagerIzlez, cena, ProcDDV, NabCena As Decimal

        BlanPolinja()

        If OrgEd Is Nothing Then Exit Sub
        If OrgEd(0) = "" Or txtSifArt.Text.Trim = "" Then Exit Sub
        Dim cmd As New SqlCommand
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_lanvenex_opsiren"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_art", txtSifArt.Text))
            ' Only OrgEd(0) is looked up, and Convert.ToInt16 throws when that code is not
            ' numeric.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(OrgEd(0))))
            .Parameters.Add(New SqlParameter("@ImeArt", SqlDbType.Char, 40))
            .Parameters("@ImeArt").Direction = ParameterDirection.Output
            .Parameters("@ImeArt").Value = ""
            .Parameters.Add(New SqlParameter("@ImeArt2", SqlDbType.Char, 40))
            .Parameters("@ImeArt2").Direction = ParameterDirection.Output
            .Parameters("@ImeArt2").Value = ""
            .Parameters.Add(New SqlParameter("@Lokacija", SqlDbType.Char, 10))
            .Parameters("@Lokacija").Direction = ParameterDirection.Output
            .Parameters("@Lokacija").Value = ""
            .Parameters.Add(New SqlParameter("@Edmera", SqlDbType.Char, 5))
            .Parameters("@Edmera").Direction = ParameterDirection.Output
            .Parameters("@Edmera").Value = ""
            .Parameters.Add(New SqlParameter("@Alt_Ime", SqlDbType.Char, 40))
            .Parameters("@Alt_Ime").Direction = ParameterDirection.Output
            .Parameters("@Alt_Ime").Value = ""
            .Parameters.Add(New SqlParameter("@Alt_Ime2", SqlDbType.Char, 40))
            .Parameters("@Alt_Ime2").Direction = ParameterDirection.Output
            .Parameters("@Alt_Ime2").Value = ""
            .Parameters.Add(New SqlParameter("@Alt_Edmera", SqlDbType.Char, 5))
            .Parameters("@Alt_Edmera").Direction = ParameterDirection.Output
            .Parameters("@Alt_Edmera").Value = ""
            .Parameters.Add(New SqlParameter("@Kto", SqlDbType.Char, 6))
            .Parameters("@Kto").Direction = ParameterDirection.Output
            .Parameters("@Kto").Value = ""
            .Parameters.Add(New SqlParameter("@Proc_Marza", SqlDbType.Decimal))
            .Parameters("@Proc_Marza").Direction = ParameterDirection.Output
            .Parameters("@Proc_Marza").Scale = 2
            .Parameters("@Proc_Marza").Value = 0
            .Parameters.Add(New SqlParameter("@SMatUsl", SqlDbType.Char, 1))
            .Parameters("@SMatUsl").Direction = ParameterDirection.Output
            .Parameters("@SMatUsl").Value = ""
            .Parameters.Add(New SqlParameter("@ProcOsn", SqlDbType.Decimal))
            .Parameters("@ProcOsn").Direction = ParameterDirection.Output
            .Parameters("@ProcOsn").Scale = 2
            .Parameters("@ProcOsn").Value = 0
            .Parameters.Add(New SqlParameter("@Vlez", SqlDbType.Decimal))
            .Parameters("@Vlez").Direction = ParameterDirection.Output
            .Parameters("@Vlez").Scale = 2
            .Parameters("@Vlez").Value = 0
            .Parameters.Add(New SqlParameter("@Izlez", SqlDbType.Decimal))
            .Parameters("@Izlez").Direction = ParameterDirection.Output
            .Parameters("@Izlez").Scale = 2
            .Parameters("@Izlez").Value = 0
            .Parameters.Add(New SqlParameter("@Cena", SqlDbType.Decimal))
            .Parameters("@Cena").Direction = ParameterDirection.Output
            .Parameters("@Cena").Scale = 4
            .Parameters("@Cena").Value = 0
            .Parameters.Add(New SqlParameter("@dogcena", SqlDbType.Decimal))
            .Parameters("@dogcena").Direction = ParameterDirection.Output
            .Parameters("@dogcena").Scale = 4
            .Parameters.Add(New SqlParameter("@malcena", SqlDbType.Decimal))
            .Parameters("@malcena").Direction = ParameterDirection.Output
            .Parameters("@malcena").Scale = 4
            .Parameters.Add(New SqlParameter("@gotcena", SqlDbType.Decimal))
            .Parameters("@gotcena").Direction = ParameterDirection.Output
            .Parameters("@gotcena").Scale = 4
            .Parameters.Add(New SqlParameter("@specena", SqlDbType.Decimal))
            .Parameters("@specena").Direction = ParameterDirection.Output
            .Parameters("@specena").Scale = 4
            .Parameters.Add(New SqlParameter("@fakturna", SqlDbType.Decimal))
            .Parameters("@fakturna").Direction = ParameterDirection.Output
            .Parameters("@fakturna").Scale = 4
            .Parameters.Add(New SqlParameter("@nabavna", SqlDbType.Decimal))
            .Parameters("@nabavna").Direction = ParameterDirection.Output
            .Parameters("@nabavna").Scale = 4
            .Parameters.Add(New SqlParameter("@nnabcena", SqlDbType.Decimal))
            .Parameters("@nnabcena").Direction = ParameterDirection.Output
            .Parameters("@nnabcena").Scale = 4
            .Parameters.Add(New SqlParameter("@DanCena", SqlDbType.Char, 1))
            .Parameters("@DanCena").Direction = ParameterDirection.Output
            .Parameters("@DanCena").Value = ""
            .Parameters.Add(New SqlParameter("@Sifra_Tar", SqlDbType.Int))
            .Parameters("@Sifra_Tar").Direction = ParameterDirection.Output
            .Parameters("@Sifra_Tar").Value = 0
            .Parameters.Add(New SqlParameter("@popusmar", SqlDbType.Char, 1))
            .Parameters("@popusmar").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@sifra_podg", SqlDbType.Char, 6))
            .Parameters("@sifra_podg").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@imakomerc", SqlDbType.Int))
            .Parameters("@imakomerc").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@tezina", SqlDbType.Float))
            .Parameters("@tezina").Direction = ParameterDirection.Output
            .Parameters("@tezina").Scale = 4
            .Parameters.Add(New SqlParameter("@SpecRabat", SqlDbType.Decimal))
            .Parameters("@SpecRabat").Direction = ParameterDirection.Output
            .Parameters("@SpecRabat").Scale = 4
            .Parameters.Add(New SqlParameter("@SpecRabatOd", SqlDbType.SmallDateTime))
            .Parameters("@SpecRabatOd").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@SpecRabatDo", SqlDbType.SmallDateTime))
            .Parameters("@SpecRabatDo").Direction = ParameterDirection.Output
            ' The procedure's return value is read as @Greska, and 0 is treated as success.
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()

            If CInt(.Parameters("@Greska").Value) = 0 Then

                LagerIzlez = Konv.ObjVoDec(.Parameters("@Izlez").Value)
                LagerVlez = Konv.ObjVoDec(.Parameters("@Vlez").Value)
                bTekPgr = Konv.ObjVoStr(.Parameters("@sifra_podg").Value)

                ' Stock is @Vlez minus @Izlez.
                lblKolic.Text = Format$(LagerVlez - LagerIzlez, "###,###,###,###.##")
                lblEdm.Text = Convert.ToString(.Parameters("@Edmera").Value)
                If Not IsDBNull(Convert.ToString(.Parameters("@DanCena").Value)) Then
                    KakvaCenaLanveNex = Convert.ToString(.Parameters("@DanCena").Value)
                End If
                ' KakvaCena is normalised to "N" or "D" before it is compared with
                ' KakvaCenaLanveNex below.
                SmestiKakvaCena()
                If KakvaCenaLanveNex = "" Then
                    KakvaCenaLanveNex = "D"
                End If

                cena = Konv.ObjVoDec(.Parameters("@Cena").Value)
                ProcDDV = Konv.ObjVoDec(.Parameters("@ProcOsn").Value)
                ' The price is converted only when the database kind differs from the form's kind.
                If KakvaCena <> KakvaCenaLanveNex Then
                    cena = VratiCena(cena, ProcDDV)
                End If

                lblCena.Text = cena.ToString()
                lblOpisCena.Text += Space(10) + ProcDDV.ToString + "%"

                ' The new price starts equal to the current one, so saving without editing takes
                ' the "no change" path in IzvrsiObrabotka.
                txtNovaCena.Text = lblCena.Text

                If PromcNabC = "D" Then
                    NabCena = Konv.ObjVoDec(.Parameters("@Nabavna").Value)
                    txtNabCena.Text = NabCena.ToString("0.###")
                    PresmNabMarza()
                End If
            Else
                lblKolic.Text = ""
                lblCena.Text = ""
                txtNovaCena.Text = ""
                txtNabCena.Text = ""
                lbltxtNabMarza.Text = ""
            End If

        End With
    End Sub
    ''' <summary>
    ''' Adds or removes the percentage ProcDDV and rounds to 4 decimals. Example: TekCena 118 and
    ''' ProcDDV 18 with KakvaCena "N" and KakvaCenaLanveNex "D" give 118 / 1.18 = 100.0000. In the
    ''' reverse case, 100 gives 100 × 1.18 = 118.0000.
    ''' </summary>
    Private Function VratiCena(ByVal TekCena As Decimal, ByVal ProcDDV As Decimal) As Decimal
        If KakvaCena = "N" And KakvaCenaLanveNex = "D" Then
            Return System.Math.Round(TekCena / (1 + ProcDDV / 100), 4)
        Else
            Return System.Math.Round(TekCena * (1 + ProcDDV / 100), 4)
        End If
    End Function


    ''' <summary>
    ''' Any value other than "N", blank included, becomes "D". The label text is rebuilt here, and
    ''' Dodeli then appends the percentage to it.
    ''' </summary>
    Private Sub SmestiKakvaCena()
        If KakvaCena = "N" Then
            lblOpisCena.Text = "(" + resTek.GetStrRob("p-bez_ddv")
        Else
            KakvaCena = "D"
            lblOpisCena.Text = "(" + resTek.GetStrRob("mp-So_danok")
        End If
        lblOpisCena.Text += ")"
    End Sub

    ''' <summary>
    ''' Besides the labels, this resets the price-kind and bTekPgr state that Dodeli and
    ''' IzvrsiObrabotka rely on.
    ''' </summary>
    Private Sub BlanPolinja()
        KakvaCenaLanveNex = ""
        lblKolic.Text = ""
        lblEdm.Text = ""
        lblCena.Text = ""
        lblOpisCena.Text = ""
        bTekPgr = ""
        txtNabCena.Text = ""
        lbltxtNabMarza.Text = ""
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {
            "", _
            "a-izv_prom_ceni", _
            "a-katart", _
            "a-pregart", _
            "a-kartart", _
            "a-tekzal", _
            "a-ispfakt", _
            "a-kalk"
        }
    End Function

    ''' <summary>
    ''' Skips any article code containing one of the characters listed, then runs wcena.bat from
    ''' modPrv.PatekaIzv. It passes the article and the price formatted with
    ''' NumTextBox.NajdiFormat(2, 2), and waits for the batch file to finish. Any error is only
    ''' shown.
    ''' </summary>
    Private Sub SmeniCenaVoDos(ByVal wSifArt As String, ByVal wNovaCena As Decimal)
        Dim Par, StrCom As String
        Par = NumTextBox.NajdiFormat(2, 2)
        If wSifArt.IndexOfAny("&|<>^""%!()".ToCharArray()) >= 0 Then
            Exit Sub
        End If
        StrCom = modPrv.PatekaIzv + "wcena.bat " + wSifArt + " " + wNovaCena.ToString(Par)
        Try
            Shell(StrCom, AppWinStyle.Hide, True)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' DanCenaOrgEd is not called here directly; DajOrgEd calls it for the group path.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        Dim s As String = txtGOrgEd.Text.Trim
        DajOrgEd()
        Dodeli()
    End Sub

    ''' <summary>
    ''' Clearing OrgEd on entry means that leaving the field without a valid code leaves no target
    ''' codes, and the save then reports that no change was made.
    ''' </summary>
    Private Sub txtOrgEd_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Enter
        OrgEd = Nothing
    End Sub

    Private Sub txtGOrgEd_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Enter
        OrgEd = Nothing
    End Sub

    ''' <summary>
    ''' F7 opens the stock view for the current article, and marking the key as handled stops
    ''' further processing of it.
    ''' </summary>
    Private Sub ObrPromCena_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F7 Then
            PrikSiteOeZaliha(sender, Nothing)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Beeps and does nothing when there is no article code.
    ''' </summary>
    Private Sub PrikSiteOeZaliha(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim SifArt, ImeArt As String
        SifArt = txtSifArt.Text.Trim
        If SifArt = "" Then
            Beep()
            Exit Sub
        End If
        ImeArt = lblImeArt.Text.Trim
        Dim f As New PrikZalSiteOe(SifArt, ImeArt)
        f.ShowDialog()
    End Sub

    ''' <summary>
    ''' True only for a non-empty code that equals TekParam.VrziDogcOrg exactly.
    ''' </summary>
    Private Function VrziDogcOvaaOrgEd(ByVal wOrgEd As String) As Boolean
        If TekParam.VrziDogcOrg = wOrgEd AndAlso wOrgEd <> "" Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Writes the new price through sp_PostaviDogC with precision 18 and scale 4. DogCenaPostavena
    ''' records whether the return value was 0.
    ''' </summary>
    Private Sub PostaviDogCena(ByVal wSifArt As String, ByVal NovaCena As Decimal)

        Dim cmd As New SqlCommand
        Dim PostojanCommand As String = "sp_PostaviDogC"

        With cmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = PostojanCommand
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlParameter("@dogcena", NovaCena))
            .Parameters("@dogcena").Precision = 18
            .Parameters("@dogcena").Scale = 4
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()

            DogCenaPostavena = (CInt(.Parameters("@Greska").Value) = 0)
        End With

    End Sub

    ''' <summary>
    ''' Acts only when both MaloprOrgIstiCeni and MaloprGrpIstiCeni are set and wOrgEd equals
    ''' MaloprOrgIstiCeni or MaloprOrg2IstiCeni. The codes of the group MaloprGrpIstiCeni then go to
    ''' MaloprCeniStaviIsti with the same price and price kind. If the group fails to load, nothing
    ''' happens.
    ''' </summary>
    Private Sub ProveriMaloprVrzaniCeni(ByVal wOrgEd As String, ByVal wSifArt As String, ByVal wNovaCena As Decimal, ByVal wKakvaCena As String)

        Dim gr As Greski
        Dim NemaGreska As Boolean = True
        Dim OrgEdMalVrska() As String

        If TekParam.MaloprOrgIstiCeni <> "" AndAlso TekParam.MaloprGrpIstiCeni <> "" Then
            If wOrgEd = TekParam.MaloprOrgIstiCeni OrElse wOrgEd = TekParam.MaloprOrg2IstiCeni Then
                With New BazaGrOrg
                    If .Podigni(TekParam.MaloprGrpIstiCeni, PodigniOpcii.Postoecki, gr) = NemaGreska Then
                        OrgEdMalVrska = .OrgEdinici
                    End If
                End With
                If OrgEdMalVrska IsNot Nothing Then
                    MaloprCeniStaviIsti(OrgEdMalVrska, wSifArt, wNovaCena, wKakvaCena)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The filter name must be set before the PrivFilt object resolves this form's rights for
    ''' AktMoznost and is attached to txtSifArt.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        txtSifArt.PrivFiltIme = PrivFilt.IminjaPrivil.Artikl
        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, Me.AktMoznost)
        txtSifArt.PrivFiltObjekt = cPrivFilt
    End Sub
    ''' <summary>
    ''' Stores the purchase price rounded to 4 decimals through sp_PostaviNabCKat. Values of zero or
    ''' less are ignored, and database errors are only shown.
    ''' </summary>
    Private Function PostaviNabC(ByVal wSifArt As String, ByVal wNabCena As Decimal) As Boolean
        Dim cmd As New SqlClient.SqlCommand
        Dim PostojanCommand As String = "sp_PostaviNabCKat"

        If wNabCena <= 0 Then Return False

        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = PostojanCommand
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@sifra_art", wSifArt))
                .Parameters.Add(New SqlClient.SqlParameter("@nabavna", Math.Round(wNabCena, 4)))

                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The margin is (new price / purchase price − 1) × 100, and it is blank when either value is
    ''' zero. Example: new price 150 and purchase price 120 give (1.25 − 1) × 100 = 25.00 %.
    ''' </summary>
    Private Sub PresmNabMarza()
        Dim NovaCena As Decimal = Konv.TxtVoDec(txtNovaCena.Text)
        Dim NabCena As Decimal = Konv.TxtVoDec(txtNabCena.Text)
        Dim Marza As Decimal

        If NabCena = 0 OrElse NovaCena = 0 Then
            lbltxtNabMarza.Text = ""
        Else
            Marza = ((NovaCena / NabCena) - 1) * 100
            lbltxtNabMarza.Text = Marza.ToString("0.00") + " %"
        End If

    End Sub


    ''' <summary>
    ''' The margin is recomputed whenever either price field is validated, but only when the
    ''' purchase-price row is shown.
    ''' </summary>
    Private Sub txtNovaCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNovaCena.Validated
        If PromcNabC = "D" Then
            PresmNabMarza()
        End If
    End Sub

    Private Sub txtNabCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNabCena.Validated
        If PromcNabC = "D" Then
            PresmNabMarza()
        End If
    End Sub
End Class
