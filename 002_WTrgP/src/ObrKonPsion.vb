' Exports accounting and stock data from SQL Server into fixed-named wsn_*.txt files under
' PatekaRaskn, then runs a batch file from PsionPath. The form inherits ObrOpst, which drives the
' hooks overridden here. NacrtajEkran asks for a date range, and IzvrsiObrabotka then calls
' Eksportiraj. Eksportiraj fills global temporary tables on the shared connection cn, dumps each
' one with bcp, reports progress in TekstPoraki and drops the tables. iGreska carries the outcome,
' and DosSraboti runs only when it stays 0.
Option Strict Off
Option Explicit On 
Imports System.Data.SqlClient
Public Class ObrKonPsion
    Inherits ObrOpst

    ''' <summary>
    ''' Bound to the form in NacrtajEkran through ContainerControl.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    'Promenlivi
    Dim PsionPath As String
    'Labeli
    Private lblOpis As New Label
    Private lblDatOd As New Label, lblDatDo As New Label
    ''' <summary>
    ''' Shared by Eksportiraj and BrisiTmpTabeli. Its Connection is set to cn in Eksportiraj before
    ''' any table is created, so the cleanup can reuse it without setting it again.
    ''' </summary>
    Private cmdVoDB As New SqlCommand
    ''' <summary>
    ''' 0 after a full export and 1 after any exception. IzvrsiObrabotka reads it to decide whether
    ''' the batch file runs.
    ''' </summary>
    Dim iGreska As Integer
    Dim iSifOE As Integer = 1

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub
    ''' <summary>
    ''' Hooks called by ObrOpst. They give the title shown for this processing and switch off extra
    ''' options and its other optional feature.
    ''' </summary>
    Protected Overrides Function ImeObrabotka() As String
        Return "PODGOTOVKA ZA TRANSFER KON PSION"
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Function DaliMozePak() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' PsionPath is passed to PrevzOdPsion.OdrediPsionPath when the screen is drawn, and DosSraboti
    ''' later puts the batch file name straight after it. The two 8-wide fields od and do become the
    ''' date range sent to sp_ProdPoBrand.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        PrevzOdPsion.OdrediPsionPath(PsionPath)
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-konPsion", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)
        NovBezGroup()
        NadoluTekMe(0.6)
        'o - Datpromet(varchar(8));
        DodLabelaMe("o-datpromet", lblOpis)
        DodPoleMe("od", 8, lblDatOd, txtDatOd)
        DodPoleMe("do", 8, lblDatDo, txtDatDo)
        ZavrsiNovBezGroup()
        ' Only the start date gets a default. The end date keeps whatever the control holds.
        txtDatOd.Value = PrvDatumGod(Now)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    ''' <summary>
    ''' The batch file runs only after a full export. Focus always moves to the exit button, whether
    ''' or not the export succeeded.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Eksportiraj()
        If iGreska = 0 Then DosSraboti()
        Me.ActiveControl = Me.cmdKraj
    End Sub

    ''' <summary>
    ''' The file names are appended directly to PatekaRaskn, so that path must end with a separator.
    ''' Each bcp call uses -c character format with code page 850 and logs in with the stored SQL
    ''' credentials.
    ''' </summary>
    Private Sub Eksportiraj()
        Dim CommandStr As String
        Dim Kreirani As Boolean = False
        iGreska = 0
        Try
            With Me
                CommandStr = "bcp " & ImeNaBazata & "..OrgEd out " & PatekaRaskn & "wsn_dist.txt -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                ' Shell waits for bcp to exit, so each file is complete before the next step runs.
                ' DoEvents then repaints the progress text.
                Shell(CommandStr, AppWinStyle.MinimizedNoFocus, True)
                .TekstPoraki.Text = "Prefrleni se distributeri" & vbNewLine
                Application.DoEvents()

                ' The tables use ## (global temporary) rather than #. bcp opens its own session,
                ' and a local # table would not be visible to it.
                With Me.cmdVoDB
                    .Connection = cn
                    .CommandTimeout = 500
                    .CommandType = CommandType.Text
                    .CommandText = "CREATE TABLE ##TMPBROJ (Sifra_OE smallint, Broj_FRA int, Broj_KAS int)"
                    .ExecuteNonQuery()
                    ' Set right after the first table exists. If that first CREATE fails, no
                    ' cleanup runs.
                    Kreirani = True
                    .CommandText = "CREATE TABLE ##DOKRBROJ (Sifra_OE smallint, Broj_FRA int)"
                    .ExecuteNonQuery()

                    .CommandText = "CREATE TABLE ##FINBROJ (Sifra_OE smallint, Broj_KAS int)"
                    .ExecuteNonQuery()

                    ' Gives the next document number per unit. For example, if the highest
                    ' Broj_Dok for unit 3 is 57, its row gets 58.
                    .CommandText = "INSERT INTO ##DOKRBROJ " & _
                                    "SELECT Sifra_OE, MAX(Broj_Dok)+1 Broj_Fra " & _
                                    "FROM DOKR WHERE Sifra_dok = 1 " & _
                                    "GROUP BY Sifra_OE"
                    .ExecuteNonQuery()

                    .CommandText = "INSERT INTO ##FINBROJ " & _
                                    "SELECT Sifra_OE, MAX(Broj_Dok)+1 Broj_Kas " & _
                                    "FROM AnFINDOK WHERE Sifra_dok = 306 " & _
                                    "GROUP BY Sifra_OE"
                    .ExecuteNonQuery()

                    ' Every OrgEd unit gets a row. A unit with no matching documents gets NULL in
                    ' Broj_fra or Broj_Kas instead of being left out.
                    .CommandText = "INSERT INTO ##TMPBROJ " & _
                                    "SELECT O.Sifra_OE, D.Broj_fra, F.Broj_Kas " & _
                                    "FROM OrgEd O LEFT OUTER JOIN ##DOKRBROJ D " & _
                                    "ON O.Sifra_OE=D.Sifra_OE LEFT OUTER JOIN ##FINBROJ F " & _
                                    "ON O.Sifra_OE=F.Sifra_OE "
                    .ExecuteNonQuery()

                    CommandStr = "bcp ##TMPBROJ out " & PatekaRaskn & "wsn_broj.txt " & _
                        "-c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                    Shell(CommandStr, AppWinStyle.MinimizedNoFocus, True)
                    Me.TekstPoraki.Text &= "Prefrleni se broevi na dokumenti" & vbNewLine
                    Application.DoEvents()

                    .CommandText = "CREATE TABLE ##TMPKOMINT (Sifra_Kup char(6), ImeKup char(40), " & _
                        "SMesto char(20), Adresa char(40), KumProd decimal(12,2), VkDolg decimal(12,2), DospDolg decimal(12,2), " & _
                        "Ime_2K Char(30), Uces decimal(12,2), Ziro char(35), Sifra_Pat smallint, KDrugo4 smallint)"
                    .ExecuteNonQuery()
                    .CommandText = "CREATE TABLE ##TMPKomVk (Sifra_Kup char(6), KumProd decimal(12,2), VkDolg decimal(12,2))"
                    .ExecuteNonQuery()
                    .CommandText = "CREATE TABLE ##TMPKomDosp (Sifra_Kup char(6), DospDolg decimal(12,2))"
                    .ExecuteNonQuery()

                    ' Per customer, KumProd sums Dolzi and VkDolg is the open balance. For
                    ' example, Dolzi 1000 and Pobaruva 400 give a VkDolg of 600.
                    .CommandText = "INSERT INTO ##TMPKomVK " & _
                        "SELECT Sifra_Kup, SUM(Dolzi) KumProd, SUM(Dolzi-Pobaruva) VkDolg FROM " & _
                        "AnFinDok WHERE Sifra_Za = '1' " & _
                        "GROUP BY Sifra_Kup"
                    .ExecuteNonQuery()

                    ' Datum_dok+Rok adds Rok days to the document date. A document dated 1 March
                    ' with Rok 30 is due 31 March and is counted from that day onward.
                    .CommandText = "INSERT INTO ##TMPKomDosp " & _
                        "SELECT Sifra_Kup, SUM(Dolzi-Pobaruva) DospDolg FROM " & _
                        "AnFinDok WHERE Sifra_Za = '1' AND Datum_dok+Rok <= '" & VoSqlDat(Date.Today) & "' " & _
                        "GROUP BY Sifra_Kup"
                    .ExecuteNonQuery()

                    ' One row per Komint customer. Customers without AnFinDok rows keep NULL sums,
                    ' and a missing KDrugo2 match gives a NULL Ime_2K.
                    .CommandText = "INSERT INTO ##TMPKOMINT " & _
                            "SELECT " & _
                            "K.Sifra_kup, K.ImeKup, K.Smesto, K.Adresa, " & _
                            "V.KumProd, V.VkDolg, D.DospDolg, " & _
                            "KP.Ime_2K, K.Uces, K.Ziro, K.Sifra_Pat, K.KDrugo4 " & _
                            "FROM Komint K LEFT OUTER JOIN KDrugo2 KP ON K.KDrugo2=KP.Sifra_2K " & _
                            "LEFT OUTER JOIN ##TMPKomVk V ON K.Sifra_Kup=V.Sifra_Kup " & _
                            "LEFT OUTER JOIN ##TMPKomDosp D ON K.Sifra_Kup=D.Sifra_Kup "
                    .ExecuteNonQuery()

                    CommandStr = "bcp ##TMPKOMINT out " & PatekaRaskn & "wsn_clie.txt -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                    Shell(CommandStr, AppWinStyle.MinimizedNoFocus, True)
                    Me.TekstPoraki.Text &= "Prefrleni se komintenti" & vbNewLine
                    Application.DoEvents()

                    .CommandText = "CREATE TABLE ##TMPART (Sifra_Art char(6), ImeArt char(40), Sifra_Drg smallint, ProcOsn decimal(5,1), " & _
                        "Tezina decimal(7,3), Cena1 decimal(12,2), Alt_Sifra Char(22), MalCena decimal(12,2), Sifra_Podg char(6))"
                    .ExecuteNonQuery()

                    ' When DanCena is 'D', the stored price is used as it is. Otherwise the tariff
                    ' percent is added, so Cena 100 with ProcOsn 18 gives 118.00. Prices come only
                    ' from branch 1 in LanveNex, so an item without a row there gets a NULL price.
                    ' The inner join drops items whose tariff is missing from TARIFI.
                    CommandStr = "INSERT INTO ##TMPART " & _
                        "SELECT A.Sifra_Art, A.ImeArt, A.Sifra_Drg, T.ProcOsn, A.Tezina, " & _
                        "Cena1 =  " & _
                        "CASE WHEN S.DanCena = 'D' " & _
                        "THEN S.Cena " & _
                        "ELSE  Round(S.Cena * (1 + T.ProcOsn/100), 2) End, " & _
                        "A.Alt_Sifra, A.MalCena, A.Sifra_Podg FROM " & _
                        "KatArt A INNER JOIN TARIFI T ON A.Sifra_Tar = T.Sifra_Tar LEFT OUTER JOIN " & _
                        "LanveNex S ON A.Sifra_Art=S.Sifra_Art AND S.SIfra_OE=1"
                    .CommandText = CommandStr
                    .ExecuteNonQuery()
                    CommandStr = "bcp ##TMPART out " & PatekaRaskn & "wsn_skus.txt -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                    Shell(CommandStr, AppWinStyle.MinimizedNoFocus, True)
                    Me.TekstPoraki.Text &= "Prefrleni se artikli" & vbNewLine
                    Application.DoEvents()

                    .CommandText = "CREATE TABLE ##TMPBRAND (Sifra_Drg char(6), Ime char(30))"
                    .ExecuteNonQuery()

                    .CommandText = "INSERT INTO ##TMPBRAND SELECT Sifra_Drg, Ime FROM DrgPodel"
                    .ExecuteNonQuery()

                    CommandStr = "bcp ##TMPBRAND out " & PatekaRaskn & "wsn_ownb.txt -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                    Shell(CommandStr, AppWinStyle.MinimizedNoFocus, True)

                    Me.TekstPoraki.Text &= "Prefrleni se brandovi" & vbNewLine
                    Application.DoEvents()

                    ' The command type must go back to Text afterwards, which happens before
                    ' ##TMPNepl is created.
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_ProdPoBrand"

                    ' Clearing is needed because cmdVoDB is a field reused on every run. Without
                    ' it, parameters from an earlier run would pile up.
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", txtDatOd.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", txtDatDo.Value))
                    .ExecuteNonQuery()

                    ' ##TMPProd is not created in this class. It must exist once sp_ProdPoBrand
                    ' returns, or both this export and the DROP further on fail.
                    CommandStr = "bcp ##TMPProd out " & PatekaRaskn & "wsn_wsel.txt -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                    Shell(CommandStr, AppWinStyle.MinimizedNoFocus, True)
                    Me.TekstPoraki.Text &= "Prefrleni se prodazbi po brandovi" & vbNewLine
                    Application.DoEvents()

                    .CommandType = CommandType.Text
                    .CommandText = "CREATE TABLE ##TMPNepl (Broj char(14), Sifra_Kup char(6), Dolzi decimal(12,2), Otvoren decimal(12,2), " & _
                            "Datum_Dok Datetime, Datum_dosp datetime, Sifra_Oe smallint)"
                    .ExecuteNonQuery()

                    ' Broj is built as unit-document type/number. For example, Sifra_OE 2,
                    ' Sifra_Dok 306 and Broj_Dok 145 give 2-306/145. Only rows with an unpaid
                    ' remainder (Dolzi minus Plateno_dolzi above 0) are taken.
                    .CommandText = "INSERT INTO ##TMPNepl " & _
                            "SELECT  CAST(Sifra_OE AS varchar(3)) + '-' + CAST(Sifra_Dok AS varchar(3)) + '/' + CAST(Broj_Dok AS varchar(6)) Broj, " & _
                            "Sifra_kup, Dolzi, Dolzi-Plateno_dolzi Otvoren, Datum_dok, Datum_Dok+Rok Datum_Dosp, Sifra_OE " & _
                            "FROM AnFinDok WHERE Sifra_za = 1 AND Dolzi - Plateno_dolzi > 0"
                    .ExecuteNonQuery()

                    CommandStr = "bcp ##TMPNepl out " & PatekaRaskn & "wsn_invh.txt -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                    Shell(CommandStr, AppWinStyle.MinimizedNoFocus, True)
                    Me.TekstPoraki.Text &= "Prefrleni se neplateni fakturi" & vbNewLine
                    Application.DoEvents()

                    .CommandText = "CREATE TABLE ##TMPZaliha (Sifra_oe smallint, Sifra_Art char(6), Kolic decimal(12,2))"
                    .ExecuteNonQuery()

                    ' Stock is taken per unit and article as Vlez minus Izlez. For example, 50 in
                    ' and 20 out gives 30.
                    .CommandText = "INSERT INTO ##TMPZaliha " & _
                            "SELECT Sifra_OE, Sifra_Art, Vlez-Izlez Kolic FROM LanveNex "
                    .ExecuteNonQuery()

                    CommandStr = "bcp ##TMPZaliha out " & PatekaRaskn & "wsn_vlez.txt -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                    Shell(CommandStr, AppWinStyle.MinimizedNoFocus, True)
                    Me.TekstPoraki.Text &= "Prefrlena e zalihata" & vbNewLine
                    Application.DoEvents()

                    .CommandText = "CREATE TABLE ##TMPBarKod (Sifra_Art char(6), Nom char(25))"
                    .ExecuteNonQuery()

                    ' Codes from KatArt and from ABarKod are appended without merging. A code
                    ' present in both sources appears twice.
                    .CommandText = "INSERT INTO ##TMPBarKod SELECT Sifra_Art, Nom FROM KatArt WHERE Nom IS NOT NULL "
                    .ExecuteNonQuery()
                    .CommandText = "INSERT INTO ##TMPBarKod SELECT Sifra_Art, Nom FROM ABarKod"
                    .ExecuteNonQuery()

                    CommandStr = "bcp ##TMPBarKod out " & PatekaRaskn & "wsn_bark.txt -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                    Shell(CommandStr, AppWinStyle.MinimizedNoFocus, True)
                    Me.TekstPoraki.Text &= "Prefrleni se bar-kodovi" & vbNewLine
                    Application.DoEvents()

                    ' These three tables are exported straight from the database, with no
                    ' temporary copy.
                    CommandStr = "bcp " & ImeNaBazata & "..KDrugo4 out " & PatekaRaskn & "wsn_kdr4.txt -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                    Shell(CommandStr, AppWinStyle.MinimizedNoFocus, True)
                    Me.TekstPoraki.Text &= "Prefrleni se Tipovi Komintenti" & vbNewLine
                    Application.DoEvents()

                    CommandStr = "bcp " & ImeNaBazata & "..DrgPodel out " & PatekaRaskn & "wsn_drgp.txt -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                    Shell(CommandStr, AppWinStyle.MinimizedNoFocus, True)
                    Me.TekstPoraki.Text &= "Prefrleni se Promocii" & vbNewLine
                    Application.DoEvents()

                    CommandStr = "bcp " & ImeNaBazata & "..UcesDenovi out " & PatekaRaskn & "wsn_ucde.txt -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                    Shell(CommandStr, AppWinStyle.MinimizedNoFocus, True)
                    Me.TekstPoraki.Text &= "Prefrleni se Rabati po Denovi" & vbNewLine
                    Application.DoEvents()

                    ' The drops run only on the success path. Global temporary tables last until
                    ' the creating session ends, so leftovers on cn would make the next run's
                    ' CREATE fail.
                    .CommandText = "DROP TABLE  ##TMPBROJ"
                    .ExecuteNonQuery()
                    .CommandText = "DROP TABLE  ##DOKRBROJ"
                    .ExecuteNonQuery()
                    .CommandText = "DROP TABLE  ##FINBROJ"
                    .ExecuteNonQuery()

                    .CommandText = "DROP TABLE  ##TMPKOMINT"
                    .ExecuteNonQuery()
                    .CommandText = "DROP TABLE  ##TMPKomVk"
                    .ExecuteNonQuery()
                    .CommandText = "DROP TABLE  ##TMPKomDosp"
                    .ExecuteNonQuery()
                    .CommandText = "DROP TABLE  ##TMPART"
                    .ExecuteNonQuery()
                    .CommandText = "DROP TABLE ##TMPBRAND"
                    .ExecuteNonQuery()
                    .CommandText = "DROP TABLE  ##TMPProd"
                    .ExecuteNonQuery()
                    .CommandText = "DROP TABLE ##TMPNepl"
                    .ExecuteNonQuery()
                    .CommandText = "DROP TABLE ##TMPZaliha"
                    .ExecuteNonQuery()
                    .CommandText = "DROP TABLE ##TMPBarKod"
                    .ExecuteNonQuery()

                End With
            End With
        Catch ex As Exception
            iGreska = 1
            ' Only tables this run began to create are dropped; those of another station that is
            ' exporting at the same time stay.
            If Kreirani Then BrisiTmpTabeli()
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The OBJECT_ID check in tempdb skips tables that were never created, so a partial run can
    ''' still be cleared. Errors are swallowed so that the original exception message is the one
    ''' shown.
    ''' </summary>
    Private Sub BrisiTmpTabeli()
        Dim ime As String
        Try
            cmdVoDB.CommandType = CommandType.Text
            cmdVoDB.Parameters.Clear()
            For Each ime In New String() {"##TMPBROJ", "##DOKRBROJ", "##FINBROJ", "##TMPKOMINT", "##TMPKomVk", "##TMPKomDosp", "##TMPART", "##TMPBRAND", "##TMPProd", "##TMPNepl", "##TMPZaliha", "##TMPBarKod"}
                cmdVoDB.CommandText = "IF OBJECT_ID('tempdb.." & ime & "') IS NOT NULL DROP TABLE " & ime
                cmdVoDB.ExecuteNonQuery()
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Runs wpsi_pod.bat from PsionPath in a maximized window and waits for it to finish before
    ''' returning True.
    ''' </summary>
    Private Function DosSraboti() As Boolean
        Dim CommandStr As String
        CommandStr = PsionPath & "wpsi_pod.bat"
        Shell(CommandStr, AppWinStyle.MaximizedFocus, True)
        Return True
    End Function

End Class
