' Creates new documents from existing ones. IzvrsiObrabotka checks the input with Proverki, then
' calls RasknDokumenti once for the code in txtOrgEd, or once for each code listed by the group in
' txtGrOrgEd. RasknDokumenti reads the candidate documents from sp_Daj_NeBlok_Dok and passes each
' one to Raskn_1_Dok. Raskn_1_Dok reads item rows from sp_SpremiZaRasknKaf and groups them by unit
' and by the sign of the quantity into new document headers, filling BazaDokr and Stavr objects
' through SmestiVoBazaDokr and SmestiVoStavr1Dok. It then saves them in one transaction that also
' marks the source with sp_ZacuvajBlokiranID and links each result to it in DokRaskn.
Imports System.Data.SqlClient

Public Class obrRasknNorm
    Inherits ObrOpst
    Private iGreska As Integer
    ''' <summary>
    ''' Fallback document types for rows with quantity above zero (TipDokPoz) and zero or below
    ''' (TipDokNeg), used when the source row supplies no type of its own; read once in the
    ''' constructor.
    ''' </summary>
    Private TipDokPoz As String
    Private TipDokNeg As String
    ''' <summary>
    ''' First accounts of the two fallback types, refreshed by Proverki on each run; they reach a
    ''' new document only when its fallback type is used.
    ''' </summary>
    Private KontoPoz As String
    Private KontoNeg As String
    ''' <summary>
    ''' Header of one new document to be built: unit, type, account, date and the two price flags
    ''' taken from the first item row that created it.
    ''' </summary>
    Private Structure DokRaskn
        Public Sifra_OE As String
        Public Sifra_Dok As String
        Public Broj_Dok As String
        Public Konto As String
        Public Datum_Dok As Date
        Public DanDokCena As String
        Public DanMagCena As String
    End Structure

    ''' <summary>
    ''' One candidate row from sp_Daj_NeBlok_Dok; non-empty Sifra_Dok_Raskn and Sifra_Dok_RasknNeg
    ''' override TipDokPoz and TipDokNeg for that source document only.
    ''' </summary>
    Private Structure MatDokumenti
        Public DokrID As Integer
        Public sOEDok As String
        Public sSifDok As String
        Public sBrDok As String
        Public sImaDodatna As String
        Public sOEPrim As String
        Public Datum_Dok As Date
        Public Sifra_Dok_Raskn As String
        Public Sifra_Dok_RasknNeg As String
    End Structure
    ''' <summary>
    ''' One item row collected before it is assigned to a header; Sifra_OE and Sifra_Dok form the
    ''' key that SmestiVoStavr1Dok matches against each DokRaskn.
    ''' </summary>
    Private Structure ZaStavr
        Public STRBr As Integer
        Public STVlIzl As String
        Public STSifra_Art As String
        Public STKolic As Decimal
        Public STDokCena As Decimal
        Public STMagCena As Decimal
        Public STNabCena As Decimal
        Public STPOsn As Decimal
        Public STPTar As String
        Public STUces As Decimal
        Public STDanDokCena As String
        Public STDanMagCena As String
        Public STCenaIznos As String
        Public STKod_Danok As String
        Public STTros As String
        Public STImeMat As String
        Public STEdMera As String
        Public STPOsnPren As Decimal
        Public STDobav As String
        Public STKontrSer As String
        Public STKaloProc As Decimal
        Public Sifra_OE As String
        Public Sifra_Dok As String
    End Structure

    ''' <summary>
    ''' Every input control is created before InitializeComponent, and NacrtajEkran later places
    ''' them; txtOrgEd and txtSifDok report to the shared ErrorProvider.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        GreskaProv = New System.Windows.Forms.ErrorProvider
        lblOrgEd = New System.Windows.Forms.Label
        lblImeOrgEd = New System.Windows.Forms.Label
        txtOrgEd = New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
        lblGrOrgEd = New System.Windows.Forms.Label
        lblImeGrOrgEd = New System.Windows.Forms.Label
        txtGrOrgEd = New TugaSifra("GrOrg", 6, lblImeGrOrgEd, True, Nothing, True)
        lblSifDok = New System.Windows.Forms.Label
        lblImeDok = New System.Windows.Forms.Label
        txtSifDok = New TugaSifra("TipDok", 3, lblImeDok, GreskaProv, True)
        lblBrDokOd = New System.Windows.Forms.Label
        txtBrDokOd = New NumTextBox(True)
        txtBrDokDo = New NumTextBox(True)
        lblDatOd = New System.Windows.Forms.Label
        txtDatOd = New DatumTextBox
        txtDatDo = New DatumTextBox
        lblPrazen = New System.Windows.Forms.Label
        lblBrNal = New System.Windows.Forms.Label
        txtBrNal = New NumTextBox(True)
        TipDokPoz = TekParam.ZemiStr("TipDokRasknKafPoz")
        TipDokNeg = TekParam.ZemiStr("TipDokRasknKafNeg")
        InitializeComponent()
    End Sub
    Protected Overrides Function ImeObrabotka() As String
        Return "RASKNI@UVAWE PO NORMATIV"
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-azurdok", TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(Me.pnlLev)

        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGrOrgEd, txtGrOrgEd, lblImeGrOrgEd, 10)
        DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 30)
        DodPoleMe("m-brdok", 8, lblBrDokOd, txtBrDokOd)
        ' The end box of the number range sits to the right of the start box and shares its label;
        ' DrugoLoad later appends the from/to texts to that label.
        DodPoleMeDesnoTxt(1, 8, lblBrDokOd, txtBrDokDo)
        DodPoleMe("datum", 8, lblDatOd, txtDatOd)
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)
        DodLabelaMe("prazen", lblPrazen)
        NovContainer(Me.pnlDesen)
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        lblBrDokOd.Text = lblBrDokOd.Text & " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")

        With Me.TekstPoraki
            .Top += 70
            .Height -= 20
        End With
        txtBrNal.ReadOnly = True

        lblDatOd.Text = lblDatOd.Text & " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")

        ' Default range runs from 1 January of the current year to the day before today; the month
        ' and day are both 01, so either day/month order parses to the same date.
        txtDatOd.Value = Convert.ToDateTime("01/01/" & Convert.ToString(Year(Date.Today)))
        txtDatDo.Value = Date.Today.AddDays(-1)
        Me.ActiveControl = txtOrgEd
        '20.04.2007-shirina forma
        Me.Width += 80
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    ''' <summary>
    ''' Returns False and writes a message to TekstPoraki when the entered type, group or unit is
    ''' not enabled. An empty field skips its check, and a type or group that cannot be loaded
    ''' passes.
    ''' </summary>
    Private Function Proverki() As Boolean
        Dim BT As New BazaTipDok
        Dim Gr As Greski
        Dim BG As BazaGrOrg
        ' A failed load leaves KontoPoz or KontoNeg with the value from an earlier run, or Nothing
        ' on the first run.
        If BT.Podigni(TipDokPoz, PodigniOpcii.Postoecki, Gr) Then KontoPoz = BazaTipDok.PrvoKonto(TipDokPoz)
        If BT.Podigni(TipDokNeg, PodigniOpcii.Postoecki, Gr) Then KontoNeg = BazaTipDok.PrvoKonto(TipDokNeg)
        If Me.txtSifDok.Text <> "" Then
            If BT.Podigni(Me.txtSifDok.Text, PodigniOpcii.Postoecki, Gr) Then
                ' A type is accepted only when its MozeRasknKaf is "D".
                If BT.MozeRasknKaf <> "D" Then
                    Me.TekstPoraki.Text = "Za tip.dok. " & txtSifDok.Text & " ne e predvideno raskn.po normativ"
                    Return False
                End If
            End If
        End If
        If Me.txtGrOrgEd.Text <> "" Then
            BG = New BazaGrOrg
            If BG.Podigni(Me.txtGrOrgEd.Text, PodigniOpcii.Postoecki, Gr) Then
                ' A group is accepted only when its GotovPro is "D".
                If BG.GotovPro <> "D" Then
                    Me.TekstPoraki.Text = "Za grupa org.ed. " & txtGrOrgEd.Text & " ne e predvideno raskn.po normativ"
                    Return False
                End If
            End If
        End If
        ' A unit passes only if it belongs to at least one group with GotovPro = 'D'. The first
        ' matching group code is read only to test whether any match exists.
        If txtOrgEd.Text <> "" Then
            Dim SifGOE As String = "", cm As New SqlCommand, dr As SqlDataReader
            Try
                With cm
                    .Connection = cn
                    .CommandType = CommandType.Text
                    .CommandText = "SELECT G.Sif_GrOrg FROM GrOrg G Inner Join SGrOrg S On G.Sif_GrOrg=S.Sif_GrOrg And S.Sifra_OE=@Sifra_OE WHERE G.GotovPro='D'"
                    .Parameters.Add(New SqlParameter("@Sifra_OE", Me.txtOrgEd.Text))
                    dr = .ExecuteReader
                End With
                If dr.Read() Then
                    SifGOE = ObjVoStr(dr.Item("Sif_GrOrg"))
                End If
                dr.Close()
                If SifGOE = "" Then
                    Me.TekstPoraki.Text = "Za org.ed. " & Me.txtOrgEd.Text & " ne e predvideno raskn.po normativ"
                    Return False
                End If
            Catch ex1 As Exception
                Try
                    dr.Close()
                Catch ex2 As Exception
                End Try
                Me.TekstPoraki.Text = ex1.Message
                Return False
            End Try
        End If
        Return True
    End Function
    Protected Overrides Sub IzvrsiObrabotka()
        If Not Proverki() Then Exit Sub
        ' A single number: if only the start is given, the end copies it, so 5 and blank becomes 5
        ' to 5.
        If TxtVoInt(txtBrDokOd.Text) > 0 And TxtVoInt(txtBrDokDo.Text) = 0 Then txtBrDokDo.Text = txtBrDokOd.Text
        ' A group takes precedence over the single unit. If the group cannot be loaded, MAX stays
        ' -1 and no unit is processed.
        If txtGrOrgEd.Text <> "" Then
            Dim mBG As New BazaGrOrg, mGreski As Greski
            Dim idx As Integer, wOrgEd() As String, MAX As Integer
            MAX = -1
            If mBG.Podigni(txtGrOrgEd.Text, PodigniOpcii.Postoecki, mGreski) Then
                MAX = UBound(mBG.OrgEdinici)
                ReDim wOrgEd(MAX)
                wOrgEd = mBG.OrgEdinici
            End If
            For idx = 0 To MAX
                RasknDokumenti(wOrgEd(idx), txtSifDok.Text, txtBrDokOd.Text, txtBrDokDo.Text, txtDatOd.Value, txtDatDo.Value)
            Next
        Else
            RasknDokumenti(txtOrgEd.Text, txtSifDok.Text, txtBrDokOd.Text, txtBrDokDo.Text, txtDatOd.Value, txtDatDo.Value)
        End If

    End Sub

    ''' <summary>
    ''' Processes the candidates for one unit. Returns False if the list cannot be read or any
    ''' document fails. A failed document does not stop the ones after it.
    ''' </summary>
    Private Function RasknDokumenti(ByVal SifOrgEd As String, _
        ByVal SifDok As String, ByVal BrDokOd As String, _
        ByVal BrDokDo As String, _
        ByVal DatumOd As Date, ByVal DatumDo As Date) _
        As Boolean
        Dim CommandSpisuvanje As New SqlClient.SqlCommand
        Dim dr As SqlDataReader
        Dim iMax As Integer = 100
        Dim Dokumenti(iMax) As MatDokumenti
        Dim i As Integer

        TekstPoraki.Text = ""
        Try
            With CommandSpisuvanje
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Daj_NeBlok_Dok"
                'Dodadeni Input parametri:
                .Parameters.Clear()
                ' Empty codes and numbers below 1 go as NULL, leaving that filter to the stored
                ' procedure; both dates are always sent.
                .Parameters.Add(New SqlParameter("@Sifra_oe", IIf(SifOrgEd = "", DBNull.Value, SifOrgEd)))
                .Parameters.Add(New SqlParameter("@Sifra_dok", IIf(SifDok = "", DBNull.Value, SifDok)))
                .Parameters.Add(New SqlParameter("@BrDokOd", IIf(TxtVoInt(BrDokOd) < 1, DBNull.Value, BrDokOd)))
                .Parameters.Add(New SqlParameter("@BrDokDo", IIf(TxtVoInt(BrDokDo) < 1, DBNull.Value, BrDokDo)))
                .Parameters.Add(New SqlParameter("@Datum_Od", DatumOd))
                .Parameters.Add(New SqlParameter("@Datum_Do", DatumDo))
                .Parameters.Add(New SqlParameter("@Sifra_nal", DBNull.Value))

                'vo dr gi vraka site dokumenti za formirani stavki:
                dr = .ExecuteReader
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
            Try
                dr.Close()
            Catch ex1 As Exception
            End Try
            Return False
        End Try
        ' All rows are read and the reader closed before any processing, because Raskn_1_Dok runs
        ' its own commands on the same connection cn.
        Dim iMaxDokumenti As Integer = -1
        Try
            While dr.Read
                iMaxDokumenti = iMaxDokumenti + 1
                ' Array grows in steps of 100. It starts with indices 0 to 100, so the 102nd row
                ' (index 101) enlarges it to 0 to 200.
                If iMaxDokumenti > iMax Then
                    iMax = iMax + 100
                    ReDim Preserve Dokumenti(iMax)
                End If
                Dokumenti(iMaxDokumenti).DokrID = Convert.ToInt32(dr.Item("DokrID"))
                Dokumenti(iMaxDokumenti).sOEDok = Convert.ToString(dr.Item("Sifra_OE"))
                Dokumenti(iMaxDokumenti).sSifDok = Convert.ToString(dr.Item("Sifra_Dok"))
                Dokumenti(iMaxDokumenti).sBrDok = Convert.ToString(dr.Item("Broj_Dok"))
                Dokumenti(iMaxDokumenti).sImaDodatna = ObjVoStr(dr.Item("ImaDodatna"))
                Dokumenti(iMaxDokumenti).sOEPrim = ObjVoStr(dr.Item("Sifra_Prim"))
                Dokumenti(iMaxDokumenti).Datum_Dok = Convert.ToDateTime(dr.Item("Datum_Dok"))
                Dokumenti(iMaxDokumenti).Sifra_Dok_Raskn = Convert.ToString(dr.Item("Sifra_Dok_Raskn")).Trim
                Dokumenti(iMaxDokumenti).Sifra_Dok_RasknNeg = Convert.ToString(dr.Item("Sifra_Dok_RasknNeg")).Trim
            End While
            dr.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Try
                dr.Close()
            Catch ex1 As Exception
            End Try
            Return False
        End Try

        Dim iDo As Integer = iMaxDokumenti
        'Izminuvame niz formiranite dokumenti i gi rasknizuvame:
        Dim bStavNezapisani As Boolean = True
        ' With no rows iDo is -1, the loop is skipped, and True is returned.
        For i = 0 To iDo
            If Not Raskn_1_Dok(Dokumenti(i)) Then bStavNezapisani = False
        Next
        Return bStavNezapisani
    End Function
    ''' <summary>
    ''' Builds and saves the new documents for one source. Returns False if the procedure names an
    ''' article with no rule, if reading or building fails, or if a save fails. In each of those
    ''' cases no write from this source is committed.
    ''' </summary>
    Private Function Raskn_1_Dok(ByVal wMatDok As MatDokumenti) As Boolean
        Dim CommandSpisuvanje As New SqlClient.SqlCommand
        Dim dr As SqlDataReader
        Dim vo_gr As Boolean
        Dim bStavNezapisani As Boolean = True

        Dim rdTabDokR As Integer = -1
        Dim i As Integer
        Dim iMaxDok As Integer = 50
        Dim iMaxDokPodolu As Integer = -1
        Dim iMaxStavki As Integer = 300
        Dim Kolic As Decimal, DDokCena As Decimal
        Dim ArtikliNekojGiNemaZaRaskn As String
        Dim PrestojnoStavr As Stavr()
        Dim PrestojniDokr As BazaDokr()
        Dim Greski As Greski
        Dim Transakcija As SqlTransaction
        Dim SQLcmd As SqlCommand
        ' Headers start with room for 51 entries and items with room for 301; both grow while rows
        ' are read and are trimmed afterwards.
        Dim TranzDokumenti(iMaxDok) As DokRaskn
        Dim ZaStavki(iMaxStavki) As ZaStavr
        Dim ZapisiceSoDokrID As String = ""

        Dim POsn As Decimal
        Dim SifO As String
        Dim TipD As String
        Dim KontoDok As String
        Dim DDanokCena As String
        Try
            With CommandSpisuvanje
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SpremiZaRasknKaf"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DokrID", wMatDok.DokrID))
                ' Output parameter for an article code; a non-empty value after reading rejects
                ' the whole source document.
                .Parameters.Add(New SqlParameter("@Sifra_ArtNemaRaskn", SqlDbType.VarChar, 20))
                .Parameters("@Sifra_ArtNemaRaskn").Direction = ParameterDirection.Output
                .Parameters("@Sifra_ArtNemaRaskn").Value = ""
                dr = .ExecuteReader
            End With
            While dr.Read()
                Kolic = Convert.ToDecimal(dr.Item("Kolic"))
                SifO = Convert.ToString(dr.Item("Sifra_OE"))
                ' Quantity above zero selects the positive type and zero or below the negative
                ' one. A type given on the source row wins over the class default, and in that
                ' case no account is set.
                If Kolic > 0 Then
                    If wMatDok.Sifra_Dok_Raskn <> "" Then
                        TipD = wMatDok.Sifra_Dok_Raskn
                        KontoDok = ""
                    Else
                        TipD = TipDokPoz
                        KontoDok = KontoPoz
                    End If
                Else
                    If wMatDok.Sifra_Dok_RasknNeg <> "" Then
                        TipD = wMatDok.Sifra_Dok_RasknNeg
                        KontoDok = ""
                    Else
                        TipD = TipDokNeg
                        KontoDok = KontoNeg
                    End If
                End If
                vo_gr = False
                ' Looks for an existing header with the same unit and type; a match means this row
                ' joins that header and no new header is added.
                For i = 0 To iMaxDok ' Dokrati
                    If TranzDokumenti(i).Sifra_OE = SifO _
                     And TranzDokumenti(i).Sifra_Dok = TipD Then
                        vo_gr = True
                        Exit For
                    End If
                Next
                DDanokCena = Convert.ToString(dr.Item("DanDokCena"))
                DDokCena = ObjVoDec(dr.Item("DokCena"))
                If Not vo_gr Then
                    ' Headers grow by 10 slots when full, for example from 0–50 to 0–60 on the
                    ' 52nd distinct pair.
                    rdTabDokR += 1
                    If rdTabDokR > iMaxDok Then
                        iMaxDok = iMaxDok + 10
                        ReDim Preserve TranzDokumenti(iMaxDok)
                    End If
                    TranzDokumenti(rdTabDokR).Sifra_OE = SifO
                    TranzDokumenti(rdTabDokR).Sifra_Dok = TipD
                    TranzDokumenti(rdTabDokR).Konto = KontoDok
                    TranzDokumenti(rdTabDokR).Datum_Dok = wMatDok.Datum_Dok
                    TranzDokumenti(rdTabDokR).DanDokCena = DDanokCena
                    TranzDokumenti(rdTabDokR).DanMagCena = DDanokCena
                End If
                ' Row counter across all headers. STRBr here is temporary; SmestiVoStavr1Dok
                ' renumbers the rows per document.
                iMaxDokPodolu += 1
                If iMaxDokPodolu > iMaxStavki Then
                    iMaxStavki = iMaxStavki + 100
                    ReDim Preserve ZaStavki(iMaxStavki)
                End If
                POsn = Convert.ToDecimal(dr.Item("POsn"))
                ZaStavki(iMaxDokPodolu).STRBr = iMaxDokPodolu + 1
                ZaStavki(iMaxDokPodolu).Sifra_OE = SifO
                ZaStavki(iMaxDokPodolu).Sifra_Dok = TipD
                ZaStavki(iMaxDokPodolu).STSifra_Art = Convert.ToString(dr.Item("Sifra_art"))
                ' Quantity is stored without its sign because the sign is carried by the chosen
                ' type, so -3 becomes 3 on a negative-type document.
                ZaStavki(iMaxDokPodolu).STKolic = System.Math.Abs(Kolic)
                ZaStavki(iMaxDokPodolu).STDanDokCena = DDanokCena
                ZaStavki(iMaxDokPodolu).STDanMagCena = DDanokCena
                ZaStavki(iMaxDokPodolu).STDokCena = DDokCena
                ZaStavki(iMaxDokPodolu).STMagCena = DDokCena
                ' When DanMagCena is "N" the price is used unchanged. Otherwise the share of POsn
                ' is removed: a price of 118 with POsn 18 gives 118 / 1.18 = 100.0000, rounded to
                ' 4 places.
                If ZaStavki(iMaxDokPodolu).STDanMagCena = "N" Then
                    ZaStavki(iMaxDokPodolu).STNabCena = DDokCena
                Else
                    ZaStavki(iMaxDokPodolu).STNabCena = Decimal.Round(DDokCena / (1 + (POsn / 100)), 4)
                End If
                ZaStavki(iMaxDokPodolu).STVlIzl = "I"
                ZaStavki(iMaxDokPodolu).STPTar = Convert.ToString(dr.Item("Sifra_tar"))
                ZaStavki(iMaxDokPodolu).STPOsn = POsn
                ZaStavki(iMaxDokPodolu).STPOsnPren = POsn
                ZaStavki(iMaxDokPodolu).STDobav = ""
                ZaStavki(iMaxDokPodolu).STCenaIznos = "N"
                ZaStavki(iMaxDokPodolu).STKod_Danok = "D"
                ZaStavki(iMaxDokPodolu).STKontrSer = ""
                ZaStavki(iMaxDokPodolu).STTros = ""
                ZaStavki(iMaxDokPodolu).STImeMat = ""
                ZaStavki(iMaxDokPodolu).STEdMera = ""
                ZaStavki(iMaxDokPodolu).STUces = 0
            End While
            dr.Close()
            dr = Nothing
            ' The output parameter is read only after the reader is closed, since SqlClient fills
            ' output values at that point.
            ArtikliNekojGiNemaZaRaskn = ObjVoStr(CommandSpisuvanje.Parameters("@Sifra_ArtNemaRaskn").Value)
            If ArtikliNekojGiNemaZaRaskn <> "" Then
                Me.TekstPoraki.Text &= "Za art. " & ArtikliNekojGiNemaZaRaskn & " vo org.ed. " & wMatDok.sOEDok & " ne e def. kako se rasknizuva" & vbCrLf
                Return False
            End If
            'TranzDokumenti za prv put --> Treba da formiram 2 dokumenti =>  pozitiven i eventualno negativen
            ReDim Preserve TranzDokumenti(rdTabDokR)
            ReDim PrestojniDokr(rdTabDokR)
            iMaxStavki = iMaxDokPodolu
            ReDim Preserve ZaStavki(iMaxStavki)
            'Za sekoj 1 dokument od tranziciona tabela napravi 1 steka od 1 Stavr objekt
            'A tie pak posebno gi smesti vo 1 objekt Dokr:
            For i = 0 To rdTabDokR
                SmestiVoBazaDokr(PrestojniDokr(i), TranzDokumenti(i))
                SmestiVoStavr1Dok(PrestojnoStavr, ZaStavki, TranzDokumenti(i))
                PrestojniDokr(i).Stavki = PrestojnoStavr
                PrestojniDokr(i).NajdiSmestiZbirovi(TranzDokumenti(i).DanDokCena, _
                                                   TranzDokumenti(i).DanMagCena, "")
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Try
                dr.Close()
            Catch ex1 As Exception
            End Try
            Return False
        End Try
        SQLcmd = New SqlCommand
        Try
            ' All saves, the source flag and the link rows share one transaction, so a failure at
            ' any step leaves none of them.
            Transakcija = cn.BeginTransaction()
            For i = 0 To rdTabDokR
                ' Saving stops at the first document that fails; the transaction is then rolled
                ' back and the source stays unmarked.
                bStavNezapisani = PrestojniDokr(i).Zacuvaj(Greski, Transakcija)
                If Not bStavNezapisani Then
                    TekstPoraki.Text &= "Ne mo`e da se zapi{e dok. " & _
                        UnvFormat.OeDokBroj(PrestojniDokr(i).Sifra_oe, PrestojniDokr(i).Sifra_dok, _
                        PrestojniDokr(i).Broj_dok) & vbCrLf
                    Exit For
                Else
                    ZapisiceSoDokrID &= "Vnesen dok. " & _
                        UnvFormat.OeDokBroj(PrestojniDokr(i).Sifra_oe, PrestojniDokr(i).Sifra_dok, PrestojniDokr(i).Broj_dok) & vbCrLf
                End If
            Next

            If bStavNezapisani Then 'ova odi vo tabNal
                With SQLcmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_ZacuvajBlokiranID"
                    .Transaction = Transakcija
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@DokrID", wMatDok.DokrID))
                    .Parameters.Add(New SqlParameter("@Blokiran", "D"))
                    .ExecuteNonQuery()
                End With
            Else
                Transakcija.Rollback()
                Return bStavNezapisani
            End If
            ' Each link row pairs the source DokrID with the DokrID of a new document, which must
            ' already be set by Zacuvaj.
            For i = 0 To rdTabDokR 'Vo tabelata DokRaskn prvo se zema DokrID-Original, 
                'a potoa primarniot klucc DokrID od tabelata Dokr za negoviot raskneznik-kopija
                With SQLcmd
                    .CommandType = CommandType.Text
                    .Transaction = Transakcija
                    .CommandText = "INSERT INTO DokRaskn (DokrID_Orig, DokrID_Rezul) VALUES (" & _
                        wMatDok.DokrID.ToString & ", " & PrestojniDokr(i).DokrID & ")"
                    .ExecuteNonQuery()
                End With
            Next
            ' The list of entered documents is shown only after the commit succeeds.
            Transakcija.Commit()
            Me.TekstPoraki.Text &= ZapisiceSoDokrID
        Catch ex As Exception
            ' Any error in saving, flagging or linking rolls back the whole source and returns
            ' False.
            If Transakcija IsNot Nothing Then Transakcija.Rollback()
            bStavNezapisani = False
            Me.TekstPoraki.Text &= vbCrLf & ex.Message
        End Try
        Return bStavNezapisani
    End Function
    ''' <summary>
    ''' Replaces the caller's slot with a new BazaDokr and fills the header. Unit, type, date,
    ''' account and price flags come from the DokRaskn, the number comes from SledenBroj, Identif_Br
    ''' is "raskn.", and every other field is blank, zero or a rate of 1.
    ''' </summary>
    Private Sub SmestiVoBazaDokr(ByRef KojDokr As BazaDokr, ByVal SpremenDok As DokRaskn)
        KojDokr = New BazaDokr
        With KojDokr
            .Odnovo()
            .ForsNov = True
            .Sifra_oe = SpremenDok.Sifra_OE
            .Sifra_dok = SpremenDok.Sifra_Dok
            .Broj_dok = .SledenBroj
            .Sifra_prim = ""
            .Imadodatna = ""
            .Broj_nal = 0
            .Identif_Br = "raskn."
            .Ispratnica = ""
            .Opis = ""
            .Sifra_Kup = ""
            .Sifra_Obj = ""
            .Datum_dok = SpremenDok.Datum_Dok
            .Uces = 0
            .Kasa = 0
            .KasaPoDDV = 0
            .Rok = 0
            .Sifra_Pat = ""
            .SerBr = ""
            .Kto = SpremenDok.Konto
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
            .DanDokCena = SpremenDok.DanDokCena
            .DanMagCena = SpremenDok.DanMagCena
            .CenaIznos = ""
            .ProcMarza = 0
            .TekstPosle = ""
            .TekstPred = ""
            .Kod_Danok = ""
        End With
    End Sub
    ''' <summary>
    ''' Selects the rows whose unit and type match the header and copies them into a new Stavr array
    ''' numbered from 1. For example, rows (A,X),(A,Y),(A,X) give two items, numbered 1 and 2, for
    ''' header (A,X).
    ''' </summary>
    Private Sub SmestiVoStavr1Dok(ByRef Stavr1Dok() As Stavr, ByVal RStavr() As ZaStavr, ByVal TekDok As DokRaskn)
        Dim i As Integer, s1 As Integer = -1
        Dim MaxStavr As Integer = UBound(RStavr)
        ' Sized for all rows first, since the matches can never outnumber them.
        ReDim Stavr1Dok(MaxStavr)
        For i = 0 To MaxStavr
            If RStavr(i).Sifra_OE = TekDok.Sifra_OE And RStavr(i).Sifra_Dok = TekDok.Sifra_Dok Then
                s1 += 1
                Stavr1Dok(s1).STRBr = s1 + 1
                Stavr1Dok(s1).STSifra_Art = RStavr(i).STSifra_Art
                Stavr1Dok(s1).STKolic = RStavr(i).STKolic
                ' Pocetnite Ulagavni Cini:
                Stavr1Dok(s1).STDanDokCena = RStavr(i).STDanDokCena
                Stavr1Dok(s1).STDanMagCena = RStavr(i).STDanMagCena
                Stavr1Dok(s1).STDokCena = RStavr(i).STDokCena
                Stavr1Dok(s1).STMagCena = RStavr(i).STMagCena
                Stavr1Dok(s1).STNabCena = RStavr(i).STNabCena
                Stavr1Dok(s1).STVlIzl = RStavr(i).STVlIzl
                Stavr1Dok(s1).STPTar = RStavr(i).STPTar
                Stavr1Dok(s1).STPOsn = RStavr(i).STPOsn
                Stavr1Dok(s1).STPOsnPren = RStavr(i).STPOsnPren
                Stavr1Dok(s1).STDobav = RStavr(i).STDobav
                Stavr1Dok(s1).STCenaIznos = RStavr(i).STCenaIznos
                Stavr1Dok(s1).STKod_Danok = RStavr(i).STKod_Danok
                Stavr1Dok(s1).STKontrSer = RStavr(i).STKontrSer
                Stavr1Dok(s1).STTros = RStavr(i).STTros
                Stavr1Dok(s1).STImeMat = RStavr(i).STImeMat
                Stavr1Dok(s1).STEdMera = RStavr(i).STEdMera
                Stavr1Dok(s1).STUces = RStavr(i).STUces
            End If
        Next
        ' Trims to the match count. Every header was created from at least one row, so s1 is at
        ' least 0 here.
        ReDim Preserve Stavr1Dok(s1)
    End Sub
End Class
