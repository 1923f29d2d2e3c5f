' Shows a parameter form for purchase-list reports whose layout and output depend on the mode code
' KojIzv: "S", "O", or any other value. NacrtajEkran lays out the fields for that mode, DrugoLoad
' sets defaults, and IzvrsiPrikaz calls the matching IzvEdnost report. In the default mode
' IzvrsiPrikaz first runs ExportirajPodatoci. That method fills the shared dsCsv dataset from a
' stored procedure and writes it through SaveAsCSVIndex as a "!"-delimited text file. Two event
' handlers keep the mark and not-mark checkboxes exclusive, and txtLista's Validated handler hides
' and clears them once a list number is typed.
Imports System.IO

Public Class PodgOtkLista

    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Mode code, set only in the constructor. "S" and "O" each get their own fields, and every
    ''' other value gets the list-number and mark filters.
    ''' </summary>
    Public KojIzv As String

    Public Sub New(ByVal AktMoznost As String, ByVal wKojIzv As String)
        MyBase.New("", AktMoznost, True)

        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        KojIzv = wKojIzv
    End Sub

    Protected Overloads Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        ' The left panel holds the org unit, the date range and the mode-specific fields. The
        ' right panel holds the document type, the customer and the booking date.
        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.01)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        DodPoleMe("datum", 8, lblDatDok, txtDatDokOd)
        ' Puts the end date to the right of the start date under the same label, so the two form
        ' one from–to range.
        DodPoleMeDesnoTxt(1, 8, lblDatDok, txtDatDokDo)

        If KojIzv = "O" Then
            ' The list-number field exists only in "O" mode, where IzvrsiPrikaz passes it as the
            ' last report argument.
            DodPoleMe("m-brotklista", 6, lblBrOtkLst, txtBrOtkLst)
        End If

        ZavrsiNovBezGroup()


        NadoluTekMe(1)

        If KojIzv = "S" Then

            ' In "S" mode the three radio buttons pick the grouping, which IzvrsiPrikaz turns into
            ' the codes A, C and D.
            NovGroupRadio(grboxGroup, pnlLev, "p-prikaz_po")
            DodPoleRadio("p-art", optPoArt)
            DodPoleRadio("p-art", optPoArtCena)
            DodPoleRadio("p-artden", optPoArtDen)
            ZavrsiGroupRadio(190)

        ElseIf KojIzv <> "O" Then

            ' Every mode other than "S" and "O" gets a list-number field and the two mark filters.
            DodPoleMe("broj-na-lista", 6, lblLista, txtLista)
            DodLabelaMe("ima-lista-nevazi-datum", lblOpisLista)
            lblOpisLista.AutoSize = True
            lblOpisLista.BackColor = System.Drawing.Color.LightPink

            DodPoleMe("prazen", 8, lblSamoMark, chkSamoMark)
            chkSamoMark.Text = resTek.GetStrRob("m-samomark")

            DodPoleMe("prazen", 8, lblSamoNeMark, chkSamoNeMark)
            chkSamoNeMark.Text = resTek.GetStrRob("m-samonemark")

        End If

        '--------------------------------
        NovContainer(pnlDesen)
        NovBezGroup()

        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)

        DodPoleOpisMe("komint", 6, lblSifKup, txtSifKup, lblImeKup, 20)

        DodPoleMe("datumkniz", 8, lblDatKniz, txtDatKniz)

        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        SamoEkran_i_Def()
        Me.ActiveControl = txtOrgEd

        ' Presets the document type. If the user clears it, the export sends DBNull for
        ' @Sifra_Dok.
        txtTipDok.Text = "8"

        If KojIzv = "S" Then
            optPoArtCena.Text = optPoArtCena.Text + "+" + resTek.GetStrRob("m-cena")
            optPoArt.Checked = True
            ' "S" starts from the date DatVre.PrvDatumGod returns for today. Other modes start ten
            ' days back, so today the 20th gives a start date of the 10th.
            txtDatDokOd.Value = DatVre.PrvDatumGod(Today)
        Else
            txtDatDokOd.Value = Today.AddDays(-10)
        End If

        ' Both checkboxes are widened by 100 in every mode, after DrawScreen has set their
        ' resource texts.
        chkSamoNeMark.Width = chkSamoNeMark.Width + 100
        chkSamoMark.Width = chkSamoMark.Width + 100

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        ' NoviPromet is always True, so each comparison with it simply tests Checked.
        Dim NoviPromet As Boolean = True
        Dim VrstaList As String
        Dim SamoMarkNeMark As String

        If KojIzv = "S" Then

            ' If no radio button is checked, VrstaList stays Nothing when passed to the report.
            If optPoArt.Checked Then
                VrstaList = "A"
            ElseIf optPoArtCena.Checked Then
                VrstaList = "C"
            ElseIf optPoArtDen.Checked Then
                VrstaList = "D"
            End If

            IzvEdnost.SpecifArt_OtkupnaLista(KadeIzv, txtOrgEd.Text.Trim, txtTipDok.Text.Trim, _
            txtDatDokOd.Value, txtDatDokDo.Value, txtSifKup.Text.Trim, VrstaList)

        ElseIf KojIzv = "O" Then

            ' "O" passes False for the list-only flag, the chkIsplatna state, and empty strings
            ' for the list and mark filters, followed by the typed list number.
            IzvEdnost.OtkupnaLista(KadeIzv, txtOrgEd.Text.Trim, txtTipDok.Text.Trim, _
            txtDatDokOd.Value, txtDatDokDo.Value, False, txtSifKup.Text.Trim, chkIsplatna.Checked, "", "", txtBrOtkLst.Text.Trim)

        Else

            Dim strBrLista As String
            strBrLista = txtLista.Text.Trim
            Dim samoLista As Boolean = False

            ' Any non-blank list number turns on the list-only flag for the report.
            If strBrLista <> "" Then samoLista = True

            ' Mark takes priority if both boxes are checked. If neither is checked, SamoMarkNeMark
            ' stays Nothing.
            If chkSamoMark.Checked = NoviPromet Then
                SamoMarkNeMark = "D"
            ElseIf chkSamoNeMark.Checked = NoviPromet Then
                SamoMarkNeMark = "N"
            End If

            ''Exportirame Podatoci
            ExportirajPodatoci()

            ' This is reached only when the export succeeded, because ExportirajPodatoci rethrows
            ' its errors.
            IzvEdnost.OtkupnaLista(KadeIzv, txtOrgEd.Text.Trim, txtTipDok.Text.Trim, _
                  txtDatDokOd.Value, txtDatDokDo.Value, samoLista, txtSifKup.Text.Trim, True, strBrLista, SamoMarkNeMark, "")
        End If

    End Sub

    ''' <summary>
    ''' Entering a list number unchecks and hides the mark filters, so the list number alone
    ''' selects. Blanking it shows them again, still unchecked.
    ''' </summary>
    Private Sub txtLista_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLista.Validated
        If txtLista.Text = "" Then
            chkSamoMark.Visible = True
            chkSamoNeMark.Visible = True
        Else
            chkSamoMark.Checked = False
            chkSamoNeMark.Checked = False
            chkSamoMark.Visible = False
            chkSamoNeMark.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Unchecking the other box fires its handler, but that handler acts only on a True state, so
    ''' the two never loop.
    ''' </summary>
    Private Sub chkSamoMark_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSamoMark.CheckedChanged
        Dim NoviPromet As Boolean = True
        If chkSamoMark.Checked = NoviPromet Then
            chkSamoNeMark.Checked = False
        End If
    End Sub

    Private Sub chkSamoNeMark_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSamoNeMark.CheckedChanged
        Dim NoviPromet As Boolean = True
        If chkSamoNeMark.Checked = NoviPromet Then
            chkSamoMark.Checked = False
        End If
    End Sub

#Region " Exportiranje so Lista na sostoi "

    ''' <summary>
    ''' Returns the export folder, which ExportirajPodatoci creates if it does not exist.
    ''' </summary>
    Private Function DefExportPath() As String
        Dim Query As String = ""

        Try

            Query += "C:\ExportBanka"


        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
        End Try

        Return Query
    End Function

    Public Sub ExportirajPodatoci()

        Dim NoviPromet As Boolean = True

        Dim komanda As SqlClient.SqlCommand = New SqlClient.SqlCommand()
        Dim adaper As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter
        Dim dtl As DataTable = New DataTable

        Dim exportpath As String
        exportpath = DefExportPath()

        ' With a list number, both dates go to the procedure as DBNull, so it selects by list
        ' rather than by period.
        Dim SamoSmetka As Boolean = False

        If txtLista.Text <> "" Then
            SamoSmetka = True
        End If

        If Not (System.IO.Directory.Exists(exportpath)) Then
            System.IO.Directory.CreateDirectory(exportpath)
        End If

        Try
            With komanda
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_OtkupnaLista_Isplatna_File_StopBan"
                ' Each IIf sends DBNull when a text box is empty and the text otherwise.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(txtOrgEd.Text = "", DBNull.Value, txtOrgEd.Text)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", IIf(txtTipDok.Text = "", DBNull.Value, txtTipDok.Text)))

                If SamoSmetka Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", txtDatDokOd.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", txtDatDokDo.Value))
                End If

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(txtSifKup.Text = "", DBNull.Value, txtSifKup.Text)))
                .Parameters.Add(New SqlClient.SqlParameter("@BrojLista", IIf(txtLista.Text = "", DBNull.Value, txtLista.Text)))
                .Parameters.Add(New SqlClient.SqlParameter("@DatumKniz", txtDatKniz.Value))

                ' @SamoMark is sent only when that box is checked. No parameter is ever sent for
                ' the not-mark box.
                If chkSamoMark.Checked = NoviPromet Then
                    .Parameters.Add(New SqlClient.SqlParameter("@SamoMark", "D"))
                End If

            End With

            adaper.SelectCommand = komanda
            ' An error from this fill ends the export and is passed to the caller.
            adaper.Fill(dsCsv)

        Catch ex As Exception
            ' Emptying dsCsv first means the next export does not start with stale tables. The
            ' rethrow then stops IzvrsiPrikaz before the report.
            dsCsv.Reset()
            Throw
        End Try

        adaper.SelectCommand = komanda
        ' This runs the same command again into dtl, which is added as the last table of dsCsv.
        ' SaveAsCSVIndex stops at Count - 2, so this table is not written.
        adaper.Fill(dtl)

        Try

            dsCsv.Tables.Add(dtl)

            mCSV.CSVDataSet = dsCsv
            mCSV.Separator = mseparator
            ' Writes exportpath\BANKA.txt. The StreamWriter overwrites any earlier file with that
            ' name.
            SaveAsCSVIndex(exportpath & "\" & strImeFile & ".txt")

            ' mCSV.CSVDataSet refers to dsCsv, so this reset leaves dsCsv empty for the next run.
            mCSV.CSVDataSet.Reset()


        Catch ex As Exception
            Application.DoEvents()
            dsCsv.Reset()
            Throw
        End Try

    End Sub

#Region "CSV FILE EXPORT with Index"

    'Declare a CSVData object to use it to write into the file
    Private mCSV As New CSVData
    'Declare a DataSet object for storing table. 
    Private dsCsv As New DataSet
    'Declare a file name to name the CSVFile
    Private strImeFile As String = "BANKA"
    'Declare a separator charactre for using it in CSV file
    Private mseparator As Char = "!"c
    'Declare a text qualifier object for using in CSV file 
    'when the values contain the separator characters 
    Private mTextQualifier As Char = """"c

    ' Save changes to a delimited file
    Public Sub SaveAsCSVIndex(ByVal sCSVFile As String)

        Dim wtr As StreamWriter
        Dim row As DataRow
        Dim col As Integer
        Dim outstr As String
        Dim i As Integer

        If dsCsv Is Nothing Then Exit Sub

        wtr = New StreamWriter(sCSVFile)

        ' For each row in the table
        With dsCsv
            ' Example: a row with "A", DBNull and "x!y" becomes A!!"x!y"!. Quotes inside a value
            ' are doubled only when the value is wrapped.
            For i = 0 To .Tables.Count - 2
                For Each row In .Tables(i).Rows
                    outstr = ""
                    ' Add each column to the output delimited by
                    ' the separator
                    For col = 0 To .Tables(i).Columns.Count - 1
                        ' Add a separator if needed
                        If col > 0 Then outstr = outstr & mseparator
                        ' A DBNull value adds nothing, which leaves an empty field between two
                        ' separators.
                        If row(col) IsNot DBNull.Value Then

                            ' Use the text qualifier if 
                            ' the data contains the separator
                            If InStr(row(col).ToString, mseparator) > 0 Then
                                outstr = outstr & mTextQualifier & _
                           row(col).ToString.Replace("""", """""") & mTextQualifier

                            Else
                                outstr += row(col).ToString

                            End If
                        End If
                    Next
                    ' Every line ends with a separator. A value containing "!" is wrapped in double
                    ' quotes on both sides.
                    outstr += mseparator
                    wtr.WriteLine(outstr)
                Next
            Next
        End With

        ' Close the writer
        wtr.Flush()
        ' Closing the writer releases the file so it can be overwritten on the next export.
        wtr.Close()
        wtr = Nothing

    End Sub


#End Region

#End Region

End Class
