' Exports chosen data for one organisational unit to text files in the PatekaRaskn folder, one
' file per data set. After the form is laid out and defaulted, IzvrsiObrabotka calls Eksportiraj.
' Eksportiraj builds one SqlCommand with the @SifraOE and @OdDatum parameters and, for each
' checkbox, calls either a Pref* method or a Brisi* method. A Pref* method fills a global temp
' table named after the unit code, then runs bcp through Shell to write that table to a file. A
' Brisi* method empties the matching file instead, and Eksportiraj ends by dropping every temp
' table.
Imports System.Data.SqlClient
Imports System.IO
Partial Public Class ObrPrefMaticVoObj
    Inherits ObrOpst
	''' <summary>
	''' Read once when the form is built; "D" makes PrefArtikli export only articles that have a
	''' LanveNex row for this unit.
	''' </summary>
	Dim bZemiArtZaKasaSamoZaOE As String = TekParam.ZemiStr("ZemiArtZaKasaSamoZaOE")

	Dim GreskaProv As New ErrorProvider
    ''' <summary>
    ''' With As New on a multi-name Dim, each name gets its own new Label instance, not a shared
    ''' one.
    ''' </summary>
    Dim lblPoslArt, lblDena, lblOrgEd, lblOrgEd2, lblImeOE1 As New Label
    Private WithEvents txtBrDena As New NumTextBox(True)
    Private WithEvents txtOrgEd1 As New TugaSifra("OrgEd", 3, lblImeOE1, GreskaProv, True)
    Private WithEvents txtOrgEd2 As New OpstTextBox
    ''' <summary>
    ''' When "N", every Brisi* method returns at once, so the previous file for an unchecked data
    ''' set is left untouched.
    ''' </summary>
    Dim bBrisiAkoNeZema As String = TekParam.ZemiStr("BrisiAkoNeZema")
    ''' <summary>
    ''' One character per checkbox, in the order articles, states, prices, cards; DrugoLoad pads it
    ''' and reads the first four characters.
    ''' </summary>
    Dim bPrevzStiklDef As String = TekParam.ZemiStr("PrevzStiklDef")
    ''' <summary>
    ''' "D" adds the supplier export to the article export, or adds emptying KomArt1.txt when
    ''' articles are unchecked.
    ''' </summary>
    Dim bPrefKomKtoArt As String = TekParam.ZemiStr("pref_kom_kto_art")
    Dim grCekiraj As New GroupBox
    Dim chArt, chSost, chCeni, chKart As New OpstCheckBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function


    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.2)
        DodPoleOpisMe("m-poslart", 3, lblPoslArt, txtBrDena, lblDena, 10)

        NadoluTekMe(0.4)
        DodPoleOpisMe("m-sostceni", 3, lblOrgEd, txtOrgEd1, lblImeOE1, 20)
        ' The second unit row appears only when Zemi.MojaOrgEd1 is set; DrugoLoad and PrefLanveNex
        ' test the same condition.
        If Zemi.MojaOrgEd1 <> "" Then
            DodPoleMe("prazen", 3, lblOrgEd2, txtOrgEd2)
        End If

        NadoluTekMe(-0.4)
        ZavrsiNovBezGroup()

        NovGroup(grCekiraj)

        NadoluTek(-0.8)

        DodPoleCheckBox("m-vklart", chArt)

        DodPoleCheckBox("m-vklsost", chSost)

        DodPoleCheckBox("m-vklceni", chCeni)

        DodPoleCheckBox("vkl-kart", chKart)

        NadoluTek(-0.3)
        ZavrsiGroup(420)
    End Sub

    Protected Overrides Sub DrugoLoad()


        ' The unit code is fixed and locked. Its text is both the @SifraOE value and the suffix of
        ' every ##temp table name, so each unit works in its own set of global tables.
        txtOrgEd1.Text = Zemi.MojaOrgEd
        txtOrgEd1.Enabled = False

        If Zemi.MojaOrgEd1 <> "" Then
            txtOrgEd2.Text = Zemi.MojaOrgEd1
            txtOrgEd2.Enabled = False

        End If
        ' Default window of 3 days; Eksportiraj negates it, so 3 gives @OdDatum = today minus
        ' three days.
        txtBrDena.Text = "3"
        lblDena.Text = resTek.GetStrRob("p-denovi")

        ' PadLeft pads only shorter values, so every Substring below is in range. Example: "N"
        ' becomes "DDDN" (first three boxes checked, cards unchecked) and an empty setting becomes
        ' "DDDD". Extra characters beyond four are ignored.
        bPrevzStiklDef = bPrevzStiklDef.PadLeft(4, "D"c)
        If bPrevzStiklDef.Substring(0, 1) = "X" Then
            chArt.Visible = False
        Else
            If bPrevzStiklDef.Substring(0, 1) <> "N" Then chArt.Checked = True
        End If
        If bPrevzStiklDef.Substring(1, 1) = "X" Then
            chSost.Visible = False
        Else
            If bPrevzStiklDef.Substring(1, 1) <> "N" Then chSost.Checked = True
        End If
        If bPrevzStiklDef.Substring(2, 1) = "X" Then
            chCeni.Visible = False
        Else
            ' Unlike the other three boxes, prices are checked only by an explicit "D"; any other
            ' letter except "X" leaves the box unchecked.
            If bPrevzStiklDef.Substring(2, 1) = "D" Then chCeni.Checked = True
        End If
        If bPrevzStiklDef.Substring(3, 1) = "X" Then
            chKart.Visible = False
        Else
            If bPrevzStiklDef.Substring(3, 1) <> "N" Then chKart.Checked = True
        End If

        ' Layout tweak that makes room for the message box, with a larger upward shift when
        ' Zemi.MeniProdDali is "D".
        grCekiraj.Width -= 120
        TekstPoraki.Top += 40
        TekstPoraki.Height -= 40
        If Zemi.MeniProdDali = "D" Then
            TekstPoraki.Top -= 110
            TekstPoraki.Height -= 20
        End If

    End Sub

    Protected Overrides Function TocnaVisina() As Integer

        Return 460
    End Function

    Protected Overrides Sub IzvrsiObrabotka()

        ' Eksportiraj catches its own exceptions, so the call below and the focus move run even
        ' after a failed export.
        Eksportiraj()

        DosSraboti()
        Me.ActiveControl = cmdKraj
    End Sub
    Private Sub Eksportiraj()
        Dim bKatPrefrleni As Boolean = True
        ' Negated so that AddDays moves back in time; the result becomes @OdDatum.
        Dim iBrDena As Int32 = -TxtVoInt(txtBrDena.Text)
        Dim cmdTek As New SqlCommand

        ' This one command is passed to every Pref* method, so the two parameters added here are
        ' visible in all their statements; PrefLanveNex adds @SifraOE2 to the same collection.
        Try
            With cmdTek
                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.Text
                .Parameters.AddWithValue("@SifraOE", txtOrgEd1.Text.Trim)
                .Parameters.AddWithValue("@OdDatum", Date.Today.AddDays(iBrDena))
                ' Each data set is either exported or has its file emptied by the matching Brisi*
                ' method (subject to bBrisiAkoNeZema).
                If chArt.Checked Then
                    PrefArtikli(cmdTek, iBrDena)
                    If bPrefKomKtoArt = "D" Then PrefKomKtoArt(cmdTek)
                Else
                    BrisiArtikli()
                    If bPrefKomKtoArt = "D" Then BrisiKomKtoArt()
                End If
                If chSost.Checked = True Then
                    PrefLanveNex(cmdTek, iBrDena)
                Else
                    BrisiSost()
                End If
                If chCeni.Checked = True Then
                    PrefCeni(cmdTek, iBrDena)
                Else
                    BrisiCeni()
                End If
                ' Cards are exported only if KartKor has rows and the firm is not the one named
                ' below. If the box is checked but KartKor is empty, neither PrefKartKor nor
                ' BrisiKart runs, so the old card files stay as they are.
                If chKart.Checked = True Then
                    Dim iCounter As Integer = 0
                    Dim DrCount As New SqlCommand("SELECT Count(*) FROM KartKor", cn)
                    iCounter = ObjVoInt(DrCount.ExecuteScalar)

                    If iCounter > 0 Then

                        Dim sFirma As String = TekParam.KojaFirma.Trim
                        If sFirma <> "KLIENTX" Then
                            PrefKartKor(cmdTek, iBrDena)
                        End If
                    End If
                Else
                    BrisiKart()
                End If

            End With

        Catch ex As Exception
            ' Any failure stops the remaining data sets; the drops below still run because they
            ' sit outside this Try.
            MessageBox.Show(ex.Message)
        End Try

        ' Each drop has its own empty Catch because a table exists only if its Pref* step ran;
        ' dropping a missing table raises an error, which is ignored. Dropping matters because a
        ' later run on the same connection would fail on CREATE TABLE if the table were still
        ' there.
        With cmdTek
            Try
                .CommandText = "DROP TABLE  ##PomKatArt" & txtOrgEd1.Text

                .ExecuteNonQuery()
            Catch

            End Try
            Try
                .CommandText = "DROP TABLE  ##PomABarKod" & txtOrgEd1.Text
                .ExecuteNonQuery()

            Catch

            End Try
            Try
                .CommandText = "DROP TABLE  ##PomLanveNex" & txtOrgEd1.Text
                .ExecuteNonQuery()
            Catch

            End Try
            Try
                .CommandText = "DROP TABLE  ##PomPoslCeni" & txtOrgEd1.Text
                .ExecuteNonQuery()
            Catch

            End Try
            Try
                .CommandText = "DROP TABLE  ##CeniArt" & txtOrgEd1.Text
                .ExecuteNonQuery()
            Catch

            End Try
            Try
                .CommandText = "DROP TABLE  ##TmpRazl" & txtOrgEd1.Text
                .ExecuteNonQuery()
            Catch

            End Try
            Try
                .CommandText = "DROP TABLE  ##PomKartKor" & txtOrgEd1.Text
                .ExecuteNonQuery()
            Catch

            End Try
            Try
                .CommandText = "DROP TABLE  ##PomKartProm" & txtOrgEd1.Text
                .ExecuteNonQuery()
            Catch

            End Try
            Try
                .CommandText = "DROP TABLE  ##PomCenKartKor" & txtOrgEd1.Text
                .ExecuteNonQuery()
            Catch

            End Try
            Try
                .CommandText = "DROP TABLE  ##PomKomKtoArt" & txtOrgEd1.Text
                .ExecuteNonQuery()
            Catch

            End Try
        End With
    End Sub

    Private Sub PrefCeni(ByRef cmdTek As SqlCommand, ByVal iBrDena As Int32)

        With cmdTek
            .CommandText = "CREATE TABLE ##PomPoslCeni" & txtOrgEd1.Text & " (Sifra_Art varchar(20), Kolicina Decimal(18,6), Poc_Cena Decimal(18,6), Kr_cena Decimal(18,6), Razl char(1))"
            .ExecuteNonQuery()
            .CommandText = "CREATE TABLE ##TmpRazl" & txtOrgEd1.Text & " (Sifra_Art varchar(20), Datum smalldatetime, RDokID int)"
            .ExecuteNonQuery()
            ' max(Datum_Dok) and max(RDokID) are taken separately, so the document kept for an
            ' article is the one with the highest ID, whatever its date.
            .CommandText = "INSERT INTO ##TmpRazl" & txtOrgEd1.Text & " SELECT Sifra_art, max(Datum_Dok) Datum, max(RDokID) RDokID FROM RazlCeni WITH(NOLOCK) WHERE Sifra_OE = @SifraOE AND Datum_Dok >= @OdDatum AND (Sifra_Razl='902' OR Sifra_Razl='903')  GROUP BY Sifra_Art"
            .ExecuteNonQuery()
            ' Copies every line of each selected document, so a document picked for one article
            ' also adds its lines for other articles. This step reads RazlCeni without the unit or
            ' date filter, relying on the IDs alone.
            .CommandText = "INSERT INTO ##PomPoslCeni" & txtOrgEd1.Text & " SELECT Sifra_Art, Kolic, PocCena, KrCena, 'R' As Razl FROM RazlCeni WHERE RDokID IN (SELECT RDokID FROM ##TmpRazl" & txtOrgEd1.Text & ")"
            .ExecuteNonQuery()


            .CommandText = "CREATE TABLE ##CeniArt" & txtOrgEd1.Text & " (Sifra_Art varchar(20), Datum smalldatetime, DokID int)"
            .ExecuteNonQuery()
            .CommandText = "INSERT INTO ##CeniArt" & txtOrgEd1.Text & " SELECT Sifra_art, max(Datum_Dok) Datum, max(DokID) DokID FROM Stavr WHERE Sifra_OE = @SifraOE AND Datum_Dok >= @OdDatum AND VlIZl = 'V'  GROUP BY Sifra_Art"
            .ExecuteNonQuery()
            ' Stavr rows get Poc_Cena 0 and carry MagCena as Kr_cena.
            .CommandText = "INSERT INTO ##PomPoslCeni" & txtOrgEd1.Text & " SELECT Sifra_Art, Kolic, 0 As Poc_Cena, MagCena As KrCena, 'S' As Razl FROM Stavr WHERE DokID IN (SELECT DokID FROM ##CeniArt" & txtOrgEd1.Text & ")"
            .ExecuteNonQuery()
            ' bcp runs in a separate session but can still read the ## table while this connection
            ' keeps it alive. -c writes character-mode text.
            Dim cmd As String = "bcp ##PomPoslCeni" & txtOrgEd1.Text & " out " & PatekaRaskn & "PoslCeni.txt -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
            ' With Wait set to True, Shell blocks until bcp exits, so the next step starts only
            ' after the file is written.
            Dim r As Integer = Shell(cmd, AppWinStyle.MinimizedNoFocus, True)
            TekstPoraki.Text &= "Prefrleni se razliki" & vbCrLf
            ' Lets the message box repaint between these long blocking steps.
            Application.DoEvents()
        End With
    End Sub

    Private Sub PrefLanveNex(ByRef cmdTek As SqlCommand, ByVal iBrDena As Int32)
        With cmdTek
            .CommandText = "CREATE TABLE ##PomLanveNex" & txtOrgEd1.Text & " (Sifra_Art varchar(20), Cena decimal(18,6), Kolicina decimal (18,6)) "
            .ExecuteNonQuery()
            ' Quantity is the row's Vlez minus IZlez, for example 10 in and 4 out gives 6.
            Dim strSQL As String = "INSERT INTO ##PomLanveNex" & txtOrgEd1.Text & " SELECT Sifra_Art, Cena, (Vlez - IZlez) as Kolicina FROM LanveNex WITH(NOLOCK) WHERE Sifra_OE = @SifraOE"
            .CommandText = strSQL

            .ExecuteNonQuery()
            If Zemi.MojaOrgEd1 <> "" Then
                ' Rows of the second unit go into the same table, so LanveNex1.txt holds both
                ' units without a unit column to tell them apart.
                strSQL = "INSERT INTO ##PomLanveNex" & txtOrgEd1.Text & " SELECT Sifra_Art, Cena, (Vlez - IZlez) as Kolicina FROM LanveNex " & _
                " WHERE Sifra_OE = @SifraOE2"
                .CommandText = strSQL
                ' Adds the parameter to the shared command, so this method can run only once per
                ' command object; a second call would add the name again.
                .Parameters.AddWithValue("@SifraOE2", txtOrgEd2.Text.Trim)
                .ExecuteNonQuery()
            End If
        
            Dim cmd As String = "bcp ##PomLanveNex" & txtOrgEd1.Text & " out " & PatekaRaskn & "LanveNex1.txt -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot

            Dim r As Integer = Shell(cmd, AppWinStyle.MinimizedNoFocus, True)
            TekstPoraki.Text &= "Prefrleni se sostojbi/ceni" & vbCrLf
            Application.DoEvents()
        End With
    End Sub
    Private Sub PrefArtikli(ByRef cmdTek As SqlCommand, ByVal iBrDena As Int32)

        Dim cmd As String
        With cmdTek
            ' Column sizes match the KatArt columns selected below, except Lokacija, which is cut
            ' to five characters by SUBSTRING.
            .CommandText = "CREATE TABLE ##PomKatArt" & txtOrgEd1.Text & " (Sifra_Art varchar (20), ImeArt char(40), ImeArt2 char(40), EdMera char(5), Alt_Ime char(40), Sifra_Podg char(6), Sifra_Tar char(3), Kto char(6), SMatUsl char(1), DaliSurov char(1), Fakturna numeric(12,4),  Nabavna numeric(12,4), DogCena numeric(12,4), MalCena numeric(12,4), GotCena numeric(12,4), SpeCena numeric(12,4), Nom char(25), SMin_Sost numeric(12,4), SMax_Sost numeric(12,4), SOpt_Sost numeric(12,4), Lokacija char (5), ImaBroevi int, ImaKomerc int, Aktiven char(1), Rok_Tra SmallDateTime, MKProiz char(1))"
            .ExecuteNonQuery()
            cmd = "INSERT INTO ##PomKatArt" & txtOrgEd1.Text & " (Sifra_Art, ImeArt, ImeArt2, EdMera, Alt_Ime, Sifra_Podg, Sifra_Tar, Kto, SMatUsl, DaliSurov, Fakturna, Nabavna, DogCena, MalCena, GotCena, SpeCena, Nom, SMin_Sost, SMax_Sost, SOpt_Sost, Lokacija, ImaBroevi, ImaKomerc, Aktiven, Rok_Tra, MKProiz) SELECT A.Sifra_Art, A.ImeArt, A.ImeArt2, A.EdMera, A.Alt_Ime, A.Sifra_Podg, A.Sifra_Tar, A.Kto, A.SMatUsl, A.DaliSurov, A.Fakturna, A.Nabavna, A.DogCena, A.MalCena, A.GotCena, A.SpeCena, A.Nom, A.SMin_Sost, A.SMax_Sost, A.SOpt_Sost, SUBSTRING(A.Lokacija,1,5), A.ImaBroevi, A.ImaKomerc, A.Aktiven, A.Rok_Tra, A.MKProiz FROM KatArt A WITH(NOLOCK) "
            If bZemiArtZaKasaSamoZaOE = "D" Then
                ' The join is placed before WHERE, so only articles with a LanveNex row for
                ' @SifraOE are considered.
                cmd += " INNER JOIN LanveNex S ON A.Sifra_Art=S.Sifra_Art AND S.Sifra_OE=@SifraOE "
            End If
            ' An article qualifies if it was changed or added on or after @OdDatum, or had an
            ' incoming Stavr line for this unit in that window.
            cmd += "WHERE A.IzmenetNa >= @OdDatum OR A.DodadenNa >= @OdDatum OR A.Sifra_Art IN (SELECT DISTINCT Sifra_Art FROM Stavr WITH(NOLOCK) WHERE Sifra_OE = @SifraOE AND Datum_Dok >= @OdDatum AND VlIzl = 'V')"
            .CommandText = cmd

            .ExecuteNonQuery()
            Dim strCmd As String = "bcp ##PomKatArt" & txtOrgEd1.Text & " out " & PatekaRaskn & "KatArt1.txt -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot

            Dim r As Integer = Shell(strCmd, AppWinStyle.MinimizedNoFocus, True)
            TekstPoraki.Text &= "Prefrleni se artikli" & vbCrLf
            Application.DoEvents()

            .CommandText = "CREATE TABLE ##PomABarKod" & txtOrgEd1.Text & " (Sifra_Art varchar(20), Nom char(25))"
            .ExecuteNonQuery()
            ' Barcodes use only the changed/added test, without the Stavr or LanveNex filters, so
            ' their article set can differ from KatArt1.txt.
            .CommandText = "INSERT INTO ##PomABarKod" & txtOrgEd1.Text & " SELECT Sifra_Art, Nom FROM ABarKod WHERE Sifra_Art IN (SELECT Sifra_Art FROM KatArt WHERE IzmenetNa >= @OdDatum OR  DodadenNa >= @OdDatum)"
            .ExecuteNonQuery()
            strCmd = "bcp ##PomABarKod" & txtOrgEd1.Text & " out " & PatekaRaskn & "ABarKod1.txt -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot

            r = Shell(strCmd, AppWinStyle.MinimizedNoFocus, True)
            TekstPoraki.Text &= "Prefrleni se bar-kodovi" & vbCrLf
            Application.DoEvents()
        End With
    End Sub
    Private Sub PrefKartKor(ByRef cmdTek As SqlCommand, ByVal iBrDena As Int32)
        With cmdTek
            ' Card users are exported across all units; there is no @SifraOE filter here.
            .CommandText = "CREATE TABLE ##PomKartKor" & txtOrgEd1.Text & " (Sifra_OE smallint, Sifra_Kor varchar (20), ImeKor varchar(40), SMesto varchar(20), Adresa varchar(30), Posta char(5), Telefon char(12), LK char(15), Aktiven char(1), Novi_Limi decimal(18,6), Sifra_TipKartKor smallint, Poc_Popust decimal(6,2), Fix_Popust decimal(6,2), ImeKor2 varchar(40), MaticenBr2 varchar(15), ImeKor3 varchar(40), MaticenBr3 varchar(15), RegBrLK varchar(10))"
            .ExecuteNonQuery()
            ' The LEFT JOIN keeps users whose type has no TipKartKor row, and their Fix_Popust is
            ' then null.
            Dim cmd As String = "INSERT INTO ##PomKartKor" & txtOrgEd1.Text & " (Sifra_OE, Sifra_Kor, ImeKor, SMesto, Adresa, Posta, Telefon, LK, Aktiven, Novi_Limi, Sifra_TipKartKor, Poc_Popust, Fix_Popust, ImeKor2, MaticenBr2, ImeKor3, MaticenBr3, RegBrLK) SELECT K.Sifra_OE, K.Sifra_Kor, K.ImeKor, K.SMesto, K.Adresa, K.Posta, K.Telefon, K.LK, K.Aktiven, K.Novi_Limi, K.Sifra_TipKartKor, K.Poc_Popust, T.Fix_Popust,K.ImeKor2, K.MaticenBr2, K.ImeKor3, K.MaticenBr3, K.RegBrLK FROM KartKor K WITH(NOLOCK) LEFT OUTER JOIN TipKartKor T ON K.Sifra_TipKartKor=T.Sifra_TipKartKor WHERE K.IzmenetNa >= @OdDatum OR  K.DodadenNa >= @OdDatum"
            .CommandText = cmd
            .ExecuteNonQuery()
            Dim strCmd As String = "bcp ##PomKartKor" & txtOrgEd1.Text & " out " & PatekaRaskn & "KartKor1.txt -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
            Dim r As Integer = Shell(strCmd, AppWinStyle.MinimizedNoFocus, True)
            TekstPoraki.Text &= "Prefrleni se korisnici na kartici" & vbCrLf
            Application.DoEvents()


            .CommandText = "CREATE TABLE ##PomKartProm" & txtOrgEd1.Text & " (Sifra_Kor varchar (20), Saldo decimal(14,2), Dolzi_Mes decimal(14,2))"
            .ExecuteNonQuery()
            ' Balance over all history. Example: Dolzi 100 this month plus 50 earlier and Pobaruva
            ' 30 gives Saldo 120 and Dolzi_Mes 100, where the current month comes from the
            ' server's GetDate.
            cmd = "INSERT INTO ##PomKartProm" & txtOrgEd1.Text & " (Sifra_Kor, Saldo, Dolzi_Mes) SELECT Sifra_Kor, SUM(Dolzi) - SUM(Pobaruva) , SUM(Case When Month(Datum_Ska)=Month(GetDate()) AND Year(Datum_Ska)=Year(GetDate()) Then Dolzi Else 0 End) FROM KartProm GROUP BY Sifra_Kor"
            .CommandText = cmd
            .ExecuteNonQuery()
            strCmd = "bcp ##PomKartProm" & txtOrgEd1.Text & " out " & PatekaRaskn & "SalKor1.txt -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
            r = Shell(strCmd, AppWinStyle.MinimizedNoFocus, True)
            TekstPoraki.Text &= "Prefrleni se salda na korisnici na kartici" & vbCrLf
            Application.DoEvents()

            .CommandText = "CREATE TABLE ##PomCenKartKor" & txtOrgEd1.Text & " (Sifra_CeniKartKor smallint, Sifra_Art varchar (20), Cena decimal(18,6))"
            .ExecuteNonQuery()
            ' The whole CenKartKor table is exported, with no date or unit filter.
            cmd = "INSERT INTO ##PomCenKartKor" & txtOrgEd1.Text & " SELECT Sifra_CeniKartKor, Sifra_Art, Cena FROM CenKartKor WITH(NOLOCK)"
            .CommandText = cmd
            .ExecuteNonQuery()
            strCmd = "bcp ##PomCenKartKor" & txtOrgEd1.Text & " out " & PatekaRaskn & "CenKor1.txt -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
            r = Shell(strCmd, AppWinStyle.MinimizedNoFocus, True)
            TekstPoraki.Text &= "Prefrleni se ceni za korisnici na kartici" & vbCrLf
            Application.DoEvents()
        End With
    End Sub
    Private Function DosSraboti() As Boolean

        Return True
    End Function
    ''' <summary>
    ''' File.Create truncates an existing file to zero length or creates a new one; Close releases
    ''' the handle at once so bcp or another reader can use the file later.
    ''' </summary>
    Private Sub BrisiArtikli()
        If bBrisiAkoNeZema = "N" Then Exit Sub
        Try
            File.Create(PatekaRaskn & "KatArt1.txt").Close()
            ' Windows file names are not case-sensitive, so this matches the ABarKod1.txt that
            ' PrefArtikli writes.
            File.Create(PatekaRaskn & "AbarKod1.txt").Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message)


        End Try
    End Sub
    Private Sub BrisiKomKtoArt()
        If bBrisiAkoNeZema = "N" Then Exit Sub
        Try
            File.Create(PatekaRaskn & "KomArt1.txt").Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message)


        End Try
    End Sub

    Private Sub BrisiSost()
        If bBrisiAkoNeZema = "N" Then Exit Sub
        Try
            ' Matches LanveNex1.txt from PrefLanveNex despite the different casing.
            File.Create(PatekaRaskn & "Lanvenex1.txt").Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message)


        End Try
    End Sub
    Private Sub BrisiCeni()
        If bBrisiAkoNeZema = "N" Then Exit Sub
        Try
            File.Create(PatekaRaskn & "PoslCeni.txt").Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message)


        End Try
    End Sub
    ''' <summary>
    ''' Empties the same three files that PrefKartKor writes.
    ''' </summary>
    Private Sub BrisiKart()
        If bBrisiAkoNeZema = "N" Then Exit Sub
        Try
            File.Create(PatekaRaskn & "KartKor1.txt").Close()
            File.Create(PatekaRaskn & "CenKor1.txt").Close()
            File.Create(PatekaRaskn & "SalKor1.txt").Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message)


        End Try
    End Sub
    ''' <summary>
    ''' Exports each partner whose Sifra_Kup equals the Kto of some article, taken over all articles
    ''' with no date or unit filter; DISTINCT keeps each partner once.
    ''' </summary>
    Private Sub PrefKomKtoArt(ByRef cmdTek As SqlCommand)
        Dim cmd As String
        With cmdTek
            .CommandText = "CREATE TABLE ##PomKomKtoArt" & txtOrgEd1.Text & " (Sifra_Kup char (6), ImeKup varchar(40))"
            .ExecuteNonQuery()
            cmd = "INSERT INTO ##PomKomKtoArt" & txtOrgEd1.Text & " (Sifra_Kup, ImeKup) select distinct K.Sifra_Kup, K.ImeKup FROM Komint K WITH(NOLOCK) "
            cmd += " INNER JOIN Katart A ON K.Sifra_Kup=A.Kto AND A.Kto is not null and A.Kto <> '''' order by K.sifra_kup "
            .CommandText = cmd
            .ExecuteNonQuery()
            Dim strCmd As String = "bcp ##PomKomKtoArt" & txtOrgEd1.Text & " out " & PatekaRaskn & "KomArt1.txt -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot

            Dim r As Integer = Shell(strCmd, AppWinStyle.MinimizedNoFocus, True)
            TekstPoraki.Text &= "Prefrleni se dobavuva~i po artikli" & vbCrLf
            Application.DoEvents()
        End With
    End Sub
End Class
