' Exports a customer's outgoing document lines, filtered by the fields on this form, either to two
' Excel workbooks or to bcp text files that a batch script then turns into DBF. NacrtajEkran
' builds the fields and two groups, and DrugoLoad positions them and sets defaults.
' opt_CheckedChanged shows the file group only while Excel is chosen. IzvrsiObrabotka checks that
' a customer code was entered, then either runs the two IzvEdnost exports or runs Eksportiraj
' followed by PrenesiVoDBF. Eksportiraj fills two uniquely named global temp tables, writes each
' one out with PokreniBcp, and then drops them.
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports WTrgP.OfficeExcel
Public Class ObrStavrVoDBF
    Inherits ObrOpst

    ''' <summary>
    ''' Shared by the three code fields, and bound to this form as its container in NacrtajEkran.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Prefix for the default Excel file names set in DrugoLoad, giving for example "c:\expz\Art1".
    ''' </summary>
    Dim DefFolder As String = "c:\expz\"
    Dim lblSifKup As New Label
    Dim lblImeKup As New Label
    Private WithEvents txtSifKup As New WTrgP.TugaSifra("Komint", 6, lblImeKup, GreskaProv, False)
    Dim lblOrgEd As New System.Windows.Forms.Label
    Dim lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New WTrgP.TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)
    Dim lblSifDok As New System.Windows.Forms.Label
    Dim lblImeDok As New System.Windows.Forms.Label
    Private WithEvents txtSifDok As New WTrgP.TugaSifra("TipDok", 3, lblImeDok, GreskaProv, True)
    Dim lblBrDokOd As New System.Windows.Forms.Label
    Private WithEvents txtBrDokOd As New WTrgP.NumTextBox
    Private WithEvents txtBrDokDo As New WTrgP.NumTextBox
    Dim lblDatOd As New System.Windows.Forms.Label
    Private WithEvents txtDatOd As New WTrgP.DatumTextBox
    Private WithEvents txtDatDo As New WTrgP.DatumTextBox
    Private WithEvents optXML As New WTrgP.OpstRadioButton
    Private WithEvents optDBF As New WTrgP.OpstRadioButton
    Private WithEvents chkPrik_i_na_Ekran As New WTrgP.OpstCheckBox
    Private WithEvents grboxOpt As New System.Windows.Forms.GroupBox
    Dim grboxFile As New System.Windows.Forms.GroupBox
    Dim lblExcelArt As New System.Windows.Forms.Label
    Dim txtExcelArt As New OpstTextBox
    Dim lblExcelDok As New System.Windows.Forms.Label
    Dim txtExcelDok As New OpstTextBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)


        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-rasknkasa", 380, fontTekNum, 9, 880)

        'AKO KODNITE SE 6/7-CIFRENI MORA DA SE DODADAT VO lblSifKup POLETO FORMATOT
        'BEZ PISTOL  I VO KATEGORIJA MORA DA ODGOVARA NA PRVIOT KARAKTER OD POLETO. ZA KUPUVACI U.
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        DodPoleOpisMe("m-komint", 6, lblSifKup, txtSifKup, lblImeKup, 20)
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 30)
        DodPoleMe("m-brdok", 8, lblBrDokOd, txtBrDokOd)
        DodPoleMeDesnoTxt(1, 8, lblBrDokOd, txtBrDokDo)
        DodPoleMe("datum", 8, lblDatOd, txtDatOd)
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)


        ZavrsiNovBezGroup()

        NovGroupRadio(Me.grboxOpt, Me, "export-vo")
        DodPoleRadio(PrefixNeKod & "DBF", Me.optDBF)
        Me.optDBF.Width = 100
        DodPoleRadio(PrefixNeKod & "Excel", Me.optXML)
        Me.optXML.Width = 100
        DodPoleCheckBox("i-na-ekran", Me.chkPrik_i_na_Ekran)
        Me.chkPrik_i_na_Ekran.Width = 140
        ZavrsiGroup(170)

        NovGroup(grboxFile, Me, "export-vo")
        grboxFile.Text = "File"
        DodPole("prazen", 15, lblExcelArt, txtExcelArt)
        lblExcelArt.AutoSize = True
        txtExcelArt.Font = New System.Drawing.Font(fontTekNum, 10, FontStyle.Regular)
        txtExcelArt.Left -= 140
        DodPole("prazen", 15, lblExcelDok, txtExcelDok)
        lblExcelDok.AutoSize = True
        ' The document path box takes its font from the article label, not from the article text
        ' box.
        txtExcelDok.Font = lblExcelArt.Font
        txtExcelDok.Left -= 140

        ZavrsiGroup(250)

    End Sub

    Protected Overrides Sub DrugoLoad()
        ' One label heads each from/to pair, so the "od - do" words are appended to it after load.
        lblBrDokOd.Text += " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")
        lblDatOd.Text += " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")

        ' The option group sits 5 pixels below the date-to box, and the file group sits 10 pixels
        ' to its right at the same top. The message area is made 25 pixels shorter to make room.
        grboxOpt.Top = txtDatDo.Top + txtDatDo.Height + 5
        TekstPoraki.Height = TekstPoraki.Height - 25
        grboxFile.Location = New System.Drawing.Point(grboxOpt.Left + grboxOpt.Width + 10, grboxOpt.Top)

        txtExcelArt.Text = DefFolder + "Art1"
        txtExcelDok.Text = DefFolder + "Dok1"
        ' Setting this fires opt_CheckedChanged, so the file group and the on-screen checkbox
        ' start out visible.
        optXML.Checked = True
        Me.ActiveControl = Me.txtSifKup
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 480
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        ' Only the customer code is required; every other filter may be left blank.
        If txtSifKup.Text = "" Then
            MessageBox.Show("MORA DA SE VNESE KOMINTENT")
            Exit Sub
        End If
        If optXML.Checked Then
            ' Set to "D", or to "V" when the on-screen box is ticked, and passed unchanged to both
            ' exports.
            Dim pSamoVoExcel As String = "D"
            If chkPrik_i_na_Ekran.Checked = True Then pSamoVoExcel = "V"
            ' The one structure is reused. The second With rewrites every field set by the first,
            ' so the two exports differ only in file name and sheet name.
            Dim ExcelPar As ExcelGenerator.ExcelParamStru
            With ExcelPar
                .SkrijNslKolDali = True
                .SkrijNslRepDali = True
                .SkrijRepDali = True
                .ZacuvajVoTisina = False
                .AutoSaveAsFileName = txtExcelArt.Text.Trim
                .SamoVoExcel = pSamoVoExcel
                .ImeSheet = "Artikli"
            End With
            IzvEdnost.ExportArtXML(ExcelPar, txtSifKup.Text.Trim, txtOrgEd.Text, txtSifDok.Text.Trim, txtBrDokOd.Text.Trim, txtBrDokDo.Text.Trim, txtDatOd.Value, txtDatDo.Value)
            With ExcelPar
                .SkrijNslKolDali = True
                .SkrijNslRepDali = True
                .SkrijRepDali = True
                .ZacuvajVoTisina = False
                .AutoSaveAsFileName = txtExcelDok.Text.Trim
                .SamoVoExcel = pSamoVoExcel
                .ImeSheet = "Dokumenti"
            End With
            IzvEdnost.ExportFaktXML(ExcelPar, txtSifKup.Text.Trim, txtOrgEd.Text, txtSifDok.Text.Trim, txtBrDokOd.Text.Trim, txtBrDokDo.Text.Trim, txtDatOd.Value, txtDatDo.Value)
            Me.TekstPoraki.Text = "Eksportiraweto e zavr{eno"
        Else
            ' PrenesiVoDBF runs only when Eksportiraj returns True. On failure, the error has
            ' already been shown by its Catch.
            If Eksportiraj() Then
                If PrenesiVoDBF() Then Me.TekstPoraki.Text = "Postapkata e zavr{ena"
            End If
        End If
        ' Focus moves to the close button on every path, including a failed export.
        Me.ActiveControl = Me.cmdKraj
    End Sub
    Private Function Eksportiraj() As Boolean
        Dim cm As New SqlClient.SqlCommand
        ' The "N" format gives 32 hex digits with no hyphens, so each run gets its own table
        ' names. The "##" prefix makes them global temp tables, which bcp can read from its own
        ' separate connection.
        Dim pSufiks As String = Guid.NewGuid().ToString("N")
        Dim pTabSt As String = "##TMPstavr" & pSufiks
        Dim pTabArt As String = "##TmpArt" & pSufiks
        Try
            With cm
                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.Text
                Dim pWP, pStrKomanda As String
                .CommandText = "CREATE TABLE " & pTabSt & " (SIFRA_ART varchar(20), POsn decimal(6,2), Cena decimal(18,4), Kolic decimal(18,4), " & _
                    "Uces decimal(6,2), Sifra_OE smallint, Sifa_Dok smallint, Broj_Dok int)"
                .ExecuteNonQuery()
                ' When DanDokCena is 'D', the price is DokCena as stored. Otherwise the tax is
                ' added, for example DokCena 100 with Posn 18 gives 118. The subquery's open
                ' parenthesis is closed only at the end of the date clause.
                pStrKomanda = "INSERT INTO " & pTabSt & " SELECT Sifra_Art, POsn, (Case WHEN DanDokCena='D' Then DokCena Else " & _
                "Round(DokCena*(1+Posn/100),8) End),Kolic, Uces, Sifra_Oe, Sifra_Dok, Broj_Dok FROM Stavr WHERE " & _
                    "DokrID IN (SELECT DokrID FROM Dokr WHERE Sifra_Kup=@SifKup AND VlIzl='I' "
                .Parameters.AddWithValue("@SifKup", txtSifKup.Text.Trim)
                ' The organisational unit and document type conditions are added only when their
                ' fields are non-empty.
                If txtOrgEd.Text <> "" Then
                    pStrKomanda += " AND Sifra_OE=@OrgEd"
                    .Parameters.AddWithValue("@OrgEd", txtOrgEd.Text)
                End If
                If txtSifDok.Text <> "" Then
                    pStrKomanda += " AND Sifra_Dok=@SifDok"
                    .Parameters.AddWithValue("@SifDok", txtSifDok.Text)
                End If
                ' Val returns 0 for blank or non-numeric text, so a blank or zero bound leaves
                ' that side of the range open.
                If Val(txtBrDokOd.Text) <> 0 Then
                    pStrKomanda += " AND Broj_Dok>=@BrDokOd"
                    .Parameters.AddWithValue("@BrDokOd", txtBrDokOd.Text)
                End If
                If Val(txtBrDokDo.Text) <> 0 Then
                    pStrKomanda += " AND Broj_Dok<=@BrDokDo"
                    .Parameters.AddWithValue("@BrDokDo", txtBrDokDo.Text)
                End If
                ' The date range is always applied and is inlined as text through VoSqlDat, not
                ' passed as parameters.
                pStrKomanda += " AND Datum_Dok >='" & VoSqlDat(txtDatOd.Value) & "' AND Datum_Dok<='" & VoSqlDat(txtDatDo.Value) & "') "
                .CommandText = pStrKomanda
                .ExecuteNonQuery()

                ' bcp "out" writes the table to stavr1.txt in PatekaRaskn. The -c flag gives
                ' character format and -C850 gives code page 850, followed by the server and login
                ' switches.
                pWP = pTabSt & " out """ & PatekaRaskn & "stavr1.txt"" -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                ' The helper waits for bcp to exit, so the file is fully written before the next step runs.
                PokreniBcp(pWP)
                TekstPoraki.Text += "Prefrleni se stavkite" & Chr(13) & Chr(10)
                ' Lets the message text repaint between the long blocking steps.
                System.Windows.Forms.Application.DoEvents()

                .CommandText = "CREATE TABLE " & pTabArt & " (SIFRA_ART varchar(20), ImeArt varchar(40), POsn decimal(6,2))"
                .ExecuteNonQuery()
                ' The articles table is not filtered by customer; it takes every KatArt row. The
                ' inner join drops articles whose tariff code has no match in Tarifi.
                .CommandText = "INSERT INTO " & pTabArt & " SELECT A.Sifra_Art, A.ImeArt, T.ProcOsn FROM KatArt A INNER JOIN Tarifi T ON A.Sifra_Tar=T.Sifra_Tar"
                .ExecuteNonQuery()
                pWP = pTabArt & " out """ & PatekaRaskn & "Artikli.txt"" -c -C850 -S" & ImeNaSQLServerot & " -U" & ImeNaUserot & " -P" & Passwordot
                PokreniBcp(pWP)
                TekstPoraki.Text += "Prefrleni se artiklite" & Chr(13) & Chr(10)
                System.Windows.Forms.Application.DoEvents()

                ' These drops run only on success; on an exception, cleanup happens in the Catch
                ' below.
                .CommandText = "DROP TABLE " & pTabSt
                .ExecuteNonQuery()
                .CommandText = "DROP TABLE " & pTabArt
                .ExecuteNonQuery()
            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' Drops whichever temp table was actually created, after clearing the parameters left
            ' from the insert. Errors here are ignored, so the message already shown stays the one
            ' reported.
            Try
                cm.Parameters.Clear()
                cm.CommandText = "IF OBJECT_ID('tempdb.." & pTabSt & "') IS NOT NULL DROP TABLE " & pTabSt & _
                    "; IF OBJECT_ID('tempdb.." & pTabArt & "') IS NOT NULL DROP TABLE " & pTabArt
                cm.ExecuteNonQuery()
            Catch
            End Try
            Return False
        End Try

        Return True
    End Function
    Private Sub PokreniBcp(ByVal pArgs As String)
        ' Runs bcp found on the path, with no shell and no window. WaitForExit blocks the form
        ' until bcp ends, so each file is complete before the next step. A non-zero exit code
        ' becomes an exception, which Eksportiraj catches.
        Dim psi As New ProcessStartInfo("bcp", pArgs)
        psi.UseShellExecute = False
        psi.CreateNoWindow = True
        Using p As Process = Process.Start(psi)
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception("Bcp ne zavrsi uspesno (kod " & p.ExitCode.ToString() & ").")
        End Using
    End Sub
    Private Function PrenesiVoDBF() As Boolean
        ' Shell with Wait set to True returns only after the batch file finishes. The function
        ' returns True whatever the batch did.
        Dim pBatFile As String = PatekaIzv & "wExpZ.bat"
        Shell(pBatFile, AppWinStyle.MaximizedFocus, True)
        Return True
    End Function

    ''' <summary>
    ''' Handles both radio buttons, since a change raises the event on the one being unchecked as
    ''' well as the one being checked. When neither is checked, visibility is left unchanged.
    ''' </summary>
    Private Sub opt_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optXML.CheckedChanged, optDBF.CheckedChanged
        If Me.optXML.Checked Then
            Me.grboxFile.Visible = True
            Me.chkPrik_i_na_Ekran.Visible = True
        Else
            If Me.optDBF.Checked Then
                Me.grboxFile.Visible = False
                Me.chkPrik_i_na_Ekran.Visible = False
            End If
        End If
    End Sub

End Class
