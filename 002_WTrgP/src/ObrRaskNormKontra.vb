' For one organisation unit and a date range, this form deletes the documents of two fixed
' document types for each day, then runs sp_PostNulaKSPrometRKolic for that unit and day, and
' writes each step to TekstPoraki. IzvrsiObrabotka first calls Proverki, which checks the inputs
' and returns the unit code, and then calls IzbrisiDokumenti_DeMarkPromet once per day. That
' method calls VratiOrgEdZaMarkirackaOrg to get the related units as a comma list and
' ProveriDok_BrNal to get the day's documents, and only then deletes inside one transaction. All
' database work shares the connection cn, and the fields TipDokPoz and TipDokNeg carry the two
' document types between the steps.
Imports System.Data.SqlClient

Public Class ObrRaskNormKontra
    'Referenci
    Private WithEvents txtTDIzlPoz As TugaSifra
    Private WithEvents txtTDIzlNeg As TugaSifra
    Private WithEvents txtDatOd As DatumTextBox
    Private WithEvents txtOrgEd As TugaSifra

    'Labeli
    Private GreskaProv As New ErrorProvider
    Private lblOrgEd, lblImeOrgEd, lblTDIzlPoz, lblTDIzlNeg, lblTDVlPoz, lblTDVlNeg As Label
    Private lblTDImeIzlPoz, lblTDImeIzlNeg, lblTDImeVlPoz, lblTDImeVlNeg As Label
    Private lblDatOd, lblPrazen As Label

    Private iGreska As Integer
    ''' <summary>
    ''' Document type codes. The constructor loads them from the TekParam keys TipDokRasknKafPoz and
    ''' TipDokRasknKafNeg, and IzvrsiObrabotka and ProveriDok_BrNal read them again from the
    ''' read-only text boxes.
    ''' </summary>
    Private TipDokPoz, TipDokNeg As String

    ''' <summary>
    ''' A document found for one day. ProveriDok_BrNal fills Sifra_OE, Sifra_Dok and Broj_Dok, and
    ''' IzbrisiDokumenti_DeMarkPromet converts these three to integers to use as the keys for both
    ''' delete procedures.
    ''' </summary>
    Private Structure DokRaskn
        Dim Sifra_OE As String
        Dim Sifra_Dok As String
        Dim Broj_Dok As String
        Dim Konto As String
        Dim Datum_Dok As Date
        Dim DanDokCena As String
        Dim DanMagCena As String
    End Structure
    Private WithEvents txtDatDo As DatumTextBox

    ''' <summary>
    ''' Every control is created here before InitializeComponent and NacrtajEkran use it. Each
    ''' TugaSifra receives the label in which it shows the name that matches the entered code.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        lblOrgEd = New Label
        lblImeOrgEd = New Label
        txtOrgEd = New TugaSifra("OrgEd", 3, lblImeOrgEd, GreskaProv, True)

        lblTDIzlPoz = New Label
        lblTDIzlNeg = New Label
        lblTDVlPoz = New Label
        lblTDVlNeg = New Label
        lblTDImeIzlPoz = New Label
        lblTDImeIzlNeg = New Label
        lblTDImeVlPoz = New Label
        lblTDImeVlNeg = New Label
        txtTDIzlPoz = New TugaSifra("TipDok", lblTDImeIzlPoz)
        txtTDIzlNeg = New TugaSifra("TipDok", lblTDImeIzlNeg)
        lblDatOd = New Label
        txtDatOd = New DatumTextBox
        txtDatDo = New DatumTextBox
        lblPrazen = New Label
        ' The parameter values become the fixed document types, because DrugoLoad copies them into
        ' text boxes and then makes those boxes read-only.
        TipDokPoz = TekParam.ZemiStr("TipDokRasknKafPoz")
        TipDokNeg = TekParam.ZemiStr("TipDokRasknKafNeg")

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Lays out the left panel: the organisation unit with its name label, the from and to dates on
    ''' a single row, and the two document type fields. The label from "prazen" is added after
    ''' these.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-azurdok", TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("datum", 8, lblDatOd, txtDatOd)
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)
        DodPoleOpisMe("m-tdpozizl", 3, lblTDIzlPoz, txtTDIzlPoz, lblTDImeIzlPoz, 10)
        DodPoleOpisMe("m-tdnegizl", 3, lblTDIzlNeg, txtTDIzlNeg, lblTDImeIzlNeg, 10)
        DodLabelaMe("prazen", lblPrazen)
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Top += 70
        TekstPoraki.Height -= 20

        ' The single date label covers both boxes, so "from - to" text is added to it.
        lblDatOd.Text &= " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")

        ' Both ends of the range default to yesterday, so accepting the defaults processes one
        ' day.
        txtDatOd.Value = Date.Today.AddDays(-1)
        txtDatDo.Value = Date.Today.AddDays(-1)
        txtTDIzlPoz.Text = TipDokPoz
        txtTDIzlNeg.Text = TipDokNeg
        txtTDIzlPoz.ReadOnly = True
        txtTDIzlNeg.ReadOnly = True
        Me.ActiveControl = txtOrgEd

        Me.Width += 80
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' The document types are read again from the boxes before Proverki checks that they exist. The
    ''' nested loops visit each date from txtDatOd to txtDatDo inclusive. For example, the 3rd to
    ''' the 5th gives three calls, and a start date after the end date gives none. The result of
    ''' IzbrisiDokumenti_DeMarkPromet is ignored, so a day that fails does not stop the days after
    ''' it.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        TekstPoraki.Text = ""
        Application.DoEvents()
        TipDokPoz = txtTDIzlPoz.Text
        TipDokNeg = txtTDIzlNeg.Text
        Dim BOrgEd As String()
        If Proverki(BOrgEd) = False Then Exit Sub

        If BOrgEd Is Nothing Then Exit Sub
        Dim i As Integer
        Dim Datum As Date
        For i = 0 To UBound(BOrgEd)
            Datum = txtDatOd.Value
            Do While Datum <= txtDatDo.Value
                IzbrisiDokumenti_DeMarkPromet(BOrgEd(i), Datum)
                Datum = Datum.AddDays(1)
            Loop
        Next
    End Sub

    ''' <summary>
    ''' Returns False at the first failed check and sets BOrgEd only when every check passes. An
    ''' empty unit code returns False with no message.
    ''' </summary>
    Private Function Proverki(ByRef BOrgEd As String()) As Boolean
        'sifra na org.ed. mora da e vnesena
        If txtOrgEd.Text.Trim = "" Then Return False

        'daliTipDok Postojat
        Dim BazaTipD As New BazaTipDok
        Dim grGreski As Greski
        ' PodigniOpcii.Postoecki asks BazaTipDok only to load an existing record, so a False
        ' result means the type code was not found.
        If BazaTipD.Podigni(TipDokPoz, PodigniOpcii.Postoecki, grGreski) = False Then
            TekstPoraki.Text = "Ne postoi tip dok. " & TipDokPoz
            Application.DoEvents()
            Return False
        End If
        If BazaTipD.Podigni(TipDokNeg, PodigniOpcii.Postoecki, grGreski) = False Then
            TekstPoraki.Text = "Ne postoi tip dok. " & TipDokNeg
            Application.DoEvents()
            Return False
        End If

        'poverka za mesecot
        If txtDatOd.Value.Year = txtDatDo.Value.Year AndAlso txtDatOd.Value.Month = txtDatDo.Value.Month Then
            ' e Ok
        ElseIf TekParam.ZemiStr("dozv_neogr_raskn").Trim <> "D" Then
            Msg.Por("IstMesec")
            Return False
        End If

        Dim SqlCmd As SqlCommand
        Dim drC As SqlDataReader
        Dim SifGrOrg As String = ""
        Try
            SqlCmd = New SqlCommand
            With SqlCmd
                .Connection = cn
                .CommandType = CommandType.Text
                ' The unit must belong to at least one group in GrOrg with GotovPro = 'D'. Only
                ' the first row returned is read.
                .CommandText = "SELECT G.Sif_GrOrg FROM GrOrg G Inner Join SGrOrg S On G.Sif_GrOrg=S.Sif_GrOrg And S.Sifra_OE=@Sifra_OE WHERE G.GotovPro='D'"
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", txtOrgEd.Text))
                'Citanje OrgEd...
                drC = .ExecuteReader
            End With

            If drC.Read Then SifGrOrg = ObjVoStr(drC.Item("Sif_GrOrg"))
            drC.Close()

            If SifGrOrg = "" Then
                TekstPoraki.Text = "Za org.ed. " & txtOrgEd.Text & " ne e predvideno raskn.po normativ"
                Application.DoEvents()
                Return False
            Else
                ' On success the result holds exactly one element, the trimmed unit code, and
                ' IzvrsiObrabotka loops over it.
                ReDim BOrgEd(0)
                BOrgEd(0) = txtOrgEd.Text.Trim
            End If
        Catch ex As Exception
            TekstPoraki.Text = ex.Message
            Application.DoEvents()
            Try
                drC.Close()
            Catch
            End Try
            Return False
        End Try

        Return True
    End Function

    'Funkcija za povtorno raskni`uvawe, brisenje na dokumentite i MarkPromet od dadeniot datum
    Private Function IzbrisiDokumenti_DeMarkPromet(ByVal SifOrgEd As String, ByVal Datum As Date) As Boolean

        ' The related units come back as a comma-separated string, and ProveriDok_BrNal uses that
        ' string to search for documents in all of them.
        Dim BOrgEd As String()
        Dim NizaOrgEd As String
        If VratiOrgEdZaMarkirackaOrg(SifOrgEd, BOrgEd, NizaOrgEd) = False Then Return False

        ' Starts as an empty array, so the UBound check below catches a day with no documents.
        Dim DokZaRaskn(-1) As DokRaskn
        If ProveriDok_BrNal(NizaOrgEd, DokZaRaskn, Datum) = False Then Return False

        Dim i, jNew, jBroj As Integer
        If DokZaRaskn Is Nothing Then Return False
        jNew = UBound(DokZaRaskn)
        If jNew < 0 Then Return False

        Dim SqlCmd As New SqlCommand
        Dim SqlTrans As SqlTransaction

        Try
            ' Every delete for the day and the final procedure call share one transaction. Either
            ' all of them are committed together, or the Catch rolls all of them back.
            SqlTrans = cn.BeginTransaction
            For i = 0 To jNew
                'brisenje
                With SqlCmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    ' For each document, sp_BrisiStavr_Site runs first and sp_BrisiDokr runs
                    ' second, using the same three integer keys. Both get null for @Sifra_Prim and
                    ' @ImaDodatna.
                    .CommandText = "sp_BrisiStavr_Site"
                    .Transaction = SqlTrans
                    .Parameters.Clear()
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", ObjVoInt(DokZaRaskn(i).Sifra_OE)))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Dok", ObjVoInt(DokZaRaskn(i).Sifra_Dok)))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_dok", ObjVoInt(DokZaRaskn(i).Broj_Dok)))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ImaDodatna", DBNull.Value))
                    .ExecuteNonQuery()
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_BrisiDokr"
                    .Transaction = SqlTrans
                    .Parameters.Clear()
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", ObjVoInt(DokZaRaskn(i).Sifra_OE)))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Dok", ObjVoInt(DokZaRaskn(i).Sifra_Dok)))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Broj_dok", ObjVoInt(DokZaRaskn(i).Broj_Dok)))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ImaDodatna", DBNull.Value))
                    .ExecuteNonQuery()
                End With
                TekstPoraki.Text &= "Izbri{an dok. " & UnvFormat.OeDokBroj(DokZaRaskn(i).Sifra_OE, DokZaRaskn(i).Sifra_Dok, DokZaRaskn(i).Broj_Dok) & " - " & Datum.ToShortDateString & vbNewLine
                Application.DoEvents()
            Next

            'MarkPromet
            With SqlCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                ' Runs once per day, after every document has been deleted. It receives the unit
                ' chosen on the form, not the related units.
                .CommandText = "sp_PostNulaKSPrometRKolic"
                .Transaction = SqlTrans
                .Parameters.Clear()
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", SifOrgEd))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum", Datum))
                .ExecuteNonQuery()

                TekstPoraki.Text &= "Obele`an promet za povtorno raskni`uvawe vo " & SifOrgEd & " - " & CStr(ObjVoDate(Datum)) & vbNewLine
                ' Moves the caret to the end and scrolls, so the newest log line stays visible
                ' while DoEvents repaints the form.
                TekstPoraki.SelectionStart = TekstPoraki.Text.Length
                TekstPoraki.ScrollToCaret()
                Application.DoEvents()
            End With

            SqlTrans.Commit()
            Return True
        Catch ex As Exception
            Try
                SqlTrans.Rollback()
            Catch
            End Try
            TekstPoraki.Text &= vbNewLine & ex.Message
            TekstPoraki.SelectionStart = TekstPoraki.Text.Length
            TekstPoraki.ScrollToCaret()
            Application.DoEvents()
        End Try
    End Function

    ''' <summary>
    ''' Calls sp_PodigniGotSurOrg with the unit code as an integer and reads Sifra_OE_Sur from each
    ''' row. The result is True only when at least one row comes back. With no rows it writes a
    ''' message and returns False.
    ''' </summary>
    Private Function VratiOrgEdZaMarkirackaOrg(ByVal OrgEd As String, ByVal BOrgEd As String(), ByRef NizaOrgEd As String) As Boolean
        Dim SqlCmd As SqlCommand
        Dim drC As SqlDataReader
        Dim SifOrgEd As String
        Dim bResult As Boolean = False

        If OrgEd <> "" Then
            SqlCmd = New SqlCommand
            Try
                With SqlCmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PodigniGotSurOrg"
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Oe_Got", ObjVoInt(OrgEd)))
                    drC = .ExecuteReader
                End With

                ' The array starts with 51 slots (0 to 50) and grows by 20 whenever the index
                ' passes the top. For 53 rows, i reaches 51 and the upper bound becomes 70. The
                ' ReDim Preserve after the loop then cuts it to 52.
                Dim i As Integer = -1
                Dim iPointer As Integer = 50
                ReDim BOrgEd(iPointer)
                Do While drC.Read
                    i += 1
                    If i > iPointer Then
                        iPointer += 20
                        ReDim Preserve BOrgEd(iPointer)
                    End If
                    SifOrgEd = ObjVoStr(drC.Item("Sifra_OE_Sur"))
                    ' NizaOrgEd is a fresh empty variable in the caller, so the first code starts
                    ' the list and later codes are added after commas, for example "12,15,20".
                    If NizaOrgEd = "" Then
                        NizaOrgEd = SifOrgEd
                    Else
                        NizaOrgEd &= "," & SifOrgEd
                    End If
                    BOrgEd(i) = ObjVoStr(drC.Item("Sifra_OE_Sur"))
                Loop
                drC.Close()

                If i < 0 Then
                    TekstPoraki.Text = "Ne se definirani org.ed. za koi se raskn.po normativ"
                Else
                    bResult = True
                End If
                ReDim Preserve BOrgEd(i)
            Catch ex As Exception
                TekstPoraki.Text = ex.Message
                Application.DoEvents()
                Try
                    drC.Close()
                Catch
                End Try
            End Try
        Else
            bResult = False
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Searches for documents of both document types, passed as a single "poz,neg" string, for the
    ''' unit list, with both date bounds set to the same day. Returns True only when rows exist and
    ''' none of them is already in a nalog.
    ''' </summary>
    Private Function ProveriDok_BrNal(ByVal NizaOrgEd As String, ByRef DokZaRaskn() As DokRaskn, ByVal DatumDok As Date) As Boolean
        Dim SqlCmd As SqlCommand
        Dim drC As SqlDataReader
        Dim BrojDok, BrojNal, SifraNal As String
        Dim SifraDok, SifaOrgEd As String
        Dim BrojDokumenti As Integer
        Dim Poraka As String

        TipDokPoz = txtTDIzlPoz.Text
        TipDokNeg = txtTDIzlNeg.Text

        Dim bResult As Boolean = False
        Dim PostojatBrNal As Boolean = False

        If NizaOrgEd <> "" Then
            SqlCmd = New SqlCommand

            Try
                With SqlCmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_DajDokZaOrgTipD"
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KoiOE", NizaOrgEd))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@TipDok", txtTDIzlPoz.Text & "," & txtTDIzlNeg.Text))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Od", DatumDok))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Do", DatumDok))
                    drC = .ExecuteReader
                End With

                BrojDokumenti = 0
                Poraka = ""
                Do While drC.Read
                    BrojDokumenti += 1

                    'mora da e vo ciklus sekoj zapis
                    SifaOrgEd = ObjVoStr(drC.Item("Sifra_OE"))
                    SifraDok = ObjVoStr(drC.Item("Sifra_Dok"))
                    BrojDok = ObjVoStr(drC.Item("Broj_Dok"))
                    BrojNal = ObjVoStr(drC.Item("Broj_Nal"))
                    SifraNal = ObjVoStr(drC.Item("Sifra_Nal"))

                    ' The array grows by one for each row read, so its upper bound is always
                    ' BrojDokumenti - 1.
                    ReDim Preserve DokZaRaskn(BrojDokumenti - 1)
                    With DokZaRaskn(BrojDokumenti - 1)
                        .Sifra_OE = SifaOrgEd
                        .Sifra_Dok = SifraDok
                        .Broj_Dok = BrojDok
                    End With
                    ' A non-empty Broj_Nal marks the document as already in a nalog. Rows are
                    ' still collected, but this flag makes the function return False, so nothing
                    ' is deleted for that day.
                    If BrojNal <> "" Then
                        PostojatBrNal = True
                        Poraka &= "Dok. " & SifaOrgEd & "-" & SifraDok & "/" & BrojDok & " e vo nalog " & SifraNal & "/" & BrojNal & vbNewLine
                    End If
                Loop
                drC.Close()

                ' Both this message and the nalog list replace TekstPoraki.Text and so clear the
                ' lines logged for earlier days. In this branch Exit Function returns bResult,
                ' which is still False.
                If BrojDokumenti <= 0 Then
                    TekstPoraki.Text = "Nema dokumenti"
                    Exit Function
                ElseIf PostojatBrNal = True Then
                    TekstPoraki.Text = Poraka
                    Application.DoEvents()
                    bResult = False
                Else
                    bResult = True
                End If

            Catch ex As Exception
                ' Errors here appear in a message box, unlike the other methods, which write them
                ' to TekstPoraki. The function then returns False.
                MessageBox.Show(ex.Message)
                Try
                    drC.Close()
                Catch
                End Try
            End Try
        Else
            bResult = False
        End If

        Return bResult
    End Function

End Class
