' Re-posts stored documents that already carry an order number, within a date range and optional
' filters, then lists the affected orders for printing. IzvrsiObrabotka reads matching Dokr rows
' into PrebaraniDok, collects the distinct (Sifra_Nal, Broj_Nal) pairs into NajdeniNal and runs
' sp_NamaliRbrFavtVrski once per pair. It then re-posts each document through PovtAzurEdenDok, and
' OznaciPromenetNalog counts each success against its pair. PopolniGridSoPromNal shows only pairs
' with at least one success, and cmdPrik_Click prints every listed pair. TekstPoraki gathers
' progress and error text across all these steps.
#Region " Imports "

Imports System.Data.SqlClient
Imports System.Windows.Forms

#End Region

Public Class ObrPovtKniz : Inherits ObrOpst

    ''' <summary>
    ''' Read once, when the form is built. Any value other than "D" restricts the document query to
    ''' DokrID values present in FavtVrski.
    ''' </summary>
    Dim PovtKnizNeAzurGlk As String = TekParam.ZemiStr("PovtKnizNeAzurGlk")

    ''' <summary>
    ''' Holds one row of the Dokr query. Datum_Nal is not selected by that query, so it stays unset
    ''' here.
    ''' </summary>
    Private Structure DokZaAzur
        Public DokrID As Integer
        Public Sifra_OE As Integer
        Public Sifra_Dok As Integer
        Public Broj_Dok As Integer
        Public ImaDodatna As String
        Public Sifra_Prim As String
        Public Datum_Dok As Date
        Public Sifra_Nal As Integer
        Public Broj_Nal As Integer
        Public Datum_Nal As Date

    End Structure

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        ImeObrabotka = ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        ImaDodOpc = False
    End Function

    ''' <summary>
    ''' The grid column keys "sifnal", "brnal" and "datnal" are the names that cmdPrik_Click and
    ''' PopolniGridSoPromNal read and fill by position.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim fontTekNum As New Font(TekProm.fontTekNum, 10)
        Dim fontTek As New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 1280)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovGroup(grboxOsn)

        DodPole("m-datdok", 8, lblDatOd, txtDatOd)
        DodPoleDesno("do", 8, lblDatDo, txtDatDo)
        DodPoleOpis("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleDesnoBezLbl(15, txtPorEdenDok, lblOrgEd, 30)
        DodPoleOpis("m-SifNal", 3, lblSifNal, txtSifNal, lblImeNal, 10)
        DodPole("m-brnal", 8, lblBrNalOd, txtBrNalOd)
        DodPoleDesno("do", 8, lblBrNalDo, txtBrNalDo)
        DodPoleOpis("m-TipDok", 3, lblTipDok, txtTipDok, lblImeTipDok, 10)

        ZavrsiGroup(624)
        NovBezGroup()

        DodPoleMeDesnoSkr("m-promnal", 20, lbl1, cmdPrik, 1)
        cmdPrik.Text = resTek.GetStrRob("m-pecnal")
        ' cmdPrik must be positioned before the grid is created, because the grid's top is
        ' computed from cmdPrik.Top.
        cmdPrik.Top = txtBrNalOd.Top + 55
        lbl1.Top = cmdPrik.Top
        lbl1.Left = lblBrNalOd.Left + 10

        ZavrsiNovBezGroup()

        lstStavki = New NasLstEd("kr", 20, cmdPrik.Top + 30, 400, 200, Nothing, True, fontTekNum, fontTek)
        With lstStavki
            .PocniCrtanje()
            ' SifraNal [50 Code]
            .DodajKolona("sifnal", resTek.GetStrRob("p-TN"), txtPrSifNal, 70, False, Nothing)
            ' BrojNal 
            .DodajKolona("brnal", resTek.GetStrRob("m-brnal"), txtPrBrNal, 100, True, Nothing)
            ' DatNal [100 Opc]
            .DodajKolona("datnal", resTek.GetStrRob("datum"), txtPrDatNal, 180, False, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()
        End With
        Controls.AddRange(New Control() {lstStavki, txtPrSifNal, txtPrBrNal, txtPrDatNal})

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    ''' <summary>
    ''' txtPorEdenDok is disabled because it only shows per-document progress and the messages left
    ''' by the posting calls.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        Me.Width = grboxOsn.Width + 170

        With TekstPoraki
            .Font = New System.Drawing.Font(TekProm.fontTekNum, 9.0)
            .Height = .Height - 70
        End With

        lstStavki.MozeBrisenjeRed = True

        txtPorEdenDok.Left = txtDatDo.Left
        txtPorEdenDok.Enabled = False
        cmdPrik.TabStop = False
        Me.ActiveControl = txtDatOd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 580
    End Function

    ''' <summary>
    ''' Runs in three phases: query, then renumbering per order, then re-posting per document. The
    ''' process button is disabled for the whole run and re-enabled both at the end and on a
    ''' query-phase error.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim rdr As SqlDataReader
        Dim CmdD_Nal As New SqlClient.SqlCommand
        Dim i, j, k, brstavki As Integer
        Dim periodi As Integer
        Dim PrebaraniDok() As DokZaAzur
        Dim NajdeniNal() As Nalozi
        Dim Nal As Nalozi
        Dim strQuery As String
        Dim NalogNajden As Boolean
        Dim Sifra_Prim As String

        cmdObrabotka.Enabled = False

        TekstPoraki.Text = ""

        Try
            With CmdD_Nal
                .Connection = cn
                .CommandType = CommandType.Text
                ' Filters typed into the form are appended as parameters. The text values are
                ' passed as strings and left to SQL Server to convert.
                strQuery = "SELECT DokrID, Sifra_OE, Sifra_Dok, Broj_Dok, Sifra_Prim, ImaDodatna, Datum_Dok, Sifra_Nal, Broj_Nal FROM Dokr WHERE Broj_nal IS NOT NULL AND Datum_Dok >=@DatOd AND Datum_Dok <=@DatDo"
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DatOd", VoSqlDat(txtDatOd.Value)))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DatDo", VoSqlDat(txtDatDo.Value)))

                If PovtKnizNeAzurGlk <> "D" Then
                    strQuery = strQuery & " AND DokrID IN (Select DISTINCT DokrID FROM FavtVrski) "
                End If

                If txtSifNal.Text <> "" Then
                    strQuery = strQuery & " AND Sifra_Nal=@Sifra_Nal"
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Nal", txtSifNal.Text))
                End If
                If txtBrNalOd.Text <> "" Then
                    strQuery = strQuery & " AND Broj_Nal>=@BrNalOd"
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@BrNalOd", txtBrNalOd.Text))
                End If
                If txtBrNalDo.Text <> "" Then
                    strQuery = strQuery & " AND Broj_Nal<=@BrNalDo"
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@BrNalDo", txtBrNalDo.Text))
                End If
                If txtOrgEd.Text <> "" Then
                    strQuery = strQuery & " AND Sifra_OE=@Sifra_OE"
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", txtOrgEd.Text))
                End If

                If txtTipDok.Text <> "" Then
                    strQuery = strQuery & " AND Sifra_Dok=@Sifra_Dok"
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Dok", txtTipDok.Text))
                End If

                .CommandText = strQuery
                rdr = .ExecuteReader
            End With

            ' i is the index of the last row read. PrebaraniDok starts with 201 slots (0 to 200)
            ' and grows by 50. For example, row 201 has i = 200 and fits, while row 202 has i =
            ' 201, so the upper bound becomes 250.
            i = -1

            periodi = 200
            brstavki = -1
            j = 50

            ReDim PrebaraniDok(periodi)
            ReDim NajdeniNal(j)

            While (rdr.Read())
                i = i + 1
                If i > periodi Then
                    periodi = periodi + 50
                    ReDim Preserve PrebaraniDok(periodi)
                End If

                PrebaraniDok(i).DokrID = Convert.ToInt32(rdr("DokrID"))
                PrebaraniDok(i).Sifra_OE = Convert.ToInt32(rdr("Sifra_Oe"))
                PrebaraniDok(i).Sifra_Dok = Convert.ToInt32(rdr("Sifra_Dok"))
                PrebaraniDok(i).Broj_Dok = Convert.ToInt32(rdr("Broj_Dok"))
                PrebaraniDok(i).Sifra_Prim = Konv.ObjVoStr(rdr("Sifra_Prim"))
                PrebaraniDok(i).ImaDodatna = Konv.ObjVoStr(rdr("ImaDodatna"))
                PrebaraniDok(i).Datum_Dok = Convert.ToDateTime(rdr("Datum_Dok"))
                PrebaraniDok(i).Sifra_Nal = Convert.ToInt32(rdr("Sifra_Nal"))
                PrebaraniDok(i).Broj_Nal = Convert.ToInt32(rdr("Broj_Nal"))

            End While

            rdr.Close()

            ' Trims the array to exactly the rows read. With no rows, i stays -1, the array
            ' becomes empty and every later loop over 0 To periodi is skipped.
            periodi = i
            ReDim Preserve PrebaraniDok(periodi)

            TekstPoraki.Text = "Najdeni se " & (periodi + 1).ToString & " dokumenti"
            Application.DoEvents()

            ' Deduplicates pairs by a linear scan of every slot, including unfilled ones. Unfilled
            ' slots never match because the document keys are never empty strings. Keys are
            ' compared as text.
            For i = 0 To periodi

                NalogNajden = False
                For k = 0 To j
                    If NajdeniNal(k).Sifra_Nal = PrebaraniDok(i).Sifra_Nal.ToString And NajdeniNal(k).Broj_Nal = PrebaraniDok(i).Broj_Nal.ToString Then
                        NalogNajden = True
                        Exit For
                    End If
                Next

                If NalogNajden = False Then

                    brstavki = brstavki + 1
                    ' NajdeniNal starts with 51 slots (0 to 50) and grows by 20. For example, the
                    ' 52nd distinct pair has brstavki = 51, which raises the bound to 70.
                    If brstavki > j Then
                        j = j + 20
                        ReDim Preserve NajdeniNal(j)
                    End If
                    NajdeniNal(brstavki).Sifra_Nal = PrebaraniDok(i).Sifra_Nal.ToString
                    NajdeniNal(brstavki).Broj_Nal = PrebaraniDok(i).Broj_Nal.ToString
                    NajdeniNal(brstavki).VkStavki = 0

                End If

            Next

            ' j becomes the count of distinct pairs minus one. It is -1 when none were found,
            ' which leaves an empty array and skips the stored procedure.
            j = brstavki

            ReDim Preserve NajdeniNal(j)

            TekstPoraki.Text = TekstPoraki.Text & " i " & (j + 1).ToString & " nalozi" & vbNewLine
            Application.DoEvents()

            ' The procedure runs for every distinct pair before any document is re-posted. One
            ' command is reused, with its parameters cleared on each pass.
            If j > -1 Then
                CmdD_Nal = New System.Data.SqlClient.SqlCommand
                With CmdD_Nal

                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_NamaliRbrFavtVrski"

                    For i = 0 To j
                        With Nal

                            CmdD_Nal.Parameters.Clear()

                            CmdD_Nal.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Nal", NajdeniNal(i).Sifra_Nal))
                            CmdD_Nal.Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_Nal", NajdeniNal(i).Broj_Nal))
                            CmdD_Nal.ExecuteNonQuery()

                        End With
                    Next

                End With
            End If
        Catch e As Exception
            ' A failure in the query or renumbering phase closes the reader, shows the error and
            ' stops processing.
            Try
                ' The inner Try discards any error from closing, for example when the failure
                ' happened before the reader was opened.
                rdr.Close()
            Catch
            End Try
            TekstPoraki.Text = TekstPoraki.Text & e.Message & vbNewLine
            TekstPoraki.BackColor = System.Drawing.Color.Red
            cmdObrabotka.Enabled = True
            Exit Sub
        End Try

        ' Re-posting failures do not stop the loop; they only add to the log. Progress shows the
        ' zero-based index over the last index, so ten documents go from "0/9" to "9/9". DoEvents
        ' lets the form repaint between documents.
        For i = 0 To periodi

            With PrebaraniDok(i)
                txtPorEdenDok.Text = i.ToString & "/" & periodi.ToString
                Application.DoEvents()

                Sifra_Prim = PrebaraniDok(i).Sifra_Prim

                ' Only the order number is handed to posting. The order code is used afterwards,
                ' only to find which pair to count.
                If PovtAzurEdenDok(.Sifra_OE.ToString, .Sifra_Dok.ToString, .Broj_Dok.ToString, .Sifra_Prim, .ImaDodatna, .Datum_Dok, .Broj_Nal.ToString) Then

                    OznaciPromenetNalog(PrebaraniDok(i).Sifra_Nal.ToString, PrebaraniDok(i).Broj_Nal.ToString, NajdeniNal)

                End If

            End With

        Next

        PopolniGridSoPromNal(NajdeniNal)

        cmdObrabotka.Enabled = True

        Me.ActiveControl = txtDatOd

    End Sub

    ''' <summary>
    ''' Re-posts one document in two steps. OtvKniz runs first, over the single-number range BrDok
    ''' to BrDok, and AzurDokumenti runs only if it succeeds. MaxDokrID starts at 0 and the same
    ''' variable is passed to both calls. The function returns False if either step fails.
    ''' </summary>
    Private Function PovtAzurEdenDok(ByVal Sifra_OE As String, ByVal Sifra_Dok As String, ByVal Broj_Dok As String, ByVal Sifra_Prim As String, ByVal ImaDodatna As String, ByVal Datum_Dok As Date, ByVal Broj_Nal As String) As Boolean

        Dim Postoi As Boolean = True
        Dim pomGranica() As String
        Dim BrDok As Integer

        ' Cleared so that a failure appends only the text written during this document's calls.
        txtPorEdenDok.Text = ""


        BrDok = Convert.ToInt32(Broj_Dok)
        Dim MaxDokrID As Integer = 0

        If ObrOtvKniz.OtvKniz(Sifra_OE, Sifra_Dok, BrDok, BrDok, Sifra_Prim, ImaDodatna, txtPorEdenDok, False, MaxDokrID) Then

            If Not obrKniz.AzurDokumenti(Sifra_OE, Sifra_Dok, Broj_Dok, Broj_Dok, Datum_Dok, Datum_Dok, Broj_Nal, txtPorEdenDok, pomGranica, Sifra_Prim, False, False, MaxDokrID, "", "") Then
                TekstPoraki.Text = TekstPoraki.Text & txtPorEdenDok.Text.Trim & vbNewLine
                TekstPoraki.BackColor = System.Drawing.Color.Red

                Postoi = False

            End If

        Else
            ' A failure in OtvKniz is logged without turning the log red, unlike a failure in
            ' AzurDokumenti.
            TekstPoraki.Text = TekstPoraki.Text & txtPorEdenDok.Text.Trim & vbNewLine

            Postoi = False

        End If

        PovtAzurEdenDok = Postoi
    End Function

    ''' <summary>
    ''' Increments VkStavki of the entry that matches both keys, in the caller's array. Entries are
    ''' unique by construction, so at most one matches. VkStavki therefore ends up as the number of
    ''' successfully re-posted documents for that order. An empty array has an upper bound of -1, so
    ''' nothing happens.
    ''' </summary>
    Private Sub OznaciPromenetNalog(ByVal Sifra_Nal As String, ByVal Broj_Nal As String, ByRef TekNalozi() As Nalozi)
        Dim j As Integer

        For j = 0 To UBound(TekNalozi, 1)
            If TekNalozi(j).Sifra_Nal = Sifra_Nal And TekNalozi(j).Broj_Nal = Broj_Nal Then
                TekNalozi(j).VkStavki = TekNalozi(j).VkStavki + 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds the grid from pairs with VkStavki &gt; 0. Each order is loaded through
    ''' BazaNalozi.Podigni to obtain its date. Row values follow the grid column order: code,
    ''' number, date.
    ''' </summary>
    Private Sub PopolniGridSoPromNal(ByVal NajdeniNal() As Nalozi)
        Dim TekNal As BazaNalozi
        Dim MatVr As Greski
        Dim i As Integer
        Dim SifkNal As String()

        lstStavki.PocniCrtanje()

        lstStavki.BrisiLista()

        For i = 0 To UBound(NajdeniNal, 1)

            If NajdeniNal(i).VkStavki > 0 Then

                TekNal = New BazaNalozi
                With TekNal
                    .Sifra_Nal = NajdeniNal(i).Sifra_Nal
                    .Broj_Nal = Convert.ToInt32(NajdeniNal(i).Broj_Nal)
                    .Podigni(True, PodigniOpcii.Postoecki, MatVr)
                    NajdeniNal(i).Datum_Nal = .Datum_Nal

                End With

                Dim RedNaloz(2) As String

                RedNaloz(0) = NajdeniNal(i).Sifra_Nal
                RedNaloz(1) = NajdeniNal(i).Broj_Nal
                RedNaloz(2) = NajdeniNal(i).Datum_Nal.ToString

                SifkNal = RedNaloz
                lstStavki.DodajRedica(SifkNal)


            End If
        Next

        ' Adds the trailing blank row, which cmdPrik_Click skips because its code is empty.
        lstStavki.DodajRedica()
        lstStavki.ZavrsiCrtanjeBezFokus()
        lstStavki.PocniBezFokus()
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = cmdKraj
    End Sub

    ''' <summary>
    ''' Resets the organisational-unit, order-range and order-code filters and empties the grid.
    ''' </summary>
    Private Sub OdPocetok()

        txtOrgEd.Text = ""
        txtBrNalOd.Text = ""
        txtBrNalDo.Text = ""
        txtSifNal.Text = ""
        lstStavki.BrisiLista()

    End Sub


    ''' <summary>
    ''' Prints each grid row with a non-empty order code. Rows are addressed from 1 to BrojNaRedici.
    ''' The glk_nalog_f11 parameter picks the report kind: "S" gives Standarden, and any other value
    ''' gives Detalen.
    ''' </summary>
    Private Sub cmdPrik_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrik.Click
        Dim BrNalog As String
        Dim Sifkgl_nalog_f11 As String = TekParam.ZemiStr("glk_nalog_f11")
        Dim i As Integer
        Dim Sifnal As String

        For i = 1 To lstStavki.BrojNaRedici
            Sifnal = lstStavki.Pole("sifnal", i)

            If Sifnal <> "" Then
                BrNalog = lstStavki.Pole("brnal", i)

                If Sifkgl_nalog_f11 = "S" Then
                    IzvNal.PreglNalog("P", Sifnal, BrNalog, 1, KakovReport.Standarden, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, "", "", "", "", DaNe.Ne, DaNe.Ne, "")
                Else
                    IzvNal.PreglNalog("P", Sifnal, BrNalog, 1, KakovReport.Detalen, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, "", "", "", "", DaNe.Ne, DaNe.Ne, "")
                End If
            End If
        Next
    End Sub
End Class
