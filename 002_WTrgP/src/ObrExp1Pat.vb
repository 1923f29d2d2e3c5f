' Exports customers, outlets, fridges, articles, barcodes, last document numbers, customer
' balances and partitions from SQL Server into text files, then runs a batch file. NacrtajEkran
' builds the fields according to five configuration flags, and DrugoLoad fills in their defaults.
' IzvrsiObrabotka calls Eksportiraj, which fills a series of global temporary tables in a fixed
' order and writes each one out with PokreniBcp. Later tables select from earlier ones: ##TMPKOM
' feeds ##TMPOBJ and ##TMPFRI, and ##TMPART feeds ##TMPBAR. Every created table name goes into the
' napraveni list so the error handler can drop it. DosObrabScan runs the batch only after every
' file has been written.
Imports System.Data.SqlClient
''' <summary>
''' Export form built on ObrOpst. The flags read from TekParam decide which filter fields appear and
''' which SQL filters are added.
''' </summary>
Public Class ObrExp1Pat
    Inherits ObrOpst

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Passes an empty string and AktMoznost to the base constructor before the designer controls
    ''' are created.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Dim iGreska As Integer

    ''' <summary>
    ''' Each flag is read once, when the form instance is created, and is compared only against "D".
    ''' When this one is "D", a salesperson is required, customers and outlets are filtered by
    ''' Sifra_Pat/Sifra_Pat2, and customer balances are also exported.
    ''' </summary>
    Dim KomintZaPat As String = TekParam.ZemiStr("scanpal_zemikomintzapat")
    ''' <summary>
    ''' When "D", the organisational-unit field is read-only and the extra salesperson fields are
    ''' hidden. The salesperson code then also serves as the unit for Naracki document numbers and
    ''' for the balance procedure.
    ''' </summary>
    Dim ScanSamoNar As String = TekParam.ZemiStr("scan_samo_nar")
    Dim ScanSaldoOrg As String = TekParam.ZemiStr("scan_saldo_org")
    Dim CenaOdLanvenexVoDogcena As String = TekParam.ZemiStr("scan_c_lanvenex_dogc")
    ''' <summary>
    ''' When "D", the form switches to document mode: a region is required, a date range is shown,
    ''' ##TmpDokr is built, and PratiDokumVoScan also exports document lines.
    ''' </summary>
    Dim PratiDokVoScan As String = TekParam.ZemiStr("PratiDokVoScan")

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Function DaliMozePak() As Boolean
        Return False
    End Function
    ''' <summary>
    ''' The layout depends on the flags. In salesperson mode, OE and salesperson fields appear, plus
    ''' two more salespersons and podelba4 unless ScanSamoNar is "D". Otherwise the form shows a
    ''' document type or podelba3, three regions, and a city or a fourth region. Fields not added
    ''' here are still read by DodajParametri and still tested for non-empty text in Eksportiraj, so
    ''' any text they hold still changes the SQL.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-rasknkasa", 480, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        DodPoleOpisMe("m-oe", 3, lblSifOE, txtSifOE, lblImeOE, 20)
        If KomintZaPat = "D" Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 3, lblSifPat, txtSifPat, lblImePat, 20)
            If ScanSamoNar <> "D" Then
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 3, lblSifPat1, txtSifPat1, lblImePat1, 20)
                DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 3, lblSifPat2, txtSifPat2, lblImePat2, 20)
                DodPoleOpisMe("podelba4", 3, lblSifKDrugo4, txtSifKDrugo4, lblImeKDrugo4, 20)
            End If
        Else
            If PratiDokVoScan = "D" Then
                DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 20)
            Else
                DodPoleOpisMe("podelba3", 3, lblSifKDrugo3, txtSifKDrugo3, lblImeKDrugo3, 20)
            End If
            DodPoleOpisMe("m-region", 3, lblSifReg1, txtSifReg1, lblImeReg1, 20)
            DodPoleOpisMe("m-region", 3, lblSifReg2, txtSifReg2, lblImeReg2, 20)
            DodPoleOpisMe("m-region", 3, lblSifReg3, txtSifReg3, lblImeReg3, 20)
            If PratiDokVoScan = "D" Then
                DodPoleOpisMe("p-grad", 4, lblGrad, txtGrad, lblImeGrad, 20)
            Else
                DodPoleOpisMe("m-region", 3, lblSifReg4, txtSifReg4, lblImeReg4, 20)
            End If
        End If
        DodPoleOpisMe("m-kupuvac", 6, lblSifKup, txtSifKup, lblImeKup, 20)
        DodPoleMe("prazen", 20, lblSiteArt, chkSiteArt)
        ' The new-version checkbox appears only outside salesperson mode, yet DosObrabScan reads
        ' chkPoNovo in every mode. DrugoLoad checks it, so it stays checked while hidden.
        If KomintZaPat <> "D" Then DodPoleMe("prazen", 20, lblPoNovo, chkPoNovo)
        ' The date range is needed only when documents are selected by date.
        If PratiDokVoScan = "D" Then
            DodPoleMe("datum", 8, lblDatOd, txtDatOd)
            DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)
        End If
        NovContainer(pnlDesen)
        DefContainer()
    End Sub
    ''' <summary>
    ''' Fills defaults after the layout is built. Focus goes to the salesperson field when the unit
    ''' is locked.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        txtSifOE.Text = TekParam.ZemiStr("scan_zal_od")
        If ScanSamoNar = "D" Then
            txtSifOE.ReadOnly = True
            ActiveControl = txtSifPat
        Else
            ActiveControl = txtSifOE
        End If
        chkSiteArt.Text = resTek.GetStrRob("m-vklsiteart")
        ' The exp_art_site parameter sets the default of the all-articles box. Only the value "D"
        ' checks it.
        If TekParam.ZemiStr("exp_art_site") = "D" Then
            chkSiteArt.Checked = True
        Else
            chkSiteArt.Checked = False
        End If
        chkPoNovo.Text = resTek.GetStrRob("nova-verzija")
        chkPoNovo.Checked = True
        ' The "+" prefix reflects how the code uses this field. Eksportiraj ORs Sifra_Kup =
        ' @SifKup into the customer filter, so this customer is added on top of the other filters
        ' rather than narrowing them (outside document mode).
        lblSifKup.Text = "+ " + lblSifKup.Text
        txtSifKup.Text = "555555"
        lblDatOd.Text = lblDatOd.Text & " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")
        ' The default range covers today and the two days before it. Both ends are inclusive in
        ' the >= and <= comparisons.
        txtDatOd.Value = Date.Today.AddDays(-2)
        txtDatDo.Value = Date.Today
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 560
    End Function
    ''' <summary>
    ''' Runs the export, then moves focus to cmdKraj, whether the export succeeded or stopped with a
    ''' message.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Eksportiraj()
        ActiveControl = cmdKraj
    End Sub

    ''' <summary>
    ''' Adds all thirteen parameters regardless of mode or visibility, so any filter text built
    ''' later can reference any of them. Values are passed as the raw textbox strings. The stored
    ''' procedure calls in Eksportiraj clear this collection first, because a procedure call sends
    ''' every parameter in it to the procedure.
    ''' </summary>
    Private Sub DodajParametri(ByVal cmd As SqlCommand)
        With cmd.Parameters
            .AddWithValue("@SifOE", txtSifOE.Text)
            .AddWithValue("@SifPat", txtSifPat.Text)
            .AddWithValue("@SifPat1", txtSifPat1.Text)
            .AddWithValue("@SifPat2", txtSifPat2.Text)
            .AddWithValue("@SifKup", txtSifKup.Text)
            .AddWithValue("@SifKDrugo3", txtSifKDrugo3.Text)
            .AddWithValue("@SifKDrugo4", txtSifKDrugo4.Text)
            .AddWithValue("@SifReg1", txtSifReg1.Text)
            .AddWithValue("@SifReg2", txtSifReg2.Text)
            .AddWithValue("@SifReg3", txtSifReg3.Text)
            .AddWithValue("@SifReg4", txtSifReg4.Text)
            .AddWithValue("@Grad", txtGrad.Text)
            .AddWithValue("@SifDok", txtSifDok.Text)
        End With
    End Sub

    ''' <summary>
    ''' Validates the required fields first and returns with a message, before any table exists. It
    ''' then runs each step on one SqlCommand over the shared connection cn. The parameters added
    ''' once by DodajParametri serve all the text queries. Each temp table name is recorded in
    ''' napraveni right after its CREATE, so a failed INSERT or bcp still leaves the table on the
    ''' cleanup list.
    ''' </summary>
    Private Sub Eksportiraj()
        Dim cmd As New SqlCommand
        Dim strCom As String
        Dim dr As SqlDataReader
        Dim napraveni As New System.Collections.Generic.List(Of String)
        If KomintZaPat = "D" AndAlso txtSifPat.Text = "" Then
            MessageBox.Show("MORA DA SE VNESE KOMERCIJALIST")
            Return
        End If
        If txtSifOE.Text = "" Then
            MessageBox.Show("MORA DA SE VNESE ORG. EDINICA")
            Return
        End If
        ' Required in document mode because the ##TmpDokr filter here, and the one in
        ' PratiDokumVoScan, both start with Sifra_Reg=@SifReg1 unconditionally.
        If PratiDokVoScan = "D" AndAlso txtSifReg1.Text = "" Then
            MessageBox.Show("MORA DA SE VNESE REGION")
            Return
        End If
        Try
            With cmd
                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.Text
                DodajParametri(cmd)
                If PratiDokVoScan = "D" Then
                    .CommandText = "CREATE TABLE ##TmpDokr (DokrID int)"
                    .ExecuteNonQuery()
                    napraveni.Add("##TmpDokr")
                    strCom = "INSERT INTO ##TmpDokr SELECT DokrID FROM Dokr WHERE Datum_Dok>='" & VoSqlDat(txtDatOd.Value) & "'" & _
                             " AND Datum_Dok<='" & VoSqlDat(txtDatDo.Value) & "' AND VlIzl='I' AND Sifra_Za=1" & _
                             " AND Sifra_Kup IN (SELECT Sifra_Kup FROM Komint WHERE Sifra_Reg=@SifReg1"
                    If txtSifReg2.Text <> "" Then strCom = strCom & " OR Sifra_Reg = @SifReg2"
                    If txtSifReg3.Text <> "" Then strCom = strCom & " OR Sifra_Reg = @SifReg3"
                    If txtSifReg4.Text <> "" Then strCom = strCom & " OR Sifra_Reg = @SifReg4"
                    If txtGrad.Text <> "" Then strCom = strCom & " OR Sifra_Grad = @Grad"
                    strCom = strCom & ")"
                    ' This condition sits outside the closed subquery, so it narrows the document
                    ' list rather than the customer list.
                    If txtSifDok.Text <> "" Then strCom = strCom & " AND Sifra_Dok=@SifDok"
                    .CommandText = strCom
                    .ExecuteNonQuery()
                End If
                ' Column widths are fixed. The INSERT below cuts the name, address and place with
                ' SUBSTRING to 30, 30 and 10 characters so they fit these CHAR columns.
                .CommandText = "CREATE TABLE ##TMPKOM (SIFRA_KUP CHAR(6), " & _
                               "IMEKUP CHAR(30), ADRESA CHAR(30), SMESTO CHAR(10), " & _
                               "POSTA CHAR(10), " & _
                               "TELEFON VARCHAR(20), " & _
                               "SIFRA_NIVO CHAR(2), ROK_DOSP SMALLINT, KASA DECIMAL(6,2), KOJACENA CHAR(1)," & _
                               " aktiven char(1), tipkup char(11), sifra_grad smallint, kdrugo1 smallint, kdrugo3 smallint," & _
                               " brprodmesta smallint, braktprodmesta smallint, kdrugo2 smallint, dirdistr char(1)," & _
                               " zemaod varchar(15), MozeIsporaka char(1), Uces decimal(6,2))"
                .ExecuteNonQuery()
                napraveni.Add("##TMPKOM")
                strCom = "INSERT INTO ##TMPKOM SELECT SIFRA_KUP, " & _
                        "Substring(IMEKUP,1,30), SUBSTRING(ADRESA, 1, 30), SUBSTRING(SMESTO,1, 10), " & _
                         "POSTA, TELEFON, SIFRA_NIVO, ROK_DOSP, KASA, KOJACENA, " & _
                         "aktiven, tipkup, sifra_grad, kdrugo1, kdrugo3, brprodmesta, braktprodmesta, kdrugo2, dirdistr, " & _
                        "zemaod, MozeIsporaka, Uces " & _
                         "FROM KOMINT "
                ' Picks the base customer filter. In salesperson mode it is the salesperson on
                ' either Sifra_Pat or Sifra_Pat2. In document mode it is the customers of the
                ' selected documents. Otherwise it is KDrugo3 equal to the unit code.
                If KomintZaPat = "D" Then
                    '. 10.04.2003
                    strCom = strCom & "WHERE (Sifra_Pat = @SifPat OR Sifra_Pat2=@SifPat) "
                ElseIf PratiDokVoScan = "D" Then
                    '. 19.10.2004
                    strCom = strCom & " WHERE Sifra_Kup IN (SELECT Sifra_Kup FROM Dokr WHERE DokrID IN (SELECT DokrID FROM ##TmpDokr))"
                Else
                    strCom = strCom & "WHERE KDrugo3 = @SifOE"
                End If
                ' Outside document mode, every filled field adds an unbracketed OR, so each one
                ' widens the set. For example, OE 3 with Reg1 12 gives KDrugo3=@SifOE OR
                ' Sifra_Reg=@SifReg1 OR Sifra_Kup IN (outlets in region 12).
                If PratiDokVoScan <> "D" Then
                    If txtSifKDrugo3.Text <> "" Then strCom = strCom & " OR KDrugo3 = @SifKDrugo3"
                    If txtSifKup.Text <> "" Then strCom = strCom & " OR Sifra_Kup = @SifKup "
                    If txtSifReg1.Text <> "" Then strCom = strCom & " OR Sifra_Reg = @SifReg1"
                    If txtSifReg2.Text <> "" Then strCom = strCom & " OR Sifra_Reg = @SifReg2"
                    If txtSifReg3.Text <> "" Then strCom = strCom & " OR Sifra_Reg = @SifReg3"
                    If txtSifReg4.Text <> "" Then strCom = strCom & " OR Sifra_Reg = @SifReg4"
                    If txtSifPat1.Text <> "" Then strCom = strCom & " OR Sifra_Pat = @SifPat1"
                    If txtSifPat2.Text <> "" Then strCom = strCom & " OR Sifra_Pat = @SifPat2"
                    If txtSifKDrugo4.Text <> "" Then strCom = strCom & " OR KDrugo4 = @SifKDrugo4"
                    ' Also takes customers that have an active outlet in any selected region, even
                    ' when the customer's own region is different.
                    If txtSifReg1.Text <> "" Then
                        strCom = strCom & " OR Sifra_Kup IN (select Sifra_Kup from KObjekti Where (Aktiven IS NULL OR Aktiven<>'N') AND (Sifra_Reg = @SifReg1"
                        If txtSifReg2.Text <> "" Then strCom = strCom & " OR Sifra_reg = @SifReg2"
                        If txtSifReg3.Text <> "" Then strCom = strCom & " OR Sifra_reg = @SifReg3"
                        If txtSifReg4.Text <> "" Then strCom = strCom & " OR Sifra_reg = @SifReg4"
                        strCom = strCom & " ))"
                    End If
                    ' In salesperson mode, this adds customers whose active outlets are assigned
                    ' to the chosen salespersons or to the podelba4 code.
                    If KomintZaPat = "D" Then
                        '. 10.04.2003
                        strCom = strCom & " OR Sifra_Kup IN (select Sifra_Kup from KObjekti Where " & _
                                 "(Aktiven IS NULL OR Aktiven<>'N') AND (Sifra_Pat = @SifPat OR Sifra_Pat2=@SifPat "
                        If txtSifPat1.Text <> "" Then strCom = strCom & " OR Sifra_Pat = @SifPat1"
                        If txtSifPat2.Text <> "" Then strCom = strCom & " OR Sifra_pat = @SifPat2"
                        If txtSifKDrugo4.Text <> "" Then strCom = strCom & " OR KDrugo4 = @SifKDrugo4"
                        strCom = strCom & " ))"
                    End If
                End If
                .CommandText = strCom
                .ExecuteNonQuery()
                ' Inactive customers are removed after the insert rather than inside the OR chain,
                ' so the removal covers every mode. Because the later tables select from ##TMPKOM,
                ' inactive customers drop out of them too.
                .CommandText = "DELETE FROM ##TmpKom WHERE Aktiven='N'"
                .ExecuteNonQuery()
                ' bcp writes character format in code page 850. PokreniBcp waits for it to finish,
                ' so each file is complete before the next table is built.
                strCom = "bcp ##TMPKOM out """ & PatekaRaskn & "KOMINT.txt"" -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                PokreniBcp(strCom)
                TekstPoraki.Text = TekstPoraki.Text & "Prefrleni se komintenti" & ChrW(13) & ChrW(10)
                System.Windows.Forms.Application.DoEvents()
                ' Outlets are exported only with Sifra_Obj above zero, only when active, and only
                ' for customers already in ##TMPKOM.
                .CommandText = "CREATE TABLE ##TMPOBJ (SIFRA_KUP CHAR(6), Sifra_OBJ smallint," & _
                               " IMEOBJ char(30), ADRESA CHAR(30), SMESTO char(10), POSTA char(10), " & _
                               "Telefon varchar (20), aktiven char(1), tipkup char(11), sifra_grad smallint, " & _
                               "kdrugo1 smallint, kdrugo3 smallint, brprodmesta smallint, braktprodmesta smallint, " & _
                               "kdrugo2 smallint)"
                .ExecuteNonQuery()
                napraveni.Add("##TMPOBJ")
                strCom = "INSERT INTO ##TMPOBJ SELECT SIFRA_KUP, Sifra_Obj, SUBSTRING(IMEOBJ,1,30)," & _
                         "SUBSTRING(ADRESA, 1, 30), SUBSTRING(SMESTO,1, 10), POSTA, TELEFON, aktiven, tipkup, sifra_grad," & _
                         " kdrugo1, kdrugo3, brprodmesta, braktprodmesta, kdrugo2" & _
                         " FROM KObjekti WHERE Sifra_Obj > 0 AND (Aktiven IS NULL OR Aktiven<>'N') " & _
                         "AND Sifra_Kup IN (SELECT Sifra_Kup FROM ##TMPKOM) "
                ' In salesperson mode, outlets are further limited to those assigned to the
                ' selected salespersons. When podelba4 is filled, the UNION adds every active
                ' outlet of an active customer with that KDrugo4, and this branch is not limited
                ' to ##TMPKOM. UNION also drops duplicate rows.
                If KomintZaPat = "D" Then
                    '. 10.04.2003
                    strCom = strCom & " AND (Sifra_Pat = @SifPat OR Sifra_Pat2=@SifPat "
                    If txtSifPat1.Text <> "" Then strCom = strCom & " OR Sifra_Pat = @SifPat1"
                    If txtSifPat2.Text <> "" Then strCom = strCom & " OR Sifra_Pat = @SifPat2"
                    strCom = strCom & ")"
                    If txtSifKDrugo4.Text <> "" Then
                        strCom = strCom & " UNION SELECT SIFRA_KUP, Sifra_Obj, SUBSTRING(IMEOBJ,1,30), SUBSTRING(ADRESA, 1, 30), " & _
                                 "SUBSTRING(SMESTO,1, 10), POSTA, TELEFON, aktiven, tipkup, sifra_grad, " & _
                                 "kdrugo1, kdrugo3, brprodmesta, braktprodmesta, kdrugo2 FROM KObjekti WHERE Sifra_Obj > 0 AND (Aktiven IS NULL OR Aktiven<>'N') AND SIfra_kup IN (SELECT Sifra_Kup " & _
                                 "FROM Komint WHERE (Aktiven IS NULL OR Aktiven<>'N') AND KDrugo4 = @SifKDrugo4)"
                    End If
                ElseIf txtSifReg1.Text <> "" Then
                    strCom = strCom & " AND ("
                    If txtSifReg1.Text <> "" Then strCom = strCom & " Sifra_Reg = @SifReg1"
                    If txtSifReg2.Text <> "" Then strCom = strCom & " OR Sifra_Reg = @SifReg2"
                    If txtSifReg3.Text <> "" Then strCom = strCom & " OR Sifra_Reg = @SifReg3"
                    If txtSifReg4.Text <> "" Then strCom = strCom & " OR Sifra_Reg = @SifReg4"
                    If txtGrad.Text <> "" Then strCom = strCom & " OR Sifra_Grad = @Grad"
                    strCom = strCom & ")"
                End If
                .CommandText = strCom
                .ExecuteNonQuery()
                strCom = "bcp ##TMPOBJ out """ & PatekaRaskn & "Objekti.txt"" -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                PokreniBcp(strCom)
                TekstPoraki.Text = TekstPoraki.Text & "Prefrleni se objekti" & ChrW(13) & ChrW(10)
                System.Windows.Forms.Application.DoEvents()
                ' Exports the ProdMest rows of exported customers, leaving out rows where
                ' DaliSporen is 'D'.
                .CommandText = "CREATE TABLE ##TMPFRI (SIFRA_MEST int, SIFRA_KUP CHAR(6), Sifra_OBJ smallint)"
                .ExecuteNonQuery()
                napraveni.Add("##TMPFRI")
                .CommandText = "INSERT INTO ##TMPFRI SELECT Sifra_mest, SIFRA_KUP, Sifra_Obj " & _
                               "FROM ProdMest WHERE Sifra_Kup IN (SELECT Sifra_Kup FROM ##TMPKOM) AND (DaliSporen IS NULL OR DaliSporen<>'D')"
                .ExecuteNonQuery()
                strCom = "bcp ##TMPFRI out """ & PatekaRaskn & "FRIZID.txt"" -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                PokreniBcp(strCom)
                TekstPoraki.Text = TekstPoraki.Text & "Prefrleni se fri`ideri" & ChrW(13) & ChrW(10)
                System.Windows.Forms.Application.DoEvents()
                .CommandText = "CREATE TABLE ##TMPART (SIFRA_ART VARCHAR(20), IMEART CHAR(30), EDMERA CHAR(5)," & _
                               " NOM CHAR(25), DogCena decimal(18,6), Malcena decimal(18,6), Zaliha decimal(18,6), ProcOsn decimal(6,2), " & _
                               "SodrziEd decimal(9,3), GotCena decimal(18,6), KolkuDrg float)"
                .ExecuteNonQuery()
                napraveni.Add("##TMPART")
                ' The scan_c_lanvenex_dogc parameter picks the price: the unit's own LANVENEX.CENA when
                ' "D", otherwise the catalogue DOGCENA.
                If CenaOdLanvenexVoDogcena = "D" Then
                    ' Stock is computed as VLEZ minus IZLEZ from the LANVENEX row of the chosen
                    ' unit. For example, VLEZ 10 and IZLEZ 4 give ZALIHA 6. The INNER JOIN drops
                    ' any article that has no LANVENEX row for that unit.
                    strCom = "INSERT INTO ##TMPART SELECT K.SIFRA_ART, Substring(K.IMEART,1,30), K.EDMERA," & _
                             " K.NOM, S.CENA, K.MALCENA, S.VLEZ - S.IZLEZ AS ZALIHA, T.ProcOsn," & _
                             " K.SodrziEd, K.GotCena, K.KolkuDrg" & _
                             " FROM KATART K INNER JOIN LANVENEX S ON K.SIFRA_ART=S.SIFRA_ART AND S.SIFRA_OE = @SifOE"
                Else
                    strCom = "INSERT INTO ##TMPART SELECT K.SIFRA_ART, Substring(K.IMEART,1,30), K.EDMERA," & _
                             " K.NOM, K.DOGCENA, K.MALCENA, S.VLEZ - S.IZLEZ AS ZALIHA, T.ProcOsn," & _
                             " K.SodrziEd, K.GotCena, K.KolkuDrg" & _
                             " FROM KATART K INNER JOIN LANVENEX S ON K.SIFRA_ART=S.SIFRA_ART AND S.SIFRA_OE = @SifOE"
                End If
                ' This text lands inside the LANVENEX join condition, so it must be appended before
                ' the Tarifi join. Without the checkbox, an article with VLEZ of zero in that unit
                ' is left out.
                If Not chkSiteArt.Checked Then strCom = strCom & " AND S.VLEZ <>0 "
                ' The Tarifi join supplies ProcOsn and, being an inner join, drops articles whose
                ' tariff is missing. Inactive articles are excluded.
                strCom = strCom & " INNER JOIN Tarifi T ON K.Sifra_Tar = T.Sifra_Tar WHERE (K.Aktiven IS NULL OR K.Aktiven<>'N')"
                ' In document mode, only articles that appear on the lines of the selected
                ' documents are exported.
                If PratiDokVoScan = "D" Then
                    strCom = strCom & " AND K.Sifra_Art IN (SELECT DISTINCT Sifra_Art FROM Stavr WHERE DokrID IN (SELECT DokrID FROM ##TmpDokr))"
                End If
                .CommandText = strCom
                .ExecuteNonQuery()
                strCom = "bcp ##TMPART out """ & PatekaRaskn & "Katart.txt"" -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                PokreniBcp(strCom)
                TekstPoraki.Text = TekstPoraki.Text & "Prefrleni se artiklite" & ChrW(13) & ChrW(10)
                System.Windows.Forms.Application.DoEvents()
                .CommandText = "CREATE TABLE ##TMPBAR (SIFRA_Art varchar(20), NOM CHAR(25))"
                .ExecuteNonQuery()
                napraveni.Add("##TMPBAR")
                ' Barcodes are exported only for articles already in ##TMPART, with nom cut to 25
                ' characters to fit the column.
                .CommandText = "INSERT INTO ##TMPBAR SELECT Sifra_Art, Substring(nom,1,25) FROM ABarKod " & _
                               "WHERE Sifra_Art IN (SELECT Sifra_Art FROM ##TMPART) "
                .ExecuteNonQuery()
                strCom = "bcp ##TMPBAR out """ & PatekaRaskn & "ABARKOD.txt"" -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                PokreniBcp(strCom)
                TekstPoraki.Text = TekstPoraki.Text & "Prefrleni se bar-kodovi" & ChrW(13) & ChrW(10)
                System.Windows.Forms.Application.DoEvents()

                ' Holds the highest document number per document type for the unit, ignoring
                ' numbers of 1000000 and above.
                .CommandText = "CREATE TABLE ##TmpBrDok (SIFRA_Dok smallint, Broj_Dok int, Sifra_Oe smallint)"
                .ExecuteNonQuery()
                napraveni.Add("##TmpBrDok")
                ' In ScanSamoNar mode, the salesperson code is matched against Naracki.Sifra_OE
                ' and written as the unit. Otherwise Dokr and Naracki are read for the listed
                ' types under @SifOE.
                If ScanSamoNar = "D" Then
                    .CommandText = "INSERT INTO ##TMPBRDOK SELECT Sifra_Nar, Max(Broj_Nar), @SifPat FROM Naracki" & _
                                   " WHERE Sifra_Nar IN (81, 82) AND Sifra_OE=@SifPat" & _
                                   " AND Broj_Nar < 1000000 " & _
                                   " GROUP BY Sifra_Nar, sifra_oe"
                    .ExecuteNonQuery()
                Else
                    .CommandText = "INSERT INTO ##TMPBRDOK SELECT Sifra_Dok, Max(Broj_Dok), @SifOE FROM Dokr" & _
                                " WHERE Sifra_Dok IN (81, 82, 83, 84, 85, 86, 87) AND Sifra_OE=@SifOE" & _
                                " AND Broj_Dok < 1000000 " & _
                                 " GROUP BY Sifra_dok, sifra_oe"
                    .ExecuteNonQuery()
                    .CommandText = "INSERT INTO ##TMPBRDOK SELECT Sifra_Nar, Max(Broj_Nar), @SifOE FROM Naracki" & _
                                   " WHERE Sifra_Nar IN (88, 89) AND Sifra_OE=@SifOE" & _
                                   " AND Broj_Nar < 1000000 " & _
                                   " GROUP BY Sifra_Nar, sifra_oe"
                    .ExecuteNonQuery()

                End If
                ' This row always uses @SifPat. Outside ScanSamoNar mode, txtSifOE_Validated
                ' copies the unit code into txtSifPat, so here it normally equals the unit.
                .CommandText = "INSERT INTO ##TMPBRDOK SELECT Sifra_Dok, Max(Broj_Dok), @SifPat FROM AnFinDok" & _
                               " WHERE Sifra_Dok=380 AND Sifra_OE=@SifPat" & _
                               " AND Broj_Dok < 1000000 GROUP BY Sifra_Dok, sifra_oe"
                .ExecuteNonQuery()

                ' When no number was found at all, one row of 0, 0 and the unit or salesperson
                ' code is inserted, so BRDOK.txt is never empty.
                Dim iBroj As Integer = 0
                .CommandText = "SELECT COUNT(*) FROM ##TmpBrDok"
                dr = .ExecuteReader
                If dr.Read Then
                    iBroj = Konv.ObjVoInt(dr(0))
                End If
                dr.Close()
                If iBroj = 0 Then
                    If ScanSamoNar = "D" Then
                        .CommandText = "INSERT INTO ##TmpBrDok VALUES (0,0,@SifPat)"
                    Else
                        .CommandText = "INSERT INTO ##TmpBrDok VALUES (0,0,@SifOE)"
                    End If
                    .ExecuteNonQuery()
                End If

                strCom = "bcp ##TMPBRDOK out """ & PatekaRaskn & "BRDOK.txt"" -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                PokreniBcp(strCom)
                TekstPoraki.Text = TekstPoraki.Text & "Prefrleni se broevi na dok." & ChrW(13) & ChrW(10)
                System.Windows.Forms.Application.DoEvents()

                ' Balances are exported only in salesperson mode. The code expects the procedure,
                ' called with @StaviVoTabela "D", to leave its result in ##TmpSld.
                If KomintZaPat = "D" Then
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_SaldoKom_Od_Do"
                    ' The text-query parameters are cleared so that only the procedure's own
                    ' parameters are sent.
                    .Parameters.Clear()
                    If ScanSamoNar = "D" Then
                        .Parameters.Add(New SqlParameter("@Sifra_Pat", txtSifPat.Text))
                    Else
                        .Parameters.Add(New SqlParameter("@Sifra_Pat", txtSifOE.Text))
                    End If
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", System.DBNull.Value))
                    .Parameters.Add(New SqlParameter("@StaviVoTabela", "D"))
                    ' @Kto is passed only when DefKonto is not blank after trimming.
                    Dim strKonto As String = TekParam.ZemiStr("DefKonto").Trim
                    If strKonto <> "" Then .Parameters.Add(New SqlParameter("@Kto", strKonto))
                    If ScanSaldoOrg = "D" OrElse ScanSaldoOrg = "P" Then
                        .Parameters.Add(New SqlParameter("@SaldoOdEdnaOE", ScanSaldoOrg))
                    End If
                    .ExecuteNonQuery()
                    ' The table is recorded only after the procedure succeeds, and it is removed
                    ' from the list once dropped, so the cleanup never drops it twice.
                    napraveni.Add("##TmpSld")
                    strCom = "bcp ##TmpSld out """ & PatekaRaskn & "SaldaKup.txt"" -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                    PokreniBcp(strCom)
                    TekstPoraki.Text = TekstPoraki.Text & "Prefrleni se salda kup." & ChrW(13) & ChrW(10)
                    System.Windows.Forms.Application.DoEvents()
                    ' The command type is switched back to Text because the DROP is plain SQL.
                    .CommandType = CommandType.Text
                    .CommandText = "DROP TABLE ##TmpSld"
                    .ExecuteNonQuery()
                    napraveni.Remove("##TmpSld")
                End If


                ' Partitions are exported in every mode, with no filter parameters. The code
                ' expects the procedure to fill ##TmpPodelbi.
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajPodelbiKup"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@StaviVoTabela", "D"))
                .ExecuteNonQuery()
                napraveni.Add("##TmpPodelbi")
                strCom = "bcp ##TmpPodelbi out """ & PatekaRaskn & "PodelbiK.txt"" -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                PokreniBcp(strCom)
                TekstPoraki.Text = TekstPoraki.Text & "Prefrleni se podelbi za kup." & ChrW(13) & ChrW(10)
                System.Windows.Forms.Application.DoEvents()

                If PratiDokVoScan = "D" Then
                    ' Runs before the final drops and builds its own document filter from the form
                    ' fields.
                    PratiDokumVoScan()
                End If

                ' Reset is required because the command was last used for a stored procedure.
                ' Without it, each DROP text would be sent as a procedure name.
                .CommandType = CommandType.Text
                .CommandText = "DROP TABLE ##TMPKOM"
                .ExecuteNonQuery()
                .CommandText = "DROP TABLE ##TMPART"
                .ExecuteNonQuery()
                .CommandText = "DROP TABLE ##TMPBAR"
                .ExecuteNonQuery()
                .CommandText = "DROP TABLE ##TMPOBJ"
                .ExecuteNonQuery()
                .CommandText = "DROP TABLE ##TMPFRI"
                .ExecuteNonQuery()
                .CommandText = "DROP TABLE ##TMPBRDOK"
                .ExecuteNonQuery()
                .CommandText = "DROP TABLE ##TmpPodelbi"
                .ExecuteNonQuery()
                If PratiDokVoScan = "D" Then
                    .CommandText = "DROP TABLE ##TmpDokr"
                    .ExecuteNonQuery()
                End If
                ' The batch runs only after every file is written and every work table is dropped.
                DosObrabScan()
            End With
        Catch ex As Exception
            ' Any failure stops the export here. Files already written stay in place, and the
            ' work tables made so far are dropped.
            MessageBox.Show(ex.Message)
            ' dr is Nothing when the failure happened before the count query ran.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
            If napraveni.Count > 0 Then
                Dim strBrisi As String = ""
                For Each ime As String In napraveni
                    ' Builds one batch with a guarded DROP for each recorded table. The OBJECT_ID
                    ' check in tempdb skips tables that the normal path had already dropped.
                    strBrisi = strBrisi & "IF OBJECT_ID('tempdb.." & ime & "') IS NOT NULL DROP TABLE " & ime & " "
                Next
                Dim cmdBrisi As New SqlCommand(strBrisi, cn)
                Try
                    ' Cleanup errors are swallowed, so the message already shown stays the only
                    ' one.
                    cmdBrisi.ExecuteNonQuery()
                Catch
                End Try
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Exports document lines for the same date range, VlIzl, Sifra_Za and region or city filter as
    ''' ##TmpDokr. It adds optional unit and document-type conditions, and writes the result to
    ''' PrimiD1.txt.
    ''' </summary>
    Private Sub PratiDokumVoScan()
        Dim cmd As New SqlCommand
        Dim strCom As String
        Dim napravena As Boolean = False
        Try
            With cmd
                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.Text
                DodajParametri(cmd)
                .CommandText = "CREATE TABLE ##TMPstavr (Tip char(3), Broj Char(6), Sifra_Kup char(6), Rabat decimal(6,2), " & _
                               "Rok smallint, Sifra_Art varchar(20), Kolic decimal(18,4), Cena decimal(18,4), Cdatum_Dok char(10), Sifra_OE smallint)"
                .ExecuteNonQuery()
                ' Set only after the CREATE succeeds, so the handler drops the table only if it
                ' exists.
                napravena = True
                ' The price is DokCena as is when DanDokCena is 'D'. Otherwise it is DokCena
                ' raised by Posn percent and rounded to two decimals, so 100 with Posn 18 gives
                ' 118.00. The date becomes day.month.year without leading zeros, so day 5 of month
                ' 3 gives 5.3 followed by the year, which fits char(10).
                strCom = "INSERT INTO ##TmpStavr SELECT S.Sifra_Dok, S.Broj_Dok, D.Sifra_Kup, S.Uces, D.Rok, " & _
                         "S.Sifra_Art, S.Kolic, (Case WHEN S.DanDokCena='D' Then S.DokCena Else Round(S.DokCena*(1+S.Posn/100),2) End)," & _
                         "rtrim(Cast(Day(S.Datum_Dok) as char(2)))+'.'+rtrim(Cast(month(S.Datum_Dok) as char(2)))+'.'+" & _
                         "Cast(Year(S.Datum_Dok) as char(4)), S.Sifra_Oe " & _
                         "FROM Stavr S INNER JOIN Dokr D ON S.DokrID=D.DokrID" & _
                         " WHERE S.Datum_Dok>='" & VoSqlDat(txtDatOd.Value) & "'" & _
                         " AND S.Datum_Dok<='" & VoSqlDat(txtDatDo.Value) & "' AND S.VlIzl='I' AND D.Sifra_Za=1" & _
                         " AND D.Sifra_Kup IN (SELECT Sifra_Kup FROM Komint WHERE Sifra_Reg=@SifReg1"
                If txtSifReg2.Text <> "" Then strCom = strCom & " OR Sifra_Reg = @SifReg2"
                If txtSifReg3.Text <> "" Then strCom = strCom & " OR Sifra_Reg = @SifReg3"
                If txtSifReg4.Text <> "" Then strCom = strCom & " OR Sifra_Reg = @SifReg4"
                If txtGrad.Text <> "" Then strCom = strCom & " OR Sifra_Grad = @Grad"
                strCom = strCom & ")"
                If txtSifOE.Text <> "" Then strCom = strCom & " AND S.Sifra_OE=@SifOE"
                If txtSifDok.Text <> "" Then strCom = strCom & " AND S.Sifra_Dok=@SifDok"
                strCom = strCom & " ORDER BY D.DokrID, S.DokId"
                .CommandText = strCom
                .ExecuteNonQuery()
                strCom = "bcp ##TMPstavr out """ & PatekaRaskn & "PrimiD1.txt"" -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                PokreniBcp(strCom)
                TekstPoraki.Text = TekstPoraki.Text & "Prefrleni se dokumentite" & ChrW(13) & ChrW(10)
                System.Windows.Forms.Application.DoEvents()
                .CommandText = "DROP TABLE ##TmpStavr"
                .ExecuteNonQuery()
                napravena = False
            End With
        Catch ex As Exception
            ' A failure here drops this step's work table and passes the error on, so Eksportiraj
            ' shows it, drops its tables and does not run the batch.
            If napravena Then
                cmd.CommandText = "DROP TABLE ##TmpStavr"
                cmd.ExecuteNonQuery()
            End If
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Callers pass the full command line starting with "bcp ". The first four characters are cut
    ''' off to leave only the arguments.
    ''' </summary>
    Private Sub PokreniBcp(ByVal pKomanda As String)
        ' The exit code is checked, so a failed bcp stops the export before the scanner batch.
        Dim psi As New ProcessStartInfo("bcp", pKomanda.Substring(4))
        ' Shell execute must be off for CreateNoWindow to take effect when starting the executable
        ' directly.
        psi.UseShellExecute = False
        psi.CreateNoWindow = True
        Using p As Process = Process.Start(psi)
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception("bcp: " & p.ExitCode.ToString())
        End Using
    End Sub
    ''' <summary>
    ''' Picks the batch file from PatekaIzv and waits for it to finish, because Shell is called with
    ''' Wait set to True.
    ''' </summary>
    Private Function DosObrabScan() As Boolean
        Dim BakcomScan As String

        Dim vrati As Boolean = True
        ' The alternative batch is used only for the CALNOREL firm when the new-version box is cleared.
        If TekParam.KojaFirma = "CALNOREL" AndAlso Not chkPoNovo.Checked Then
            vrati = False
        End If
        If Not vrati Then
            BakcomScan = PatekaIzv & "wsladst.bat"
        Else
            BakcomScan = PatekaIzv & "wslad.bat"
        End If
        Shell(BakcomScan, AppWinStyle.MaximizedFocus, True)
        Return True
    End Function

    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        If ScanSamoNar <> "D" Then
            txtSifPat.Text = txtSifOE.Text
            lblImePat.Text = ""
        End If
    End Sub

End Class
