' Builds a consolidated order, plus one order per organizational unit, from the source orders
' matched by the filter fields on this form. On run, CistoKnizi validates the fields and asks
' sp_SM_Konsol_KoiOrgEd for the unit codes. Podg_1_Konsol then builds an unsaved per-unit order
' for each code from sp_SM_KonsolNarac rows. Next CistoKnizi reads the rows for the whole filter
' into one consolidated order. It saves that order and every per-unit order, links them to their
' source orders and to each other, and commits once. ParamKonsolNar gives all four stored
' procedures the same parameter set, so they select the same source orders.
Option Strict Off
Option Explicit On 
Imports System.Data.SqlClient
Public Class ObrSMKonsolNar
    Inherits WTrgP.ObrOpst
    ''' <summary>
    ''' Only txtVoOrgEd is given this provider; every other lookup gets Nothing in its place.
    ''' </summary>
    Private GreskaProv As New ErrorProvider ''namena e da se kontrolira zosto ovie polinja ne se validni dokolku se opraznuvaat
    Dim lblOrgEd As New System.Windows.Forms.Label
    Dim lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 3, lblImeOrgEd, Nothing, True)
    Dim lblSifNar As New System.Windows.Forms.Label
    Dim lblImeSifNar As New System.Windows.Forms.Label
    Private WithEvents txtSifNar As New WTrgP.TugaSifra("TipNarac", 3, lblImeSifNar, Nothing)
    Dim lblSifNar2 As New System.Windows.Forms.Label
    Dim lblImeSifNar2 As New System.Windows.Forms.Label
    Private WithEvents txtSifNar2 As New WTrgP.TugaSifra("TipNarac", 3, lblImeSifNar2, Nothing)
    Dim lblBrDokOd As New System.Windows.Forms.Label
    Private WithEvents txtBrDokOd As New WTrgP.NumTextBox(True)
    Private WithEvents txtBrDokDo As New WTrgP.NumTextBox(True)
    Dim lblDatOd As New System.Windows.Forms.Label
    Private WithEvents txtDatOd As New WTrgP.DatumTextBox
    Private WithEvents txtDatDo As New WTrgP.DatumTextBox
    Dim lblKomint As New System.Windows.Forms.Label
    Dim lblImeKomint As New System.Windows.Forms.Label
    ''' <summary>
    ''' Supplier (komintent) code, width 6; it is both a filter and the Sifra_Kup written on every
    ''' created order.
    ''' </summary>
    Private WithEvents txtKomint As New WTrgP.TugaSifra("Komint", 6, lblImeKomint, Nothing)
    Dim lblVoOrgEd As New System.Windows.Forms.Label
    Dim lblVoImeOrgEd As New System.Windows.Forms.Label
    ''' <summary>
    ''' Unit that receives the consolidated order; per-unit orders keep the code of their own unit
    ''' instead.
    ''' </summary>
    Private WithEvents txtVoOrgEd As New WTrgP.TugaSifra("OrgEd", 3, lblVoImeOrgEd, GreskaProv, True)
    Dim lblVoSifNar As New System.Windows.Forms.Label
    Dim lblVoImeSifNar As New System.Windows.Forms.Label
    ''' <summary>
    ''' Order type of the consolidated order.
    ''' </summary>
    Private WithEvents txtVoSifNar As New WTrgP.TugaSifra("TipNarac", 3, lblVoImeSifNar, Nothing)
    Dim lblVoSifNar2 As New System.Windows.Forms.Label
    Dim lblVoImeSifNar2 As New System.Windows.Forms.Label
    ''' <summary>
    ''' Order type given to each per-unit order built in Podg_1_Konsol.
    ''' </summary>
    Private WithEvents txtVoSifNar2 As New WTrgP.TugaSifra("TipNarac", 3, lblVoImeSifNar2, Nothing)


    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub
    Protected Overrides Function ImeObrabotka() As String
        'na izlezniot obrazec pojavi go imeto od menito
        ImeObrabotka = ""
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        ImaDodOpc = False
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        DaliMozePak = True
    End Function

    Protected Overrides Sub NacrtajEkran()
        OpstiPodatociForma("meni-rpopis", 430, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(Me.pnlLev)
        NovBezGroup()

        ' Each source field is placed in the order in which it appears on screen; the target
        ' fields come after the NadoluTekMe gap.
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        ''GREDA ZA VNESOT NA PODATOCI 
        DodPoleOpisMe("m-SifNar", 3, lblSifNar, txtSifNar, lblImeSifNar, 20)
        DodPoleOpisMe("m-SifNar", 3, lblSifNar2, txtSifNar2, lblImeSifNar2, 20)
        DodPoleMe("datum", 8, lblDatOd, txtDatOd)
        ' Puts the end date to the right of the start date, on the same row and under one label.
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)
        NadoluTekMe(1)
        DodPoleOpisMe("m-dobavuvac", 6, lblKomint, txtKomint, lblImeKomint, 10)

        NadoluTekMe(1)
        DodPoleOpisMe("p-OE-konsol", 3, lblVoOrgEd, txtVoOrgEd, lblVoImeOrgEd, 10)

        DodPoleOpisMe("m-SifNar-konsol", 3, lblVoSifNar, txtVoSifNar, lblVoImeSifNar, 20)
        DodPoleOpisMe("m-SifNar-konsol", 3, lblVoSifNar2, txtVoSifNar2, lblVoImeSifNar2, 20)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        'pocvetno vrednosti na promenlivi
        txtSifNar.Text = "21"
        lblImeSifNar.Text = BazaTipNar.DajIme(txtSifNar.Text)
        txtSifNar.Enabled = False
        txtSifNar2.Text = "20"
        lblImeSifNar2.Text = BazaTipNar.DajIme(txtSifNar2.Text)
        txtSifNar2.Enabled = False
        txtVoSifNar.Text = "22"
        lblVoImeSifNar.Text = BazaTipNar.DajIme(txtVoSifNar.Text)
        txtVoSifNar.Enabled = False
        txtVoSifNar2.Text = "23"
        lblVoImeSifNar2.Text = BazaTipNar.DajIme(txtVoSifNar2.Text)
        txtVoSifNar2.Enabled = False
        txtVoOrgEd.Text = "101"
        lblVoImeOrgEd.Text = BazaOrgEd.ImeDaj(txtVoOrgEd.Text)
        txtVoOrgEd.Enabled = False
        Me.TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)
        ' Appends the resource words for from and to, so one label covers both range fields.
        lblBrDokOd.Text &= " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")
        lblDatOd.Text &= " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")
        ' Day and month are both 01, so the date string parses the same under either day/month
        ' order; txtDatDo is left at its own default.
        txtDatOd.Value = Convert.ToDateTime("01/01/" & Convert.ToString(Year(Date.Today)))
        Me.ActiveControl = txtDatOd
    End Sub
    ''' <summary>
    ''' Copies the start number into an empty or non-positive end number, so entering only 15 gives
    ''' the range 15–15. A positive end number is never overwritten.
    ''' </summary>
    Private Sub txtBrDokOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDokOd.Validated
        'brDokOd mora da bide ista ili pomala od brDokDo
        If Konv.TxtVoInt(txtBrDokDo.Text) < 1 AndAlso Konv.TxtVoInt(txtBrDokOd.Text) > 0 Then
            txtBrDokDo.Text = txtBrDokOd.Text
        End If
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 570
    End Function
    Protected Overrides Sub IzvrsiObrabotka()
        ' CistoKnizi reports its outcome only through message boxes, so focus moves to cmdKraj
        ' whether the run succeeded or stopped early.
        CistoKnizi()
        Me.ActiveControl = cmdKraj
    End Sub

    Private Sub CistoKnizi()
        Dim acOrgEd() As String
        Dim cmdNar As New SqlClient.SqlCommand
        Dim StavkiTmp As StaNaracki()
        Dim readerNar As SqlDataReader
        Dim SqlTrans As SqlTransaction
        Dim MojGreska As Greski
        Dim PorakaRabExc As String
        Dim MojNar As BazaNaracki
        Dim MojNarPoed() As BazaNaracki

        TekstPoraki.Text = ""


        ' txtSifNar2 is not checked because ParamKonsolNar simply omits @Sifra_Nar2 when it is
        ' blank.
        If txtSifNar.Text.Trim = "" Then
            MsgBox("VNESETE TIP NA NAR.")
            Exit Sub
        End If
        If txtVoSifNar.Text.Trim = "" OrElse txtVoSifNar2.Text.Trim = "" Then
            MsgBox("VNESETE TIP NA NAR. VO KOJA SE KONSOLIDIRA")
            Exit Sub
        End If
        If txtVoOrgEd.Text.Trim = "" Then
            MsgBox("VNESETE ORG ED. VO KOJA SE KONSOLIDIRA")
            Exit Sub
        End If
        ' A supplier that converts to zero or less counts as missing, the same as a blank one.
        If txtKomint.Text.Trim = "" OrElse Konv.TxtVoInt(txtKomint.Text.Trim) <= 0 Then
            Msg.Kazi("ne-vnesen-dob")
            Exit Sub
        End If

        ''1. Se zema preku stored procedure 
        '' 1.1. site podredeni org edinici so koi e zadadena konsolidacija
        If Not OdrOrgEd(acOrgEd) Then Exit Sub

        ''1.2 Ja zema prethodnata tabela za orgedinici i za sekoja OE ja polni tabelata BazaNarcki
        ''      koja racno ke bide staven od strana na korisnikot a od koja se preneseni voedniot zbir
        If Not PodgPoedKonsol(acOrgEd, MojNarPoed) Then Exit Sub

        ''ostatok od stranata ima razlika vo odnos na obicen formation.  Pr nekoi broevi se od baza a ne samo od forma 

        '3. Se zema preku stored procedure

        Dim i As Integer
        ' ReDim with 1000 gives 1001 slots, indexes 0 to 1000.
        Dim k As Integer = 1000 ''inicijalno ke barame 1000 stavki
        ReDim StavkiTmp(k)
        i = -1
        Try
            With cmdNar
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem()
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_KonsolNarac"
                .Parameters.Clear()
                ParamKonsolNar(cmdNar, txtOrgEd.Text)
                readerNar = .ExecuteReader
            End With


            With readerNar
                While .Read
                    i += 1
                    ' The array doubles when the index passes its upper bound: row 1002 gives i =
                    ' 1001, which is above 1000, so the bound becomes 2000.
                    If i > k Then

                        k = k * 2
                        ReDim Preserve StavkiTmp(k)
                    End If
                    With StavkiTmp(i)
                        .STSifra_Art = Konv.ObjVoStr(readerNar.Item("Sifra_Art"))
                        .STImeArt = Konv.ObjVoStr(readerNar.Item("Sifra_Art"))
                        .STSEdmera = Konv.ObjVoStr(readerNar.Item("EdMera"))
                        ' Line numbers are one-based, while i is zero-based.
                        .STRBr = i + 1
                        .STKolic = Konv.ObjVoDec(readerNar.Item("Kolicina"))
                        .STPTar = Konv.ObjVoStr(readerNar.Item("Sifra_Tar"))
                        .STPOsn = Konv.ObjVoDec(readerNar.Item("ProcOsn"))
                        ' The transferred base percentage starts equal to the percentage read from
                        ' the row.
                        .STPOsnPren = .STPOsn
                        .STDokCena = Konv.ObjVoDec(readerNar.Item("FaktCena"))
                        .STUces = Konv.ObjVoDec(readerNar.Item("Rabat"))
                        .STMagCena = Konv.ObjVoDec(readerNar.Item("ProdCena"))

                        .STDanDokCena = "N"   'Da za cenata so pdv ili Ne za cenata bez PDV
                        .STDanMagCena = "D" ' Da za magacinska cena so pdv ili Ne za magacinska cena bez PDV
                        .STCenaIznos = "N"

                        .STImeMat = ""
                        .STEdMera = ""
                        .STKontrSer = ""
                    End With ''stavki tmp

                End While

                .Close()
            End With ''datareader
            ' Trims the array to exactly i + 1 items; with no rows, i stays -1 and the array
            ' becomes empty.
            ReDim Preserve StavkiTmp(i)
        Catch ex As Exception
            ' readerNar may be Nothing if ExecuteReader itself failed; the inner Try swallows any
            ' Close error so the original message is the one shown.
            Try
                readerNar.Close()
            Catch exc As Exception

            End Try
            MsgBox(ex.Message)
            Exit Sub
        End Try


        ' With no matching rows, nothing has been saved yet, so stopping here leaves the database
        ' unchanged.
        If i < 0 Then
            MsgBox("Nema takvi naracki")
            Exit Sub
        End If

        MojNar = New BazaNaracki
        With MojNar
            .Odnovo()
            .ForsNov = True
            .Sifra_oe = txtVoOrgEd.Text.Trim
            .Sifra_Nar = txtVoSifNar.Text.Trim
            ' The number is taken before the transaction starts, from the unit and type set just
            ' above, so those two must be set first.
            Dim BrNar As String = .SledenBroj()
            .Broj_Nar = BrNar
            .Datum_dok = DatVre.DatumNaServerot(True)
            .Identif_Br = ""
            .Sifra_Kup = txtKomint.Text
            .DanDokCena = "N"
            .DanMagCena = "D"
            .CenaIznos = ""
            .Stavki = StavkiTmp
            ' Totals are computed with the same price flags stored on the order, so header and
            ' items agree.
            .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")
            Dim OK As Boolean = True
            Try
                ' The consolidated order, its links, every per-unit order and every link record
                ' all use this one transaction, so they are committed or rolled back together.
                SqlTrans = cn.BeginTransaction
                If Not .Zacuvaj(MojGreska, SqlTrans) Then
                    PorakaRabExc = MojGreska.Poraka
                    OK = False
                End If
                If OK Then
                    ' Marks the source orders matched by the full filter as consolidated into the
                    ' new order's NarID, which exists only after Zacuvaj.
                    OK = VrziNarackiKonsol(SqlTrans, MojNar.NarID, PorakaRabExc)
                End If

                If Not OK Then
                    SqlTrans.Rollback()
                    If PorakaRabExc <> "" Then
                        MsgBox(PorakaRabExc)
                    End If
                    Exit Sub
                End If

                Dim MojDokNarVrski As BazaTenokSmDokNarVrski.DokNarVrski
                Dim m As Integer
                ' The loop stops at the first failing save or link and keeps its message in
                ' PorakaRabExc for the rollback branch.
                For m = 0 To MojNarPoed.Length - 1

                    If Not MojNarPoed(m).Zacuvaj(MojGreska, SqlTrans) Then
                        PorakaRabExc = MojGreska.Poraka
                        OK = False
                        Exit For
                    End If
                    ' Links only the source orders of this unit, because wOrgEd replaces txtOrgEd
                    ' in the filter.
                    OK = VrziNarackiKonsolPoed(SqlTrans, MojNarPoed(m).NarID, MojNarPoed(m).Sifra_oe, PorakaRabExc)
                    If Not OK Then Exit For

                    ' Records the consolidated order as the original and the per-unit order as the
                    ' realization; both document ids are 0 because only orders are linked.
                    MojDokNarVrski.TipVrska = "VIRT_POED_ZB"
                    MojDokNarVrski.DokrID_Orig = 0
                    MojDokNarVrski.NarID_Orig = MojNar.NarID
                    MojDokNarVrski.DokrID_Real = 0
                    MojDokNarVrski.NarID_Real = MojNarPoed(m).NarID

                    MojDokNarVrski.Realiziran = "V"

                    OK = BazaTenokSmDokNarVrski.ZacuvajDokNarVrski(MojDokNarVrski, SqlTrans, PorakaRabExc)
                    If Not OK Then Exit For
                Next

                ' Any failure rolls back everything, including the consolidated order saved before
                ' the loop.
                If Not OK Then
                    SqlTrans.Rollback()
                    If PorakaRabExc <> "" Then
                        MsgBox(PorakaRabExc)
                    End If
                    Exit Sub
                Else
                    SqlTrans.Commit()

                    MsgBox("Formirana naracka " & UnvFormat.OeDokBroj(MojNar.Sifra_oe, MojNar.Sifra_Nar, MojNar.Broj_Nar))
                End If
                ' Printing happens only after commit and covers just the consolidated order;
                ' BroevIzl starts at 1, and Izbor.Opcii may replace it.
                Dim BroevIzl As Integer = 1
                If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", BroevIzl) AndAlso BroevIzl > 0 Then
                    IzvMater.Naracka("E", MojNar.Sifra_oe, MojNar.Sifra_Nar, MojNar.Broj_Nar, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)

                End If

            Catch ex As Exception
                ' The Rollback is wrapped in its own Try because the transaction may already be
                ' committed or closed when an exception reaches this point.
                Try
                    SqlTrans.Rollback()
                Catch exRoll As Exception

                End Try
                If PorakaRabExc <> "" Then
                    MsgBox(PorakaRabExc)
                End If
                MsgBox(ex.Message)

            End Try

        End With

    End Sub
    ''' <summary>
    ''' Adds the filter parameters shared by all four procedures; wSifOe lets the per-unit calls
    ''' swap in a single unit. Numbers below 1 send DBNull, so 0 or a blank box means no bound. Both
    ''' dates are always sent.
    ''' </summary>
    Private Sub ParamKonsolNar(ByVal cmdNar As SqlClient.SqlCommand, ByVal wSifOe As String)
        With cmdNar
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(wSifOe = "", DBNull.Value, wSifOe)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", txtSifNar.Text))
            If txtSifNar2.Text.Trim <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar2", txtSifNar2.Text))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(txtKomint.Text = "", DBNull.Value, txtKomint.Text)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar_Od", IIf(Konv.TxtVoInt(txtBrDokOd.Text) < 1, DBNull.Value, txtBrDokOd.Text)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar_Do", IIf(Konv.TxtVoInt(txtBrDokDo.Text) < 1, DBNull.Value, txtBrDokDo.Text)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", txtDatOd.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", txtDatDo.Value))
        End With  ''cmdNar
    End Sub

    ''' <summary>
    ''' Returns False with the error text in wPoraka instead of throwing, so the caller can decide
    ''' to roll back. It has to run inside EdnaTrans, because the consolidated order it references
    ''' is not committed yet.
    ''' </summary>
    Private Function VrziNarackiKonsol(ByVal EdnaTrans As SqlTransaction, ByVal wNarId_Konsol As Integer, ByRef wPoraka As String) As Boolean
        Dim wOk As Boolean = False

        Dim cmdNar As New SqlClient.SqlCommand
        Try
            With cmdNar
                .Connection = cn
                .Transaction = EdnaTrans
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_NarKonsolNar"
                .Parameters.Clear()
                ParamKonsolNar(cmdNar, txtOrgEd.Text)
                .Parameters.Add(New SqlClient.SqlParameter("@NarID_Konsol", wNarId_Konsol))

                .ExecuteNonQuery()
                wOk = True
            End With ''cmdNar

        Catch ex As Exception
            wPoraka = ex.Message

        End Try

        Return wOk
    End Function
    ''' <summary>
    ''' Same as VrziNarackiKonsol, but the filter is limited to wOrgEd, so each source order is
    ''' linked only to the per-unit order of its own unit.
    ''' </summary>
    Private Function VrziNarackiKonsolPoed(ByVal EdnaTrans As SqlTransaction, ByVal wNarId_Konsol As Integer, ByVal wOrgEd As String, ByRef wPoraka As String) As Boolean
        Dim wOk As Boolean = False

        Dim cmdNar As New SqlClient.SqlCommand

        Try
            With cmdNar
                .Connection = cn
                .Transaction = EdnaTrans
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_NarKonsolNarPoed"
                .Parameters.Clear()
                ParamKonsolNar(cmdNar, wOrgEd)
                .Parameters.Add(New SqlClient.SqlParameter("@NarID_Konsol", wNarId_Konsol))
                .ExecuteNonQuery()
                wOk = True
            End With ''cmdNar

        Catch ex As Exception
            wPoraka = ex.Message
        End Try

        Return wOk
    End Function
    ''' <summary>
    ''' Fills acOrg with the Sifra_Oe values returned for the current filter. It returns True with
    ''' an empty array when there are no rows, and False after showing the error message.
    ''' </summary>
    Private Function OdrOrgEd(ByRef acOrg As String()) As Boolean
        Dim wOk As Boolean = False
        Dim cmdNar As New SqlClient.SqlCommand

        Dim reader As SqlDataReader
        Dim i As Integer
        ' Starts with 101 slots and doubles the upper bound when needed, as in CistoKnizi; the
        ' result is trimmed to the rows actually read.
        Dim j As Integer = 100
        ReDim acOrg(j)
        i = -1
        Try
            With cmdNar
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_Konsol_KoiOrgEd"
                .Parameters.Clear()
                ParamKonsolNar(cmdNar, txtOrgEd.Text)
                reader = .ExecuteReader
            End With ''cmdNar
            With reader
                While .Read
                    i = i + 1
                    If i > j Then
                        j = j * 2
                        ReDim Preserve acOrg(j)
                    End If
                    acOrg(i) = Konv.ObjVoStr(reader.Item("Sifra_Oe"))

                End While
                .Close()
            End With ''reader
            ReDim Preserve acOrg(i)
            wOk = True
        Catch ex As Exception
            Try
                reader.Close()
            Catch exInner As Exception
            End Try
            MsgBox(ex.Message)
        End Try


        Return wOk
    End Function
    ''' <summary>
    ''' Allocates one order per unit code, in the same index order as acOrgEd. It returns False at
    ''' the first unit that fails, and the orders after that one stay unprepared.
    ''' </summary>
    Private Function PodgPoedKonsol(ByVal acOrgEd As String(), ByRef MojNarPoed As BazaNaracki()) As Boolean
        Dim Br1 As Integer
        Dim BrMax As Integer


        BrMax = acOrgEd.Length
        ReDim MojNarPoed(BrMax - 1)

        For Br1 = 0 To BrMax - 1
            Dim MojNar1 As New BazaNaracki
            MojNarPoed(Br1) = MojNar1
            If Not Podg_1_Konsol(acOrgEd(Br1), MojNar1) Then Return False
        Next Br1
        Return True

    End Function

    ''' <summary>
    ''' Reads the same procedure as the consolidated read, but filtered to wOrgEd. It fills MojNar1
    ''' in place, so the entry already stored in the caller's array receives the data. The order is
    ''' not saved here.
    ''' </summary>
    Private Function Podg_1_Konsol(ByVal wOrgEd As String, ByVal MojNar1 As BazaNaracki) As Boolean
        Dim StavkiTmp As StaNaracki()
        Dim cmd As New SqlClient.SqlCommand
        Dim reader As SqlDataReader
        Dim wBrDok As String
        Dim i As Integer
        Dim j As Integer = 1000 ''inicijalno ke barame 1000 stavki
        ReDim StavkiTmp(j)


        i = -1
        Try
            With cmd
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem()
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_KonsolNarac"
                .Parameters.Clear()
                ParamKonsolNar(cmd, wOrgEd)

                reader = .ExecuteReader
            End With


            With reader
                While .Read
                    i += 1
                    If i > j Then

                        j = j * 2
                        ReDim Preserve StavkiTmp(j)
                    End If
                    With StavkiTmp(i)
                        .STSifra_Art = Konv.ObjVoStr(reader.Item("Sifra_Art"))
                        .STImeArt = Konv.ObjVoStr(reader.Item("Sifra_Art"))
                        .STSEdmera = Konv.ObjVoStr(reader.Item("EdMera"))
                        .STRBr = i + 1
                        .STKolic = Konv.ObjVoDec(reader.Item("Kolicina"))
                        .STPTar = Konv.ObjVoStr(reader.Item("Sifra_Tar"))
                        .STPOsn = Konv.ObjVoDec(reader.Item("ProcOsn"))
                        .STPOsnPren = .STPOsn
                        .STDokCena = Konv.ObjVoDec(reader.Item("FaktCena"))
                        .STUces = Konv.ObjVoDec(reader.Item("Rabat"))
                        .STMagCena = Konv.ObjVoDec(reader.Item("ProdCena"))

                        .STDanDokCena = "N"   'Da za cenata so pdv ili Ne za cenata bez PDV
                        .STDanMagCena = "D" ' Da za magacinska cena so pdv ili Ne za magacinska cena bez PDV
                        .STCenaIznos = "N"

                        .STImeMat = ""
                        .STEdMera = ""
                        .STKontrSer = ""
                    End With ''stavki tmp

                End While

                .Close()
            End With ''datareader
            ' A unit with no rows ends up with an empty item array, and its order is still
            ' prepared.
            ReDim Preserve StavkiTmp(i)
        Catch ex As Exception
            Try
                reader.Close()
            Catch exInner As Exception

            End Try
            MsgBox(ex.Message)
            Return False
        End Try


        With MojNar1
            .Odnovo()
            .ForsNov = True
            ' The per-unit order belongs to the source unit itself, not to the consolidation
            ' target in txtVoOrgEd.
            .Sifra_oe = wOrgEd
            .Sifra_Nar = txtVoSifNar2.Text.Trim
            ' The number depends on Sifra_oe and Sifra_Nar set just above, so those assignments
            ' must stay before this call.
            wBrDok = .SledenBroj()
            .Broj_Nar = wBrDok
            .Datum_dok = DatVre.DatumNaServerot(True)
            .Identif_Br = ""
            .Sifra_Kup = txtKomint.Text

            .DanDokCena = "N"
            .DanMagCena = "D"
            .CenaIznos = ""
            .Stavki = StavkiTmp
            .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")
        End With
        Return True
    End Function

    Private Structure OeDokBroj
        Dim Sifra_Oe As String
        Dim Sifra_Dok As String
        Dim Broj_Dok As String
    End Structure


End Class
