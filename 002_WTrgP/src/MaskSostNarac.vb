' Builds an order screen: the user picks a supplier and/or an article subgroup plus a date range,
' and leaving the end-date field runs the stored procedure sp_AnalizaNaNaracki to fill a grid with
' one row per article, showing stock, sales, last receipt and last order. The user types
' quantities into the grid's Naracka column, which the query never fills. On confirmation
' ZacuvajNar turns each row with an article code and a positive quantity into an order line,
' prices the lines through SrediStavki and saves one new order document. The saved number is kept
' in RoPoslBroj so NaknadniPotvrdi can open the confirmation option for it.
Imports System.Data.SqlClient
Imports System.Data.OleDb

Public Class MaskSostNarac

    ''' <summary>
    ''' Form width and height handed to OpstiPodatociForma when the screen is drawn.
    ''' </summary>
    Private Const SirinaForma As Integer = 1000
    Private Const VisinaForma As Integer = 625

    ''' <summary>
    ''' Codes read once from the parameter store when the form is constructed; RoNarOe and RoNarDok
    ''' become the new order's header codes, and all three also feed the stored procedure.
    ''' </summary>
    Private RoNarOe As String = TekParam.ZemiStr("rnar_oe")
    Private RoNarDok As String = TekParam.ZemiStr("rnar_dok")
    Private RoNarZal As String = TekParam.ZemiStr("rnar_zal")
    ''' <summary>
    ''' Number of the last saved order; stays blank until ZacuvajNar succeeds and is then passed on
    ''' by NaknadniPotvrdi.
    ''' </summary>
    Private RoPoslBroj As String = ""
    Private RoSifOePriem As String = "132"

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New(0, 0, True, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub


    '********************************************************************
    '***************** LABELS TEXTBOXES & DATAGRIDS *********************
    '********************************************************************
#Region " Labels Textboxes Datagrids "

    Private lblDobavuvac As New Label
    Private lblImeDobavuvac As New Label
    ''' <summary>
    ''' Each lookup box is paired with the name label passed to it, and OdnovoPolinja clears box and
    ''' label together.
    ''' </summary>
    Private WithEvents txtDobavuvac As New TugaSifra("Komint", 6, lblImeDobavuvac, Nothing)
    Private lblPodgrupa As New Label
    Private WithEvents lblImePodgrupa As New Label
    Private WithEvents txtPodgrupa As New TugaSifra("Podgrupi", 6, lblImePodgrupa, Nothing)

    Private lblDatOd As New Label
    Private WithEvents txtDatOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)


    Dim resMat As ResN = ResNasi.ResMatDaj

#End Region

    '********************************************************************
    '******************* NACRTUVANJE NA EKRANOT *************************
    '********************************************************************
#Region " Nacrtuvanje na ekranot "

    ''' <summary>
    ''' Lays out the filter group (supplier, subgroup, from/to dates side by side) and only then
    ''' calls OtvoriLista, so the grid is built after the filter fields and placed below the group
    ''' at y=141.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim ToolTip1 As New System.Windows.Forms.ToolTip()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("qwe", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("p-komint_kto", 6, lblDobavuvac, txtDobavuvac, lblImeDobavuvac, 20)
        DodPoleOpis("Podgrupa", 6, lblPodgrupa, txtPodgrupa, lblImePodgrupa, 20)
        DodPole("p-dat_prod", 8, lblDatOd, txtDatOd)
        DodPoleDesnoTxt(1, 8, lblDatOd, txtDatDo)
        ZavrsiGroup(530)

        Dim YY As Integer = lblImeDobavuvac.Top
        Dim WW As New Font(TekProm.fontTekNum, 9)

        txtDobavuvac.DelOdKluc = True
        txtPodgrupa.DelOdKluc = True

        txtDatOd.DelOdKluc = True
        txtDatDo.DelOdKluc = True

        OtvoriLista()
    End Sub

    Private WithEvents pnlIzv As NasEditGrid

    Private Const ImeListaT As String = "Az_AnalizaNaNaracki"
    Private TekTabela As System.Data.DataTable
    Private Sub OtvoriLista()
        Dim MyDS As New DataSet

        Dim DataC As DataColumn

        ' The grid must exist before DodajHandleri runs, because AddHandler on pnlIzv.Enter fails
        ' while the field is still Nothing.
        pnlIzv = New NasEditGrid(Me, Me, ImeListaT)
        pnlIzv.Location = New Point(0, 141)
        pnlIzv.Size = New Size(850, 375)
        Me.Controls.Add(pnlIzv)
        DodajHandleri()

        MyDS = New DataSet
        TekTabela = New System.Data.DataTable(ImeListaT)

        pnlIzv.GoleminaFontGrid = 10
        pnlIzv.GoleminaFontGridNum = 9

        ' Column names must match the reader fields copied in DodeliMatStavki and the names
        ' ZacuvajNar looks up (Sifra_Art, Naracka); Naracka has no reader field and is left for
        ' the user to type.
        DataC = New DataColumn("Sifra_Art", GetType(System.String))
        TekTabela.Columns.Add(DataC)
        DataC = New DataColumn("ImeArt", GetType(System.String))
        TekTabela.Columns.Add(DataC)
        DataC = New DataColumn("EdMera", GetType(System.String))
        TekTabela.Columns.Add(DataC)
        DataC = New DataColumn("Naracka", GetType(System.Decimal))
        TekTabela.Columns.Add(DataC)
        DataC = New DataColumn("Zaliha", GetType(System.Decimal))
        TekTabela.Columns.Add(DataC)
        DataC = New DataColumn("Prodazba", GetType(System.Decimal))
        TekTabela.Columns.Add(DataC)
        DataC = New DataColumn("KolPoslPriem", GetType(System.Decimal))
        TekTabela.Columns.Add(DataC)
        DataC = New DataColumn("DatPoslPriem", GetType(System.DateTime))
        TekTabela.Columns.Add(DataC)
        DataC = New DataColumn("KolPoslNar", GetType(System.Decimal))
        TekTabela.Columns.Add(DataC)
        DataC = New DataColumn("DatPoslNar", GetType(System.DateTime))
        TekTabela.Columns.Add(DataC)
        DataC = New DataColumn("Realiziran", GetType(System.String))
        TekTabela.Columns.Add(DataC)

        DataC = New DataColumn("ImaKomerc", GetType(System.Decimal))
        TekTabela.Columns.Add(DataC)
        DataC = New DataColumn("ImaBroevi", GetType(System.Decimal))
        TekTabela.Columns.Add(DataC)

        MyDS.Tables.Add(TekTabela)

        Try
            ' Gives the grid its data set plus the cell-exit and key callbacks; any start-up
            ' failure is shown in a message box rather than raised.
            pnlIzv.PostTekRep(MyDS, AddressOf IzlezOdPole, AddressOf SprovediFunk)
            pnlIzv.Startuvaj()
            If TekParam.P_KirLatImeArt = "L" Then
                pnlIzv.PostaviFontKolona("ImeArt", TekProm.fontTekNum)
            End If
            pnlIzv.Show()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtDobavuvac.Enter, AddressOf Pole_Enter
        AddHandler txtPodgrupa.Enter, AddressOf Pole_Enter
        AddHandler pnlIzv.Enter, AddressOf Pole_Enter1
    End Sub

    ''' <summary>
    ''' True while focus is in the grid; Pole_Enter (supplier and subgroup) clears it, Pole_Enter1
    ''' (grid) sets it, and MozePreviewNavig reads it.
    ''' </summary>
    Dim bGridAktiven As Boolean = False
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private grboxOsn As New System.Windows.Forms.GroupBox

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Returns False, blocking the base form's preview navigation, only while bGridAktiven is set;
    ''' entering a date field does not reset the flag, so moving from the grid to a date field keeps
    ''' navigation blocked.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function


    ''' <summary>
    ''' Default period: the start date comes from DatVre.PrvDatumGod applied to the current moment,
    ''' and the end date lies 30 days after today.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        txtDatOd.Value = DatVre.PrvDatumGod(Now())
        txtDatDo.Value = Date.Today.AddDays(30)

        ForsirajNajlevo()
        Me.ActiveControl = txtDobavuvac
    End Sub

    ''' <summary>
    ''' Returns the screen to its empty state and puts focus on the supplier box when it is visible
    ''' and enabled.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        OdnovoPolinja()

        If txtDobavuvac.Visible And txtDobavuvac.Enabled Then Me.ActiveControl = txtDobavuvac
    End Sub

    ''' <summary>
    ''' Clears only supplier and subgroup with their names; the two dates keep their values, and
    ''' SetVlegovVoIgra(False) follows the emptying of the grid.
    ''' </summary>
    Private Sub OdnovoPolinja()
        txtDobavuvac.Text = ""
        lblImeDobavuvac.Text = ""
        txtPodgrupa.Text = ""
        lblImePodgrupa.Text = ""

        pnlIzv.Izbrisi()
        SetVlegovVoIgra(False)
    End Sub
#End Region

    '********************************************************************
    '*************************** VCITUVANJE *****************************
    '********************************************************************
#Region " Vcituvanje "
    ''' <summary>
    ''' Runs sp_AnalizaNaNaracki on the inherited connection cn and hands the open reader back
    ''' through sqlRead; returns True when ExecuteReader succeeded, otherwise shows the error,
    ''' closes any reader and returns False. The grid is emptied first, so even a failed run leaves
    ''' it blank.
    ''' </summary>
    Private Function ProcitajOdBaza(ByRef sqlRead As SqlDataReader) As Boolean
        pnlIzv.Izbrisi()

        ProcitajOdBaza = True
        Try
            Dim MyC As New SqlClient.SqlCommand
            Const sqlK As String = "sp_AnalizaNaNaracki"
            With MyC
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .CommandText = sqlK

                ' A blank supplier or subgroup is sent as DBNull rather than as an empty string.
                If txtDobavuvac.Text.Trim = "" Then
                    .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Kto", txtDobavuvac.Text.Trim))
                End If

                If txtPodgrupa.Text.Trim = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Podg", txtPodgrupa.Text.Trim))
                End If

                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatDo.Value))

                ' RoNarZal goes as a string to both unit parameters, while the document codes are
                ' converted with Konv.ObjVoInt.
                .Parameters.Add(New SqlParameter("@KoiOE_Prod", RoNarZal))
                .Parameters.Add(New SqlParameter("@KoiOE_Zal", RoNarZal))
                .Parameters.Add(New SqlParameter("@Sifra_OE_Nar", Konv.ObjVoInt(RoNarOe)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok_Priem", Konv.ObjVoInt(RoSifOePriem)))
                .Parameters.Add(New SqlParameter("@Sifra_Nar", Konv.ObjVoInt(RoNarDok)))

                .Parameters.Add(New SqlParameter("@Podred", "S"))

                sqlRead = .ExecuteReader()
            End With
        Catch ex As Exception
            ProcitajOdBaza = False
            MsgBox(ex.Message)
        End Try

        If Not ProcitajOdBaza Then
            Try
                If sqlRead IsNot Nothing Then sqlRead.Close()
            Catch
            End Try
            Return False
        End If
    End Function


    ''' <summary>
    ''' Loads the grid for the current filters; when supplier and subgroup are both blank it returns
    ''' at once and leaves the grid as it was, so at least one of them is required.
    ''' </summary>
    Private Sub DodeliMatStavki()
        If txtDobavuvac.Text.Trim = "" AndAlso txtPodgrupa.Text.Trim = "" Then Exit Sub

        ' The reading message is shown and DoEvents lets it paint before the query, bounded by
        ' TekOpc.TimeOutGolem, holds the UI thread.
        PorakaCitam.Javi()
        System.Windows.Forms.Application.DoEvents()
        Dim Cit As SqlDataReader
        Dim ProcOk As Boolean = ProcitajOdBaza(Cit)
        PorakaCitam.Brisi()
        If Not ProcOk Then Exit Sub

        ' SetVlegovVoIgra(True) is called once the query has succeeded, before any row is read.
        SetVlegovVoIgra(True)
        Dim TekRed As DataRow
        Dim BrRed As Integer
        Try
            BrRed = -1
            With Cit
                ' BrRed counts from zero and each index goes to PostaviNestabilno before its row
                ' is added, e.g. the third reader row gets index 2; Naracka is not copied and
                ' stays null.
                While .Read
                    BrRed += 1
                    pnlIzv.PostaviNestabilno(BrRed)

                    TekRed = TekTabela.NewRow
                    TekTabela.Rows.Add(TekRed)

                    TekRed("Sifra_Art") = Konv.ObjVoStr(.Item("Sifra_Art"))
                    TekRed("ImeArt") = Konv.ObjVoStr(.Item("ImeArt"))
                    TekRed("EdMera") = Konv.ObjVoStr(.Item("EdMera"))

                    TekRed("Zaliha") = Konv.ObjVoDec(.Item("Zaliha"))
                    TekRed("Prodazba") = Konv.ObjVoDec(.Item("Prodazba"))
                    TekRed("KolPoslPriem") = Konv.ObjVoDec(.Item("KolPoslPriem"))
                    TekRed("DatPoslPriem") = Konv.ObjVoDate(.Item("DatPoslPriem"))
                    TekRed("KolPoslNar") = Konv.ObjVoDec(.Item("KolPoslNar"))
                    TekRed("DatPoslNar") = Konv.ObjVoDate(.Item("DatPoslNar"))
                    TekRed("Realiziran") = Konv.ObjVoStr(.Item("Realiziran"))
                    TekRed("ImaKomerc") = Konv.ObjVoDec(.Item("ImaKomerc"))
                    TekRed("ImaBroevi") = Konv.ObjVoDec(.Item("ImaBroevi"))
                End While
                .Close()

                ' An empty result still leaves one blank grid row through DodajPrazenRed.
                If TekTabela.Rows.Count < 1 Then pnlIzv.DodajPrazenRed()
            End With
        Catch ex As Exception
            ' On a read error the message is shown and the reader closed; rows already added stay
            ' in the grid.
            ProcOk = False
            MsgBox(ex.Message)
            Try
                If Cit IsNot Nothing Then Cit.Close()
            Catch ex2 As Exception
            End Try
        End Try
    End Sub
#End Region

    '***************************************************************************
    '********************************* PREBARUVANJA ****************************
    '***************************************************************************
#Region " Prebaruvanja "

    ''' <summary>
    ''' Cell-exit callback given to PostTekRep; with an empty body, leaving a cell triggers nothing
    ''' on this form.
    ''' </summary>
    Private Sub IzlezOdPole(ByVal DataRedica As DataRow, ByVal ImePole As String, ByVal VrednostNaPoleto As String)
    End Sub

    Private Function SumaRed(ByVal EveRedica As DataRow) As Decimal
        With EveRedica
            Return Konv.ObjVoDec(.Item("plan1"))
        End With
    End Function

    ''' <summary>
    ''' Key callback from the grid; F7 redraws the grid through CistoRefresh.
    ''' </summary>
    Private Sub SprovediFunk(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String, ByVal MojKey As System.Windows.Forms.Keys, ByVal EveVrednost As String, ByVal EveRedica As DataRow)
        If MojKey = Keys.F7 Then
            CistoRefresh()
        ElseIf MojKey = Keys.F5 Then
            If ImeNaPoleto.ToLower.StartsWith("plan") Then
                With EveRedica
                    .Item("plan1") = Konv.TxtVoDec(EveVrednost)
                End With
            End If
        End If
    End Sub
#End Region

    '***************************************************************************
    '********************************** PROVERKI  ******************************
    '***************************************************************************
#Region " Proverki "

    ''' <summary>
    ''' Called by the base form before confirmation; ProveriStavki returns True, so this only
    ''' refreshes the grid and never blocks saving.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim ProvOk As Boolean = ProveriStavki()
        RefreshJavi()
        Return ProvOk
    End Function

    Private Function ProveriStavki() As Boolean
        Return True
    End Function


#End Region

#Region " Izlez Od Poleto "
    Private Sub txtDobavuvac_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDobavuvac.Validated
    End Sub

    Private Sub txtPodgrupa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodgrupa.Validated
    End Sub

    Private Sub txtDatOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatOd.Validated
    End Sub
    ''' <summary>
    ''' Leaving the end-date field is what loads the grid; the other Validated handlers have empty
    ''' bodies.
    ''' </summary>
    Private Sub txtDatDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatDo.Validated
        DodeliMatStavki()
    End Sub

#End Region

    ''' <summary>
    ''' Left-menu option keys for this screen; a-potv_narac is also the option NaknadniPotvrdi
    ''' opens.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() {"", "a-anal_narac", "a-sost_narac", "a-potv_narac", "a-pregl_narac", "h-F8p", "h-F11", "h-F12"}
    End Function

#Region " Pecatenje "
    Protected Overrides Sub PecatiTekObjekt()
    End Sub
#End Region

    '*******************************************************************************
    '******************** HANDLERI I FUNKCII POTRESNI ******************************
    '*******************************************************************************
#Region " F7 - Osvezi "

    Private Sub CistoRefresh()
        pnlIzv.Refreshiraj()
    End Sub

#End Region

#Region " Zatvoranje "

    Private Sub MaskSostNarac_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    End Sub

#End Region

    '*******************************************************************************
    '*************************** POTVRDING *****************************************
    '*******************************************************************************
#Region " Potvrding "

    ''' <summary>
    ''' The result is just ZacuvajNar's; the caller's NasaGreska is not filled here, because
    ''' ZacuvajNar passes its own local Greski to Zacuvaj.
    ''' </summary>
    Protected Overrides Function Potvrdi(ByRef NasaGreska As Greski) As Boolean
        Return ZacuvajNar()
    End Function

#End Region

    ''' <summary>
    ''' Both this and the F7 path redraw the grid through Refreshiraj.
    ''' </summary>
    Protected Overrides Sub RefreshJavi()
        pnlIzv.Refreshiraj()
    End Sub

    Protected Overrides Sub FokusirajPrv()
        pnlIzv.Focus()
    End Sub

    ''' <summary>
    ''' Builds and saves one new order from the grid, skipping rows with a blank article code or a
    ''' Naracka of zero or less; returns True only when Zacuvaj succeeded.
    ''' </summary>
    Private Function ZacuvajNar() As Boolean
        Dim RedProdDok As Integer
        Dim RedoviNar As Integer
        Dim RedBroj As Integer

        Dim NovaNarDok As New BazaNaracki
        Dim NStavki() As StaNaracki
        Dim Kolic As Decimal
        Dim NasaGreska As Greski

        Dim ZacOk As Boolean = False
        Try
            RedoviNar = TekTabela.Rows.Count
            RedProdDok = -1
            ' Starts with 21 slots (0..20); RedoviNar doubles as the growth target.
            ReDim NStavki(20)

            Dim TekRed As DataRow
            Dim ZemiSif As String
            Dim ZemiKol As Decimal

            For RedBroj = 0 To RedoviNar - 1
                TekRed = TekTabela.Rows.Item(RedBroj)

                With TekRed
                    Dim VaziZa As Boolean = True

                    ZemiSif = Konv.ObjVoStr(.Item("Sifra_Art")).Trim
                    ZemiKol = Konv.ObjVoDec(.Item("Naracka"))

                    If ZemiSif = "" OrElse (ZemiKol <= 0) Then
                        VaziZa = False
                    End If

                    If VaziZa Then
                        RedProdDok += 1
                        ' Growth example: with 30 grid rows, the 22nd valid line makes RedProdDok
                        ' 21 > 20, so RedoviNar becomes 80 and the array 0..80; since RedoviNar
                        ' starts at the row count and only grows, one resize covers all remaining
                        ' rows.
                        If RedProdDok > UBound(NStavki) Then
                            RedoviNar += 50
                            ReDim Preserve NStavki(RedoviNar)
                        End If

                        With NStavki(RedProdDok)
                            .STSifra_Art = ZemiSif
                            .STKolic = ZemiKol

                        End With
                    End If
                End With
            Next

            ' Trims to the lines actually filled; with no valid line RedProdDok is -1 and the
            ' array becomes empty.
            ReDim Preserve NStavki(RedProdDok)

            With NovaNarDok
                ' Odnovo runs first so the header below is written on a cleared document; Sifra_oe
                ' must be set before SrediStavki reads it.
                .Odnovo()
                .ForsNov = True
                .Sifra_oe = RoNarOe
                .Sifra_Nar = RoNarDok
                ' SledenBroj is read after Sifra_oe and Sifra_Nar have been assigned.
                .Broj_Nar = .SledenBroj
                .Datum_dok = Date.Today
                .Identif_Br = ""
                ' The supplier code becomes Sifra_Kup; with only a subgroup filter it is saved
                ' blank.
                .Sifra_Kup = txtDobavuvac.Text.Trim
                .Sifra_Obj = ""
                .Uces = 0
                .Rok = 0
                .Sifra_Pat = ""
                .DanDokCena = "N"
                .DanMagCena = "N"
                .CenaIznos = ""
                .StatNar = "N"

                ReDim Preserve NStavki(RedProdDok)
                ' Stavki and totals are set only if every line was priced; if SrediStavki fails
                ' nothing is saved and ZacOk stays False with no message here. With no lines
                ' SrediStavki loops zero times and returns True, so the empty case reaches the
                ' no-quantity message below.
                If SrediStavki(NStavki, .Sifra_oe) Then
                    .Stavki = NStavki

                    .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")

                    If RedProdDok < 0 Then
                        MsgBox("Nema niedna naracana kolicina")
                        ZacOk = False
                    ElseIf .Zacuvaj(NasaGreska) Then
                        ZacOk = True
                        Msg.Por("vnesena-nar-br", UnvFormat.OeDokBroj(NovaNarDok.Sifra_oe, NovaNarDok.Sifra_Nar, NovaNarDok.Broj_Nar))
                        ' Kept so NaknadniPotvrdi can open the confirmation option for this order.
                        RoPoslBroj = NovaNarDok.Broj_Nar
                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        Return ZacOk
    End Function

    ''' <summary>
    ''' Asks through Msg.Norrelor with Da as the default and, on yes, opens a-potv_narac with the
    ''' last saved number.
    ''' </summary>
    Protected Overrides Sub NaknadniPotvrdi()
        If Msg.Norrelor("prodolzi-nar", DaNe.Da) Then
            MeniAktSite.MeniAkt("a-potv_narac", RoPoslBroj)
        End If
    End Sub

    ''' <summary>
    ''' Fills each line from the article lookup: name, unit, tariff and base value from
    ''' UnvMater.NajdiCeniITar, document price from the last import price, line number from position
    ''' (index 0 gets 1). Stops at the first article the lookup rejects and returns False, leaving
    ''' later lines unfilled. Stavki is ByVal, but only the array reference is copied, so the writes
    ''' reach the caller's array.
    ''' </summary>
    Private Shared Function SrediStavki(ByVal Stavki() As StaNaracki, ByVal wSifOe As String) As Boolean
        SrediStavki = True

        Dim TekRed As Integer
        For TekRed = 0 To UBound(Stavki)
            With Stavki(TekRed)
                Dim TTT As String
                Dim PTT As String = ""
                Dim K As String, ImeMat As String, kDan As Decimal
                Dim DoK As String, MaK As Decimal
                Dim DokDate As String, TikTak As String

                Dim wKolST As Decimal
                ' wKolST is never assigned before this call, so the lookup receives a zero
                ' quantity.
                Dim StavkaMatOk As Boolean = UnvMater.NajdiCeniITar(wSifOe, .STSifra_Art, wKolST, K, kDan, ImeMat, DoK, PTT)
                If Not StavkaMatOk Then
                    SrediStavki = False
                    Exit For
                End If

                .STImeArt = ImeMat
                .STSEdmera = DoK
                .STRBr = TekRed + 1
                .STPTar = K
                .STPOsn = kDan
                ' STPOsnPren starts equal to STPOsn.
                .STPOsnPren = .STPOsn

                .STDokCena = UnvMater.NajdiPoslUvozCena(.STSifra_Art)
                .STMagCena = 0
                .STUces = 0
                .STDanDokCena = "N"
                .STDanMagCena = "N"
                .STCenaIznos = "N"
                .STImeMat = ""
                .STEdMera = ""

                .STNarIdOdNar = 0
                .STKutijaBr = ""
                .STLokacija = ""
                .STKontrSer = ""
                .STPaketi = 0
            End With
        Next
    End Function

#Region " MoznosTopLevelSnimanje "
#End Region

End Class
