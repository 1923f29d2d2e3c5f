' Exports purchase or sales detail for the unit code in txtOrgEd and a date range, and optionally
' that unit's stock, to text files under C:\EXPORT\. The constructor creates the controls,
' NacrtajEkran lays them out and DrugoLoad fills in defaults. IzvrsiObrabotka then checks the unit
' code against a comma-separated parameter list before calling either export. Each export drops a
' leftover global temp table, runs a stored procedure on the shared connection cn, and then runs
' bcp to write that table to a file, waiting until bcp exits.
Imports System.Data.SqlClient

Partial Public Class ObrExpDeta

    ''' <summary>
    ''' Holds the default unit code, read from the DefOeZaExport parameter in the constructor and
    ''' placed into txtOrgEd by DrugoLoad.
    ''' </summary>
    Private wDefOeZaExport As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        ' Every control is created before InitializeComponent, so the later layout and load code
        ' works on existing instances.
        lblIme = New System.Windows.Forms.Label
        lblOrgEd = New System.Windows.Forms.Label
        txtOrgEd = New TugaSifra("OrgEd", 3, lblIme, Nothing, True)
        lblDatum_Od = New System.Windows.Forms.Label
        txtDatum_Od = New DatumTextBox
        lblDatum_Do = New System.Windows.Forms.Label
        txtDatum_Do = New DatumTextBox
        lblKurs = New System.Windows.Forms.Label
        txtKurs = New NumTextBox
        grboxOpt = New System.Windows.Forms.GroupBox
        optCSV = New OpstRadioButton
        optXML = New OpstRadioButton
        grboxIzv = New System.Windows.Forms.GroupBox
        optPord = New OpstRadioButton
        optNab = New OpstRadioButton

        wDefOeZaExport = TekParam.ZemiStr("DefOeZaExport")

        lblTipDok = New System.Windows.Forms.Label()
        txtTipDok = New OpstTextBox()

        lblExpZal = New System.Windows.Forms.Label
        chExpZal = New OpstCheckBox()

        InitializeComponent()

    End Sub

    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        OpstiPodatociForma("prazen", 380, TekProm.fontTekNum, 9, 880)

        Me.SetirajParamForma(TekProm.TipoviMaski.Gusta)

        '------------------------------
        '1-ви контејнер - лев
        Me.NovContainer(pnlLev)

        Me.NovGroupRadio(grboxIzv, Me, "export-za")

        Me.DodPoleRadio("m-nabavka", optNab)
        Me.DodPoleRadio("m-prodazba", optPord)

        ' Purchase is the default choice, which keeps the document-type field visible through
        ' optNab_CheckedChanged.
        optNab.Checked = True

        Me.ZavrsiGroup(250)

        Me.NovBezGroup()

        Me.DodPoleOpisMe("p-OE", 4, lblOrgEd, txtOrgEd, lblIme, 30)
        Me.DodPoleMe("m-datumod", 8, lblDatum_Od, txtDatum_Od)
        Me.DodPoleMe("m-datdo", 8, lblDatum_Do, txtDatum_Do)
        Me.DodPoleMe("p-TD-fra", 20, lblTipDok, txtTipDok)

        Me.NadoluTekMe(1.2)
        Me.DodPoleMe("m-expzal", 10, lblExpZal, chExpZal)

        Me.ZavrsiNovBezGroup()

        Me.DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        txtOrgEd.Text = wDefOeZaExport

        ' Shrinks the message area by 70 pixels in total.
        TekstPoraki.Height -= 45
        grboxOpt.Top -= 95
        TekstPoraki.Height -= 25

        ' These defaults are reapplied on each load, so the stock export runs by default whenever
        ' the unit code is allowed.
        optNab.Checked = True
        lblTipDok.Visible = True
        txtTipDok.Visible = True
        txtTipDok.Text = TekParam.ZemiStr("DefDokZaExport")
        chExpZal.Checked = True

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        Dim DaliImaPravo As Boolean = False
        Dim Dozvoleni As String
        Dim c As Integer
        Dozvoleni = TekParam.ZemiStr("DozvOegEdExpDeta")
        ' The comparison is exact, with no trimming. For a list "101, 102" the second entry is "
        ' 102", so the unit "102" gets no match.
        Dim NizaOeZaImport() As String = Dozvoleni.Split(",")
        If Not NizaOeZaImport Is Nothing Then
            For c = 0 To UBound(NizaOeZaImport)

                ' The export runs once for each matching entry, so a code listed twice is exported
                ' twice.
                If NizaOeZaImport(c).ToString = txtOrgEd.Text Then

                    DaliImaPravo = True
                    ExportirajPodatoci()

                End If
            Next c
        End If
        ' DaliImaPravo is set only when the OE is in the allowed list, so the stock export
        ' needs both that and the checkbox.
        If chExpZal.Checked AndAlso DaliImaPravo Then
            EksoprtirajZaliha()
        End If


        Me.ActiveControl = cmdKraj
    End Sub

    Public Sub ExportirajPodatoci()
        Dim cmd As New SqlClient.SqlCommand
        Dim iminaf As String = "C:\EXPORT\"
        Dim Vistni As String
        Dim imef As String = "sp_ExportDeta_Nabavka"
        Dim preziml, presimelt As String
        Dim datumef As String
        preziml = ""
        presimelt = ""
        datumef = ""
        If Not optNab.Checked Then
            imef = "sp_ExportDeta_Prodazba"

        End If
        ' The value must convert to a string of at least 10 characters, as the slicing below
        ' shows.
        preziml = Konv.ObjVoStr(txtDatum_Od.Value)
        presimelt = Konv.ObjVoStr(txtDatum_Do.Value)

        ' Takes characters 0-1, 3-4 and 8-9 of each date string, so a string shorter than 10
        ' characters is rejected here before any database work. For example, OE "101" from
        ' "05.03.2024" to "31.03.2024" gives "101_050324_310324".
        If preziml.Length < 10 OrElse presimelt.Length < 10 Then
            MessageBox.Show("Nevaliden datum.")
            Exit Sub
        End If
        datumef = Konv.ObjVoStr(txtOrgEd.Text) & "_" & preziml.Substring(0, 2) & preziml.Substring(3, 2) & preziml.Substring(8, 2) & "_" & presimelt.Substring(0, 2) & presimelt.Substring(3, 2) & presimelt.Substring(8, 2)

        With cmd
            .Connection = cn
            Try
                .CommandType = CommandType.Text
                ' Removes a table left over from an earlier run. If there is none, the error is
                ' ignored so the export can go on.
                .CommandText = "DROP TABLE ##TmpExport"
                .ExecuteNonQuery()
            Catch
            End Try

            Try
                .CommandType = CommandType.StoredProcedure

                .CommandText = imef
                .Parameters.Clear()
                ' An empty unit code is sent as NULL instead of an empty string.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(txtOrgEd.Text = "", DBNull.Value, txtOrgEd.Text)))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", txtDatum_Od.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", txtDatum_Do.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@TipDok", txtTipDok.Text.Trim()))

                ' bcp connects in its own session and can read a global ## table only while this
                ' connection keeps it alive, so the export follows the procedure on the same cn.
                .ExecuteNonQuery()
                If Not optNab.Checked Then

                    ' The file takes the prefix PR_ for sales or NAB_ for purchase, e.g.
                    ' PR_101_050324_310324.txt. Quotes are stripped from the name before
                    ' PatekaVoPapka checks it.
                    Vistni = "bcp ##TmpExport out """ & PatekaVoPapka(iminaf, "PR_" & datumef.Replace("""", "") & ".txt") & """ -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot

                    ' With Wait set to True, this call blocks the form until bcp exits.
                    Shell(Vistni, AppWinStyle.MinimizedNoFocus, True)
                    MessageBox.Show("FORMIRAN E FILE " & iminaf & "PR_" & datumef & ".txt")
                Else
                    Vistni = "bcp ##TmpExport out """ & PatekaVoPapka(iminaf, "NAB_" & datumef.Replace("""", "") & ".txt") & """ -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot

                    Shell(Vistni, AppWinStyle.MinimizedNoFocus, True)
                    MessageBox.Show("FORMIRAN E FILE " & iminaf & "NAB_" & datumef & ".txt")

                End If
            Catch ex As Exception

                MessageBox.Show(ex.Message)
            End Try


        End With
        ' Set even after an error, because the Catch does not leave the method.
        TekstPoraki.Text = "GOTOVO."

    End Sub

    Public Sub EksoprtirajZaliha()
        Dim cmd As New SqlClient.SqlCommand
        Dim iminaf As String = "C:\EXPORT\"
        Dim Vistni As String
        Dim imef As String = "sp_ExportirajZaliha"
        Dim preziml, presimelt As String
        Dim datumef As String
        preziml = ""
        presimelt = ""
        datumef = ""

        ' The stock file is named only by the unit code, e.g. 101.txt, so each run for the same
        ' unit reuses the same path.
        datumef = Konv.ObjVoStr(txtOrgEd.Text)

        With cmd
            .Connection = cn
            Try
                .CommandType = CommandType.Text
                .CommandText = "DROP TABLE ##TmpExpZAL"
                .ExecuteNonQuery()
            Catch
            End Try

            ' Follows the same drop, procedure and bcp sequence as ExportirajPodatoci, with only
            ' the unit code as a parameter.
            Try
                .CommandType = CommandType.StoredProcedure

                .CommandText = imef
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(txtOrgEd.Text = "", DBNull.Value, txtOrgEd.Text)))

                .ExecuteNonQuery()

                Vistni = "bcp ##TmpExpZal out """ & PatekaVoPapka(iminaf, datumef.Replace("""", "") & ".txt") & """ -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot

                Shell(Vistni, AppWinStyle.MinimizedNoFocus, True)
                MessageBox.Show("FORMIRAN E FILE " & iminaf & datumef & ".txt")

            Catch ex As Exception

                MessageBox.Show(ex.Message)
            End Try


        End With
        TekstPoraki.Text = "GOTOVO."

    End Sub

    Private Shared Function PatekaVoPapka(ByVal papka As String, ByVal imeNaFile As String) As String
        ' Normalises the folder and makes sure it ends with a separator, so the prefix test below
        ' cannot match a sibling folder such as C:\EXPORT2.
        Dim osnova As String = System.IO.Path.GetFullPath(papka)
        If Not osnova.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
            osnova &= System.IO.Path.DirectorySeparatorChar
        End If
        Dim cela As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(osnova, imeNaFile))
        ' A name like "..\x.txt" resolves to C:\x.txt and fails the prefix test. An empty name
        ' resolves to the folder itself and fails the length test. Both throw.
        If Not cela.StartsWith(osnova, StringComparison.OrdinalIgnoreCase) OrElse cela.Length = osnova.Length Then
            Throw New ArgumentException("Nevaliden naziv na file: " & imeNaFile)
        End If
        Return cela
    End Function

    Private Sub optNab_CheckedChanged(sender As Object, e As EventArgs) Handles optNab.CheckedChanged
        If optNab.Checked = True Then
            lblTipDok.Visible = True
            txtTipDok.Visible = True

        Else
            lblTipDok.Visible = False
            txtTipDok.Visible = False


        End If
    End Sub
End Class
