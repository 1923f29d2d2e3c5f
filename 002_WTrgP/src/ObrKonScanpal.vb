' Exports article, stock, price and bar-code data for the unit code in txtSifOE into text files
' with bcp, then runs batch files that transfer them. NacrtajEkran lays out the fields and
' DrugoLoad fills defaults and captions. IzvrsiObrabotka then calls Eksportiraj, which fills
' global temporary tables through the shared cmdVoDB, writes each table to a file with PokreniBcp,
' drops it, and finally calls PrenesiVoScanpal. A list of the tables created in a run lets the
' error path drop whatever is left.
Imports System.ComponentModel
Imports System.Data.SqlClient

Partial Public Class ObrKonScanpal
    Inherits ObrOpst

    ''' <summary>
    ''' Shared with txtSifOE, which receives it in its constructor, and bound to this form in
    ''' NacrtajEkran.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider
    Dim lblDenaNanazad As New Label
    Dim txtDenaNanazad As New NumTextBox
    Dim lblSifOE As New System.Windows.Forms.Label
    Dim lblImeOE As New System.Windows.Forms.Label
    ''' <summary>
    ''' Receives lblImeOE and GreskaProv, the same label and error provider that NacrtajEkran places
    ''' beside it.
    ''' </summary>
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)
    Dim lblDaliBrisi As New System.Windows.Forms.Label
    Private WithEvents chDaliBrisi As New OpstCheckBox
    Dim lblSkraten As New System.Windows.Forms.Label
    Private WithEvents chSkraten As New OpstCheckBox
    Dim lblSoPreth As New System.Windows.Forms.Label
    Private WithEvents chSoPreth As New OpstCheckBox
    Dim lblSiteArt As New System.Windows.Forms.Label
    Private WithEvents chSiteArt As New OpstCheckBox
    Dim lblNovSistem As New System.Windows.Forms.Label
    Private WithEvents chNovSistem As New OpstCheckBox

    ''' <summary>
    ''' One command object is reused for every statement of an export. Each branch resets
    ''' connection, timeout and parameters before use, and the error path reuses it to drop leftover
    ''' tables.
    ''' </summary>
    Dim cmdVoDB As New SqlClient.SqlCommand
    Dim iGreska As Integer
    Dim iSifOE As Integer = 1

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'The Call to InitializeComponent is required    
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        ImeObrabotka = ""
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        ImaDodOpc = True
    End Function
    Protected Overrides Function DaliMozePak() As Boolean
        DaliMozePak = False
    End Function

    ''' <summary>
    ''' The left panel holds the unit code, the days-back field and four check boxes, each moved
    ''' down by NadoluTekMe(0.3). The right panel holds only the all-articles box, and DefContainer
    ''' closes the layout after both panels.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-konscanpal", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)


        NovContainer(pnlLev)
        DodPoleOpisMe("p-OE", 3, lblSifOE, txtSifOE, lblImeOE, 30)

        DodPoleMe("m-denapromet", 3, lblDenaNanazad, txtDenaNanazad)


        NadoluTekMe(0.3)
        DodPoleMe("prazen", 23, lblDaliBrisi, chDaliBrisi)


        NadoluTekMe(0.3)
        DodPoleMe("prazen", 20, lblSkraten, chSkraten)

        NadoluTekMe(0.3)
        DodPoleMe("prazen", 20, lblSoPreth, chSoPreth)

        NadoluTekMe(0.3)
        DodPoleMe("prazen", 20, lblNovSistem, chNovSistem)


        NovContainer(pnlDesen)
        DodPoleMe("prazen", 20, lblSiteArt, chSiteArt)


        DefContainer()
    End Sub

    ''' <summary>
    ''' When Zemi.OgraniciSamoNaOrgedVns is non-empty, the unit code is fixed to it and made
    ''' read-only; otherwise it defaults to 1. Check-box captions come from resTek strings, and
    ''' focus starts on the unit code.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 9)

        If Zemi.OgraniciSamoNaOrgedVns <> "" Then
            txtSifOE.Text = Zemi.OgraniciSamoNaOrgedVns
            txtSifOE.ReadOnly = True
        Else
            txtSifOE.Text = "1"
        End If

        chDaliBrisi.Text = resTek.GetStrRob("p-brisi-scan")
        chSkraten.Text = resTek.GetStrRob("p-skrateni-im")
        chSoPreth.Text = resTek.GetStrRob("p-veke-spremeni")
        chSiteArt.Text = resTek.GetStrRob("m-siteart")
        chNovSistem.Text = resTek.GetStrRob("alt-nacin")
        ActiveControl = txtSifOE
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 460
    End Function

    ''' <summary>
    ''' Eksportiraj catches exceptions from its export steps itself, so focus moves to cmdKraj
    ''' whether the export finished or a message was shown.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()

        Eksportiraj()

        ActiveControl = cmdKraj
    End Sub


    Private Sub Eksportiraj()
        Dim sPref As String
        Dim iDenaNaz As Integer
        Dim sLanveNexOs As String

        ' A non-empty Zemi.PrefArtVoScanpal overrides the parameter, so the TekParam value is used
        ' only when the former is empty.
        sPref = TekParam.ZemiStr("pref_art_voscanpal")
        If Zemi.PrefArtVoScanpal <> "" Then
            sPref = Zemi.PrefArtVoScanpal
        End If

        ' An empty unit code stops the export before any table is created. Only emptiness is
        ' checked here.
        If txtSifOE.Text = "" Then
            TekstPoraki.Text = resTek.GetStrRob("nepostoi") + " " + resTek.GetStrRob("p-OE")
            Exit Sub
        End If
        ' Gets a table name right after each CREATE and loses it right after each DROP, so on
        ' failure it names exactly the tables still present.
        Dim napraveni As New List(Of String)
        Try
            '1. Prefrluvawe na site artikli na scanpal

            If Not chSoPreth.Checked Then
                ' "D" writes one Katart file that holds stock and permission columns. Any other
                ' value writes stock and prices to Lanvenex_s.txt, and "A" adds a Katart file without
                ' stock.
                If sPref = "D" Then
                    With cmdVoDB
                        .Connection = cn
                        ' The timeout is in seconds and replaces the SqlCommand default of 30.
                        .CommandTimeout = 500
                        .CommandType = CommandType.Text
                        .Parameters.Clear()
                        ' The parameter stays attached while CommandText changes, so every @SifOE
                        ' in the statements below uses this value.
                        .Parameters.AddWithValue("@SifOE", txtSifOE.Text)
                        ' Global ## tables are needed because bcp runs as a separate process with
                        ' its own connection and cannot see session-local temporary tables.
                        .CommandText = "CREATE TABLE ##TMPART (SIFRA_ART VARCHAR(20), IMEART CHAR(30), EDMERA CHAR(5), NOM CHAR(25), DogCena decimal(18,6), Malcena decimal(18,6), Zaliha decimal(18,6), ProcOsn decimal(6,2), SodrziEd decimal(9,3), ImeArt2 varchar (50), Dozvoleno char(1))"
                        .ExecuteNonQuery()
                        napraveni.Add("##TMPART")


                        ' Names are cut to 30 characters to fit IMEART CHAR(30). ZALIHA is inflow
                        ' minus outflow, so 120 in and 45 out gives 75. Under a left join, an
                        ' article with no LANVENEX row gets a null stock.
                        sLanveNexOs = "INSERT INTO ##TMPART SELECT K.SIFRA_ART, Substring(K.IMEART,1,30), K.EDMERA, K.NOM, K.DOGCENA, K.MALCENA, S.VLEZ - S.IZLEZ AS ZALIHA, T.ProcOsn, K.SodrziEd, K.ImeArt2, O.Dozvoleno FROM KATART K With(NOLOCK) "
                        ' With all articles checked every catalogue article is exported; otherwise
                        ' only articles that have a LANVENEX row for the unit.
                        If chSiteArt.Checked Then
                            sLanveNexOs &= "LEFT OUTER "
                        Else
                            sLanveNexOs &= "INNER "
                        End If
                        sLanveNexOs &= "JOIN LANVENEX S ON K.SIFRA_ART=S.SIFRA_ART " & _
                                    "AND S.SIFRA_OE = @SifOE" & _
                                    " INNER JOIN Tarifi T ON K.Sifra_Tar = T.Sifra_Tar" & _
                                    " LEFT OUTER JOIN OptZalPoOe O ON O.Sifra_Art=K.Sifra_Art AND O.Sifra_Oe=@SifOE"

                        ' When ProvOptDozv is Z, articles whose Dozvoleno is anything but D are
                        ' left out. Articles with no OptZalPoOe row are kept.
                        If TekParam.ProvOptDozv = "Z" Then
                            sLanveNexOs &= " Where (O.Dozvoleno Is Null Or O.Dozvoleno = 'D') "
                        End If
                        .CommandText = sLanveNexOs
                        .ExecuteNonQuery()

                        ' -c writes character format and -C850 uses code page 850. The server and
                        ' login of the current connection are passed on the command line, and
                        ' PokreniBcp strips the leading "bcp " before starting the process.
                        sLanveNexOs = "bcp ##TMPART out ""c:\scanpal\Katart.txt"" -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                        PokreniBcp(sLanveNexOs)

                        ' The export runs on the UI thread, so appending a message and calling
                        ' DoEvents lets the form repaint between long steps.
                        TekstPoraki.Text &= "Prefrleni se artiklite" & vbCrLf
                        Application.DoEvents()

                        .CommandText = "CREATE TABLE ##TMPBAR (SIFRA_Art varchar(20), NOM CHAR(25))"
                        .ExecuteNonQuery()
                        napraveni.Add("##TMPBAR")

                        ' Bar codes are limited to articles already in ##TMPART, so the bar-code
                        ' file matches the article file.
                        .CommandText = "INSERT INTO ##TMPBAR SELECT Sifra_Art, Substring(nom,1,25) FROM ABarKod WHERE Sifra_Art IN (SELECT Sifra_Art FROM ##TMPART) "
                        .ExecuteNonQuery()
                        sLanveNexOs = "bcp ##TMPBAR out ""c:\scanpal\ABARKOD.txt"" -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                        PokreniBcp(sLanveNexOs)

                        TekstPoraki.Text &= "Prefrleni se bar-kodovi" & vbCrLf
                        Application.DoEvents()


                        ' The tables are dropped on success, and napraveni is updated after each
                        ' drop so the error path does not drop them again.
                        .CommandText = "DROP TABLE ##TMPART"
                        .ExecuteNonQuery()
                        napraveni.Remove("##TMPART")

                        .CommandText = "DROP TABLE ##TMPBAR"
                        .ExecuteNonQuery()
                        napraveni.Remove("##TMPBAR")
                    End With
                Else

                    iDenaNaz = Konv.TxtVoInt(txtDenaNanazad.Text)
                    With cmdVoDB
                        .Connection = cn
                        .CommandTimeout = 500
                        .CommandType = CommandType.Text
                        .Parameters.Clear()
                        .Parameters.AddWithValue("@SifOE", txtSifOE.Text)
                        .CommandText = "CREATE TABLE ##TMPSOART (SIFRA_ART CHAR(6), VLEZ Decimal(18,6), IZLEZ Decimal(18,6), CENA Decimal(18,6), Dozvoleno char(1))"
                        .ExecuteNonQuery()
                        napraveni.Add("##TMPSOART")

                        sLanveNexOs = "INSERT INTO ##TMPSOART SELECT S.SIFRA_ART, S.VLEZ, S.IZLEZ, S.CENA, A.Dozvoleno FROM LANVENEX S " & _
                                    "LEFT OUTER JOIN OptZalPoOe A ON S.Sifra_Art=A.Sifra_Art AND A.Sifra_OE=@SifOE " & _
                                    "WHERE S.SIFRA_OE = @SifOE"
                        ' Zero or a negative number of days means no activity filter, so every
                        ' LANVENEX row of the unit is exported.
                        If iDenaNaz > 0 Then
                            ' An article stays if its stock is non-zero or it has a Stavr row for
                            ' the unit dated on or after today minus iDenaNaz days. With 30 days,
                            ' an article with zero stock and a document from 10 days ago is kept.
                            ' VoSqlDat writes the cutoff into the SQL text instead of passing it
                            ' as a parameter.
                            sLanveNexOs &= " AND (S.Vlez-S.Izlez<>0 OR S.Sifra_Art IN (SELECT DISTINCT Sifra_Art FROM Stavr WHERE Sifra_OE=@SifOE AND Datum_Dok>='" & VoSqlDat(Date.Today.AddDays(iDenaNaz * -1)) & "'))"
                        End If
                        If TekParam.ProvOptDozv = "Z" Then
                            sLanveNexOs &= " AND (A.Dozvoleno Is Null Or A.Dozvoleno = 'D') "
                        End If
                        .CommandText = sLanveNexOs
                        .ExecuteNonQuery()

                        ' Adds catalogue articles that have no LANVENEX row, with zero inflow,
                        ' outflow and price, so the file lists every article. NOT IN against
                        ' ##TMPSOART keeps each article to one row.
                        If chSiteArt.Checked Then
                            .CommandText = "INSERT INTO ##TMPSOART (SIFRA_ART, VLEZ, IZLEZ, CENA, Dozvoleno) SELECT K.Sifra_Art, 0,0,0,A.Dozvoleno FROM KATART K " & _
                                            "LEFT OUTER JOIN OptZalPoOe A ON K.Sifra_Art=A.Sifra_Art AND A.Sifra_OE=@SifOE " & _
                                            "WHERE K.Sifra_Art NOT IN (SELECT Sifra_Art FROM ##TMPSOART)"

                            If TekParam.ProvOptDozv = "Z" Then
                                .CommandText &= " AND (A.Dozvoleno Is Null Or A.Dozvoleno = 'D') "
                            End If
                            .ExecuteNonQuery()
                        End If
                        sLanveNexOs = "bcp ##TMPSOART out ""c:\Scanpal\Lanvenex_s.txt"" -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                        PokreniBcp(sLanveNexOs)


                        TekstPoraki.Text &= "Prefrleni se zalihi, ceni" & vbCrLf
                        Application.DoEvents()

                        ' Only A also writes the article and bar-code files. This article table
                        ' has no stock or permission columns, and the ProvOptDozv filter is not
                        ' applied to it.
                        If sPref = "A" Then
                            .CommandText = "CREATE TABLE ##TMPART (SIFRA_ART VARCHAR(20), IMEART CHAR(30), EDMERA CHAR(5), NOM CHAR(25), DogCena decimal(18,6), Malcena decimal(18,6))"
                            .ExecuteNonQuery()
                            napraveni.Add("##TMPART")

                            sLanveNexOs = "INSERT INTO ##TMPART SELECT K.SIFRA_ART, Substring(K.IMEART,1,30), K.EDMERA, K.NOM, K.DOGCENA, K.MALCENA FROM KATART K "
                            If chSiteArt.Checked Then
                                sLanveNexOs &= "LEFT OUTER "
                            Else
                                sLanveNexOs &= "INNER "
                            End If
                            sLanveNexOs &= "JOIN LANVENEX S ON K.SIFRA_ART=S.SIFRA_ART " & _
                                        "AND S.SIFRA_OE = @SifOE"
                            .CommandText = sLanveNexOs

                            .ExecuteNonQuery()

                            sLanveNexOs = "bcp ##TMPART out ""c:\scanpal\Katart.txt"" -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                            PokreniBcp(sLanveNexOs)

                            TekstPoraki.Text &= "Prefrleni se artiklite" & vbCrLf
                            Application.DoEvents()

                            .CommandText = "CREATE TABLE ##TMPBAR (SIFRA_Art varchar(20), NOM CHAR(25))"
                            .ExecuteNonQuery()
                            napraveni.Add("##TMPBAR")

                            .CommandText = "INSERT INTO ##TMPBAR SELECT Sifra_Art, Substring(nom,1,25) FROM ABarKod WHERE Sifra_Art IN (SELECT Sifra_Art FROM ##TMPART) "
                            .ExecuteNonQuery()
                            sLanveNexOs = "bcp ##TMPBAR out ""c:\scanpal\ABARKOD.txt"" -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                            PokreniBcp(sLanveNexOs)

                            TekstPoraki.Text &= "Prefrleni se bar-kodovi" & vbCrLf
                            Application.DoEvents()


                            .CommandText = "DROP TABLE ##TMPART"
                            .ExecuteNonQuery()
                            napraveni.Remove("##TMPART")

                            .CommandText = "DROP TABLE ##TMPBAR"
                            .ExecuteNonQuery()
                            napraveni.Remove("##TMPBAR")
                        End If

                        ' ##TMPSOART is dropped last, after the optional article files have been
                        ' written from their own tables.
                        .CommandText = "DROP TABLE ##TMPSOART"
                        .ExecuteNonQuery()
                        napraveni.Remove("##TMPSOART")
                    End With
                End If

            End If


            ' The transfer runs after the files are written. When chSoPreth is checked, no file is
            ' written and the batch sends whatever files are already in the folder. The returned
            ' value is ignored.
            If PrenesiVoScanpal() Then
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' Tables made by this run are removed so the next run can create them again.
            Try
                cmdVoDB.Parameters.Clear()
                ' Leftover tables are dropped in turn, and DROP needs no parameters. If one drop
                ' fails, the inner Catch ends the cleanup without a second message.
                For Each ime As String In napraveni
                    cmdVoDB.CommandText = "DROP TABLE " & ime
                    cmdVoDB.ExecuteNonQuery()
                Next
            Catch
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Expects a command that begins with "bcp ": the first four characters are removed and the
    ''' rest become the arguments. WaitForExit blocks until bcp finishes, so each file is complete
    ''' before its table is dropped and the steps run strictly in order.
    ''' </summary>
    Private Sub PokreniBcp(ByVal pKomanda As String)
        ' The exit code is checked, so a failed bcp stops the export before the transfer batch.
        Dim psi As New ProcessStartInfo("bcp", pKomanda.Substring(4))
        psi.UseShellExecute = False
        psi.CreateNoWindow = True
        Using p As Process = Process.Start(psi)
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception("bcp: " & p.ExitCode.ToString())
        End Using
    End Sub

    ''' <summary>
    ''' Runs the batch files one after another, waiting for each (Wait = True). The delete batch
    ''' runs only when chDaliBrisi is checked, then the full or short transfer batch runs depending
    ''' on chSkraten. sCom starts as a space, so chNovSistem appends XP as an argument; otherwise
    ''' the batch name only gets a trailing space. Always returns True.
    ''' </summary>
    Private Function PrenesiVoScanpal() As Boolean
        Dim sBatFile As String
        Dim sCom As String

        sBatFile = "c:\scanpal\brisisca.bat"
        If chDaliBrisi.Checked Then
            Shell(sBatFile, AppWinStyle.MaximizedFocus, True)
        End If

        sCom = " "
        If chNovSistem.Checked Then
            sCom &= "XP"
        End If
        If chSkraten.Checked Then
            sBatFile = "c:\scanpal\wpratis.bat" & sCom
            Shell(sBatFile, AppWinStyle.MaximizedFocus, True)
        Else
            sBatFile = "c:\scanpal\wprati.bat" & sCom
            Shell(sBatFile, AppWinStyle.MaximizedFocus, True)
        End If

        Return True
    End Function


    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        Dim s As String
        s = txtSifOE.Text.Trim
    End Sub

End Class
