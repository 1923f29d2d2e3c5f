' Pulls stock, IOS, payment and financial-document data from the wTrgSrv web service and writes it
' into the SQL Server database reached through the form's shared connection cn. Each Zemi function
' has the same shape. It first sets its result to False and calls the service into a DataSet,
' returning with a message box if the call fails or throws. It then sizes a progress bar to the
' row count and walks the rows, updating labels and calling Application.DoEvents so the form keeps
' repainting. ZemiFinDok also builds a result DataSet through InicDataSet and dsNovRed that lists
' each document it deleted or saved. Row failures in ZemiNaplata and ZemiFinDok are logged with
' DodajProblemi and the loop goes on, while ZemiZaliha and ZemiIOS stop at the first exception.
Imports WTrgP.WebRefSrv
Imports System.Data.SqlClient
Imports WTrgP.Konv
Partial Public Class PrefCentrala
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Downloads stock for one organizational unit and upserts each row into LanveNex by Sifra_OE and
    ''' Sifra_Art. There is no transaction here. An exception ends the loop after the earlier rows
    ''' have been written, and the result is False.
    ''' </summary>
    Private Function ZemiZaliha() As Boolean
        Dim SifOE As String
        Dim IzrStr As String
        Dim dsRez As DataSet
        Dim i, BrojRedovi As Integer
        Dim ParamCmnd As SqlCommand
        Dim dr As SqlDataReader
        Dim DanCena As String
        Dim Pom As String
        Dim Cena, Vlez, Izlez, Psn As Decimal

        Dim BrojReden As Integer = 0
        Dim Art, StrOE As String

        ZemiZaliha = False
        dsRez = New DataSet
        ParamCmnd = New SqlCommand
        SifOE = txtSifOE.Text
        Pom = TekParam.ZemiStr("OEZaZaliha")
        ' The unit typed on the form is used unless the OEZaZaliha parameter is non-blank, which
        ' then wins. Only the test trims it, so a parameter of " 02 " is sent as " 02 " with its
        ' spaces.
        If Not (Pom.Trim = "") Then SifOE = Pom
        Try
            Dim WebServis As WebRefSrv.wTrgSrv
            WebServis = New WebRefSrv.wTrgSrv
            ' The service fills dsRez by reference, and a False return means no stock arrived and
            ' the database is not touched.
            If Not WebServis.ZemiZalihi(SifOE, dsRez) Then
                MessageBox.Show("NE DOBIV ZALIHI")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' Exit Function returns the False assigned at the start.
            Exit Function
        End Try

        ' Only the first table of the returned DataSet is read, and with zero rows the loop is
        ' skipped and the result is True.
        BrojRedovi = dsRez.Tables(0).Rows.Count
        stsZal.Maximum = BrojRedovi
        stsZal.Value = 0

        Try
            With ParamCmnd
                ' The command reuses the form's shared connection cn, which must already be open
                ' for ExecuteReader and ExecuteNonQuery to run.
                .Connection = cn
                .CommandType = CommandType.Text
            End With
            With dsRez.Tables(0)
                For i = 0 To .Rows.Count - 1
                    BrojReden += 1
                    Art = .Rows(i).Item("Art").ToString
                    ' The key written for each row comes from the row's own OE column, not from
                    ' the SifOE sent to the service.
                    StrOE = .Rows(i).Item("OE").ToString
                    DanCena = .Rows(i).Item("DanCena").ToString
                    Cena = ObjVoDec(.Rows(i).Item("Cena"))
                    Vlez = ObjVoDec(.Rows(i).Item("Vlez"))
                    Izlez = ObjVoDec(.Rows(i).Item("Izlez"))
                    Psn = ObjVoDec(.Rows(i).Item("POsn"))
                    lblTekZal.Text = Art
                    ' DoEvents lets the form process pending messages, so the current article
                    ' label and the progress bar repaint during a long download.
                    Application.DoEvents()
                    With ParamCmnd
                        .CommandText = "SELECT * FROM LanveNex WHERE " & _
                        "Sifra_OE=@Sifra_OE " & _
                        "AND Sifra_art=@Sifra_Art"
                        ' Parameters are cleared only here. The two key parameters added next stay
                        ' on the command and are reused by the UPDATE or INSERT, which only adds
                        ' its five value parameters.
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@Sifra_OE", StrOE))
                        .Parameters.Add(New SqlParameter("@Sifra_Art", Art))
                        dr = .ExecuteReader
                    End With
                    ' Any matching row picks UPDATE, which rewrites every row with that Sifra_OE
                    ' and Sifra_Art pair; no match picks INSERT.
                    If dr.Read Then
                        IzrStr = "UPDATE LanveNex SET Cena=@Cena, " & _
                        "DanCena=@DanCena, " & _
                        "Vlez=@Vlez, " & _
                        "Izlez=@Izlez, " & _
                        "Posn=@Posn " & _
                        "WHERE Sifra_Art=@Sifra_Art " & _
                        "AND Sifra_OE=@Sifra_OE"
                    Else
                        ' Columns the service does not supply are inserted as zero: Prof_Rez and
                        ' the eight columns from NabCena onward.
                        IzrStr = "INSERT INTO LanveNex " & _
                                 "(Sifra_OE, Sifra_Art, Vlez, Izlez, Prof_Rez, Cena, DanCena, POsn, NabCena, DokCena, Uces, VRN_Vlez, VRN_Izlez, NNabCena, NMinCena, NMaxCena) " & _
                                 "VALUES (@Sifra_OE, " & _
                                 "@Sifra_Art, " & _
                                 "@Vlez, " & _
                                 "@Izlez, " & _
                                 "0, " & _
                                 "@Cena, " & _
                                 "@DanCena, " & _
                                 "@Posn, " & _
                                 "0, 0, 0, 0, 0, 0, 0, 0" & _
                                 " )"
                    End If
                    ' The reader is closed before ExecuteNonQuery because a connection without
                    ' multiple active result sets refuses other commands while a reader is open.
                    dr.Close()
                    ParamCmnd.CommandText = IzrStr
                    ParamCmnd.Parameters.Add(New SqlParameter("@Cena", Cena))
                    ' DanCena is sent as the string read from the row, while Cena, Vlez, Izlez and
                    ' Posn go as Decimal values.
                    ParamCmnd.Parameters.Add(New SqlParameter("@DanCena", DanCena))
                    ParamCmnd.Parameters.Add(New SqlParameter("@Vlez", Vlez))
                    ParamCmnd.Parameters.Add(New SqlParameter("@Izlez", Izlez))
                    ParamCmnd.Parameters.Add(New SqlParameter("@Posn", Psn))
                    ParamCmnd.ExecuteNonQuery()
                    ' Value is the zero-based index, so the bar stops at Count-1 while the label
                    ' shows i+1 of Count, for example 3/3 with Value 2.
                    stsZal.Value = i
                    lblStsZal.Text = (i + 1).ToString & "/" & BrojRedovi.ToString
                Next i
            End With

            ' True is set only after every row has been written.
            ZemiZaliha = True
        Catch ex As Exception
            ZemiZaliha = False
            MsgBox(ex.Message)
        End Try
    End Function

    Private Function ZemiIOS() As Boolean
        Dim Nar_Brzo_Kom As String
        Dim dsRez As DataSet
        Dim i, BrojRedovi As Integer
        Dim BrojDok As String
        Dim Dat As Date
        Dim Dol, Pob, PDol, PPob As Decimal
        Dim BrojReden As Integer = 0
        Dim SifDok, SifKup, SifOE, SifZa As String
        Dim cmd As SqlCommand
        Dim Rok As Integer
        Dim StrSql As String

        ZemiIOS = False

        dsRez = New DataSet
        cmd = New SqlCommand

        ' The integer parameter nar_brz_komerc is passed to the service in its string form.
        Nar_Brzo_Kom = TekParam.ZemiInt("nar_brz_komerc").ToString


        lblIOS.Text = resTek.GetStrRob("p-ios")
        Try
            Dim WebServis As WebRefSrv.wTrgSrv
            WebServis = New WebRefSrv.wTrgSrv
            ' The first two arguments are empty strings, and the region and city text boxes narrow
            ' both what the service returns and what is deleted locally below.
            If Not WebServis.ZemiIOS("", "", Nar_Brzo_Kom, dsRez, txtSifReg.Text, txtSifGrad.Text) Then
                MessageBox.Show("NE DOBIV IOS")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Function
        End Try

        BrojRedovi = dsRez.Tables(0).Rows.Count
        stsIOS.Maximum = BrojRedovi
        stsIOS.Value = 0

        Try
            ' With neither region nor city every AnFinDok row is deleted; with either, only rows
            ' whose Sifra_Kup appears in Komint or KObjekti with the given codes.
            StrSql = "DELETE FROM AnFinDok "
            If txtSifReg.Text <> "" Or txtSifGrad.Text <> "" Then
                ' Starting each half with WHERE 1=1 lets each filter be appended with AND. For
                ' region 05 and an empty city, both halves of the UNION end with AND
                ' Sifra_Reg=@Sifra_Reg.
                StrSql &= "WHERE Sifra_Kup IN (SELECT Sifra_Kup FROM Komint WHERE 1=1"
                If txtSifReg.Text <> "" Then StrSql &= " AND Sifra_Reg=@Sifra_Reg"
                If txtSifGrad.Text <> "" Then StrSql &= " AND Sifra_Grad=@Sifra_Grad"
                StrSql &= " UNION SELECT Sifra_Kup FROM KObjekti WHERE 1=1"
                If txtSifReg.Text <> "" Then StrSql &= " AND Sifra_Reg=@Sifra_Reg"
                If txtSifGrad.Text <> "" Then StrSql &= " AND Sifra_Grad=@Sifra_Grad"
                StrSql &= ")"
            End If
            With cmd
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = StrSql
                .Parameters.Clear()
                ' Both parameters are added in every case, including the plain DELETE that
                ' references neither.
                .Parameters.Add(New SqlParameter("@Sifra_Reg", txtSifReg.Text))
                .Parameters.Add(New SqlParameter("@Sifra_Grad", txtSifGrad.Text))
                ' The delete runs on its own before any row is saved, with no transaction around
                ' it and the loop. An exception in the loop leaves only the rows before the
                ' failing one written back.
                .ExecuteNonQuery()
            End With
            With dsRez.Tables(0)
                For i = 0 To .Rows.Count - 1
                    BrojReden += 1
                    SifKup = .Rows(i).Item("Kup").ToString
                    SifOE = .Rows(i).Item("OE").ToString
                    SifDok = .Rows(i).Item("SifDok").ToString
                    BrojDok = .Rows(i).Item("BrDok").ToString
                    SifZa = .Rows(i).Item("SifZa").ToString
                    Dat = ObjVoDate(.Rows(i).Item("Dat"))
                    Rok = ObjVoInt(.Rows(i).Item("Rok"))
                    Dol = ObjVoDec(.Rows(i).Item("Dol"))
                    Pob = ObjVoDec(.Rows(i).Item("Pob"))
                    PDol = ObjVoDec(.Rows(i).Item("PDol"))
                    PPob = ObjVoDec(.Rows(i).Item("PPob"))
                    lblTekIOS.Text = SifKup & "/" & BrojDok
                    Application.DoEvents()
                    With cmd
                        ' The same command switches from text to stored procedure and its
                        ' parameters are cleared for each row, so nothing from the DELETE carries
                        ' over.
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_ZacuvajAnFinDok"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@Sifra_OE", SifOE))
                        .Parameters.Add(New SqlParameter("@Sifra_Dok", SifDok))
                        .Parameters.Add(New SqlParameter("@Broj_Dok", BrojDok))
                        ' @Broj_Dok takes the row's BrDok column, while @BrojDok reads a separate
                        ' BrojDok column of the same row.
                        .Parameters.Add(New SqlParameter("@BrojDok", dsRez.Tables(0).Rows(i).Item("BrojDok").ToString))
                        ' The ledger code and number are fixed at 1, and the row's Dat fills both
                        ' Datum_Nal and Datum_Dok. The currency amounts, rate and remaining fields
                        ' go as zero, "0", empty or DBNull.
                        .Parameters.Add(New SqlParameter("@Sifra_Nal", 1))
                        .Parameters.Add(New SqlParameter("@Broj_Nal", 1))
                        .Parameters.Add(New SqlParameter("@Datum_Nal", Dat))
                        .Parameters.Add(New SqlParameter("@Kto", dsRez.Tables(0).Rows(i).Item("Kto").ToString))
                        .Parameters.Add(New SqlParameter("@Sifra_Za", SifZa))
                        .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKup))
                        .Parameters.Add(New SqlParameter("@Dolzi", Dol))
                        .Parameters.Add(New SqlParameter("@Pobaruva", Pob))
                        .Parameters.Add(New SqlParameter("@Plateno_Dolzi", PDol))
                        .Parameters.Add(New SqlParameter("@Plateno_Pobar", PPob))
                        .Parameters.Add(New SqlParameter("@Dev_Dolzi", 0.0))
                        .Parameters.Add(New SqlParameter("@Dev_Pobaruva", 0.0))
                        .Parameters.Add(New SqlParameter("@Dev_Plat_Dolzi", 0.0))
                        .Parameters.Add(New SqlParameter("@Dev_Plat_Pobar", 0.0))
                        .Parameters.Add(New SqlParameter("@Kurs", 0.0))
                        .Parameters.Add(New SqlParameter("@KojaVal", DBNull.Value))
                        .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
                        .Parameters.Add(New SqlParameter("@Datum_Dok", Dat))
                        .Parameters.Add(New SqlParameter("@Rok", Rok))
                        .Parameters.Add(New SqlParameter("@Sifra_Oper", "0"))
                        .Parameters.Add(New SqlParameter("@Sifra_OpIz", "0"))
                        .Parameters.Add(New SqlParameter("@Danok1", "0"))
                        .Parameters.Add(New SqlParameter("@Danok2", "0"))
                        .Parameters.Add(New SqlParameter("@Opis", ""))
                        .Parameters.Add(New SqlParameter("@Broj_Kalk", DBNull.Value))
                        .Parameters.Add(New SqlParameter("@OdNadvor", DBNull.Value))
                        .Parameters.Add(New SqlParameter("@TipDevKalk", DBNull.Value))
                        .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
                        .Parameters.Add(New SqlParameter("@NovAnid", DBNull.Value))
                        .ExecuteNonQuery()
                    End With
                    ' Progress follows the same zero-based Value and one-based label as the stock
                    ' loop.
                    stsIOS.Value = i
                    lblStsIOS.Text = (i + 1).ToString & "/" & BrojRedovi.ToString
                Next i
            End With
            ZemiIOS = True
        Catch ex As Exception
            ZemiIOS = False
            MsgBox(ex.Message)
        End Try
    End Function

    Private Function ZemiNaplata() As Boolean
        Dim Nar_Brzo_Kom As String
        Dim dsRez As DataSet
        Dim i, BrojRedovi, Den As Integer
        Dim BrojDok As String
        Dim Dat As Date
        Dim Pobaruva As Decimal
        Dim BrojReden As Integer = 0
        Dim SifDok, SifKup, SifOE As String
        Dim br As BazaNaplata
        Dim Gr As Greski

        ZemiNaplata = False

        dsRez = New DataSet
        br = New BazaNaplata

        Nar_Brzo_Kom = TekParam.ZemiInt("nar_brz_komerc").ToString
        ' The text of txtBrDena, converted by TxtVoInt, is passed to the service as its second
        ' argument after nar_brz_komerc.
        Den = TxtVoInt(txtBrDena.Text)

        lblIOS.Text = resTek.GetStrRob("p-upl")
        Try
            Dim WebServis As WebRefSrv.wTrgSrv
            WebServis = New WebRefSrv.wTrgSrv
            If Not WebServis.ZemiNaplata(Nar_Brzo_Kom, Den, dsRez) Then
                MessageBox.Show("NE DOBIV NAPLATA")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Function
        End Try

        BrojRedovi = dsRez.Tables(0).Rows.Count
        stsIOS.Maximum = BrojRedovi
        stsIOS.Value = 0
        Try
            ' The result starts True and any failed save clears it, so it stays True only when
            ' every row saved. A failed save does not stop the loop, and zero rows gives True.
            ZemiNaplata = True
            With dsRez.Tables(0)
                For i = 0 To .Rows.Count - 1
                    BrojReden += 1
                    SifKup = .Rows(i).Item("Sifra_Kup").ToString
                    SifOE = .Rows(i).Item("Sifra_OE").ToString
                    SifDok = .Rows(i).Item("Sifra_Dok").ToString
                    BrojDok = .Rows(i).Item("Broj_Dok").ToString
                    Dat = ObjVoDate(.Rows(i).Item("Datum_Dok"))
                    Pobaruva = ObjVoDec(.Rows(i).Item("Pobaruva"))
                    lblTekIOS.Text = SifKup & "/" & BrojDok
                    Application.DoEvents()
                    ' One BazaNaplata object is reused for all rows, with Odnovo called before
                    ' each row's fields are assigned.
                    With br
                        .Odnovo()
                        .Sifra_OE = SifOE
                        .Sifra_Dok = SifDok
                        .Broj_Dok = BrojDok
                        .Sifra_Kup = SifKup
                        .Iznos = Pobaruva
                        .Datum_Dok = Dat
                        ' The message holder is cleared before each save, and its text is not read
                        ' afterwards here.
                        Gr.Poraka = ""
                        If Not .Zacuvaj(Gr) Then
                            ' A refused save is recorded with the row's OE, document, number and
                            ' customer, flag N and a fixed message, and the next row is still
                            ' processed.
                            DodajProblemi(SifOE, SifDok, BrojDok, SifKup, "N", "Uplata ne e vnesena")
                            ZemiNaplata = False
                        End If
                    End With
                    stsIOS.Value = i
                    lblStsIOS.Text = (i + 1).ToString & "/" & BrojRedovi.ToString
                Next i
            End With
        Catch ex As Exception
            ZemiNaplata = False
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' dsRezul is replaced through ByRef with a one-table DataSet listing each document deleted
    ''' (ImaDodatna B) and each document saved (ImaDodatna empty), both with Status U.
    ''' </summary>
    Private Function ZemiFinDok(ByRef dsRezul As DataSet, ByVal bSifOE As String, ByVal bSifDok As String) As Boolean
        Dim dsRez As DataSet
        Dim dsRez1 As DataSet
        Dim i, BrojRedovi As Integer
        Dim cmd As SqlCommand
        Dim br As BazaNalozi
        Dim Dan1, Dan2, Dolzi, Pobaruva, DevDolzi, DevPobaruva, DevPD, DevPP As Decimal
        Dim Datum_Nal, Datum_Dok As Date
        Dim Greska As Greski
        Dim SifOE, BrojDok, SifDok, SifKup, SifNal, ImaDod As String
        Dim Rok As Integer
        Dim Gr As Greski
        Dim GrPodigni As Greski
        Dim BrojReden As Integer = 0
        Dim ZapNal As Boolean
        Dim BrNal As Integer
        Dim FinDok As BazaFinDok
        ZemiFinDok = False
        dsRez1 = New DataSet
        dsRez = New DataSet
        cmd = New SqlCommand
        br = New BazaNalozi

        lblIOS.Text = resTek.GetStrRob("p-findok")

        ' InicDataSet runs before the service call, so even a failed call leaves the caller with
        ' an empty result table instead of its old DataSet.
        InicDataSet(dsRezul)

        Try
            Dim WebServis As WebRefSrv.wTrgSrv
            WebServis = New WebRefSrv.wTrgSrv
            ' The service fills two DataSets: dsRez1 holds rows that are saved and dsRez holds
            ' rows that are deleted. The deletions are processed first.
            If Not WebServis.ZemiFinDok(bSifOE, bSifDok, TekParam.ImeOvojObj, dsRez1, dsRez) Then
                MessageBox.Show("NE DOBIV FinDok")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Function
        End Try

        ' Only the connection is set here, and the command type and text are set per row in the
        ' delete loop.
        With cmd
            .Connection = cn
        End With

        With dsRez.Tables(0)
            BrojRedovi = .Rows.Count
            stsIOS.Maximum = BrojRedovi
            stsIOS.Value = 0
            For i = 0 To .Rows.Count - 1
                ' Each deletion has its own Try with an empty Catch. A failed delete is passed
                ' over, adds no row to dsRezul and does not affect the result.
                Try
                    BrojReden += 1
                    SifOE = .Rows(i).Item("OE").ToString
                    SifDok = .Rows(i).Item("Dok").ToString
                    BrojDok = .Rows(i).Item("BrDok").ToString
                    lblTekIOS.Text = SifKup & "/" & BrojDok
                    Application.DoEvents()
                    With cmd
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_BrisiAnFinDok"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@Sifra_OE", SifOE))
                        .Parameters.Add(New SqlParameter("@Sifra_Dok", SifDok))
                        .Parameters.Add(New SqlParameter("@Broj_Dok", BrojDok))
                        .ExecuteNonQuery()
                        ' The deletion is listed only after ExecuteNonQuery returns.
                        dsNovRed(dsRezul, SifOE, SifDok, BrojDok, TekParam.ImeOvojObj, "B", "U", "")
                    End With
                Catch ex As Exception

                End Try
                stsIOS.Value = i
                lblStsIOS.Text = (i + 1).ToString & "/" & BrojRedovi.ToString
            Next i
        End With
        ' The result is set True after the delete loop, so deletions never make it False and only
        ' the save loop below can clear it.
        ZemiFinDok = True
        With dsRez1.Tables(0)
            BrojRedovi = .Rows.Count
            stsIOS.Maximum = BrojRedovi
            stsIOS.Value = 0
            For i = 0 To .Rows.Count - 1
                Try
                    BrojReden += 1
                    SifKup = .Rows(i).Item("Kup").ToString
                    SifOE = .Rows(i).Item("OE").ToString
                    SifDok = .Rows(i).Item("Dok").ToString
                    BrojDok = .Rows(i).Item("BrDok").ToString
                    ImaDod = .Rows(i).Item("SZa").ToString
                    SifNal = .Rows(i).Item("SifNal").ToString
                    ' Convert.ToInt32 throws on an empty or non-numeric BrNal. The row's Catch
                    ' then logs "Ne e vnesen dok." with this row's OE, Dok and BrDok, which are
                    ' already assigned.
                    BrNal = Convert.ToInt32(.Rows(i).Item("BrNal").ToString)
                    Datum_Nal = ObjVoDate(.Rows(i).Item("DatNal"))
                    Datum_Dok = ObjVoDate(.Rows(i).Item("Dat"))
                    Rok = ObjVoInt(.Rows(i).Item("Rok"))
                    Dolzi = ObjVoDec(.Rows(i).Item("Dol"))
                    Pobaruva = ObjVoDec(.Rows(i).Item("Pob"))
                    DevDolzi = ObjVoDec(.Rows(i).Item("DevDol"))
                    DevPobaruva = ObjVoDec(.Rows(i).Item("DevPob"))
                    DevPD = ObjVoDec(.Rows(i).Item("PlDol"))
                    DevPP = ObjVoDec(.Rows(i).Item("PlPob"))
                    Dan1 = ObjVoDec(.Rows(i).Item("Danok1"))
                    Dan2 = ObjVoDec(.Rows(i).Item("Danok2"))
                    lblTekIOS.Text = SifKup & "/" & BrojDok
                    Application.DoEvents()
                    ' ZapNal records whether the Sifra_Nal and Broj_Nal record exists or could be
                    ' created, and the document is saved only when it is True.
                    ZapNal = True
                    With br
                        .Odnovo()
                        ' Podigni with PodigniOpcii.Postoecki is tried first. Only when it returns
                        ' False is the same object filled with SifNal, BrNal and Datum_Nal and
                        ' saved.
                        If Not .Podigni(SifNal, BrNal, PodigniOpcii.Postoecki, GrPodigni) Then
                            .Sifra_Nal = SifNal
                            .Broj_Nal = BrNal
                            .Datum_Nal = Datum_Nal
                            If Not .Zacuvaj(Greska) Then ZapNal = False
                        End If
                    End With
                    ' A fresh BazaFinDok is created for each row, unlike the reused br, so field
                    ' values set for one document are not on the next.
                    FinDok = New BazaFinDok()
                    If ZapNal Then
                        With FinDok
                            .ProveriGLK = False
                            .Sifra_OE = SifOE
                            .Sifra_Dok = SifDok
                            .Broj_dok = BrojDok
                            .ProveriGLK = False
                            .ProveriZatv = False
                            .Brojdok = dsRez1.Tables(0).Rows(i).Item("BrojDok").ToString
                            .Sifra_Nal = SifNal
                            .Broj_Nal_BezProv = BrNal
                            .Datum_Nal = Datum_Nal
                            .Kto = dsRez1.Tables(0).Rows(i).Item("Kto").ToString
                            .Sifra_Kup = SifKup
                            ' When bTDDev is D the amounts are entered as currency. With Dol 615,
                            ' Pob 0, DevDol 10 and DevPob 0, Kurs is Round(615/10, 6) = 61.5,
                            ' Iznos is 10 and DenIznosOdDev is 615. A zero currency sum leaves
                            ' Kurs unset instead of dividing by zero.
                            If .bTDDev = "D" Then
                                If DevDolzi + DevPobaruva <> 0 Then
                                    .Kurs = System.Math.Round((Dolzi + Pobaruva) / (DevDolzi + DevPobaruva), 6)
                                End If
                                .Iznos = DevDolzi + DevPobaruva
                                .DenIznosOdDev = Dolzi + Pobaruva
                            Else
                                ' Otherwise Iznos is the plain sum Dol + Pob, and neither Kurs nor
                                ' DenIznosOdDev is assigned.
                                .Iznos = Dolzi + Pobaruva
                            End If
                            ' PlatDolzi and PlatPobar come from the PlDol and PlPob columns, and
                            ' the Dev_Plat fields from DevPlDol and DevPlPob.
                            .PlatDolzi = DevPD
                            .PlatPobar = DevPP
                            .Dev_Plat_Dol = ObjVoDec(dsRez1.Tables(0).Rows(i).Item("DevPlDol"))
                            .Dev_Plat_Pob = ObjVoDec(dsRez1.Tables(0).Rows(i).Item("DevPlPob"))
                            .KojaVal = Konv.ObjVoStr(dsRez1.Tables(0).Rows(i).Item("Val"))
                            .Sifra_pat = Konv.ObjVoStr(dsRez1.Tables(0).Rows(i).Item("Pat"))
                            .Datum_Dok = Datum_Dok
                            .Rok = Rok
                            .Opis = Konv.ObjVoStr(dsRez1.Tables(0).Rows(i).Item("Opis"))
                            .Sifra_Nivo = Konv.ObjVoStr(dsRez1.Tables(0).Rows(i).Item("Nivo"))
                            .Danok1 = Dan1
                            .Danok2 = Dan2
                            Gr.Poraka = ""
                            ' A saved document is listed in dsRezul with ImaDodatna empty. A
                            ' refused one is logged and clears the result, but the loop continues.
                            If .Zacuvaj(Gr) Then
                                dsNovRed(dsRezul, SifOE, SifDok, BrojDok, TekParam.ImeOvojObj, "", "U", "")
                            Else
                                DodajProblemi(SifOE, SifDok, BrojDok, "", "N", "Ne e vnesen fin.dok.")
                                ZemiFinDok = False
                            End If
                        End With
                    Else
                        ' The message names the missing record, for example "Ne e vnesen nalog
                        ' 10/25" for SifNal 10 and BrNal 25.
                        DodajProblemi(SifOE, SifDok, BrojDok, "", "N", "Ne e vnesen nalog " & SifNal & "/" & CStr(BrNal))
                        ZemiFinDok = False
                    End If
                Catch ex As Exception
                    ' Any exception in the row is logged here and the result cleared, and the loop
                    ' moves on to the next row.
                    DodajProblemi(SifOE, SifDok, BrojDok, "", "N", "Ne e vnesen dok.")
                    ZemiFinDok = False
                End Try
                ' Progress uses the zero-based index for the bar and a one-based count for the
                ' label.
                stsIOS.Value = i
                lblStsIOS.Text = (i + 1).ToString & "/" & BrojRedovi.ToString
            Next i
        End With
    End Function

    ''' <summary>
    ''' Because dsRez is ByRef, the caller's variable is pointed at the new DataSet and its previous
    ''' contents are dropped. dsNovRed relies on this single table being Tables(0) with these seven
    ''' columns.
    ''' </summary>
    Private Sub InicDataSet(ByRef dsRez As DataSet)
        dsRez = New DataSet
        With dsRez.Tables.Add("Dok")
            ' System.Type.GetType("System.String") resolves to the String type, so every column
            ' holds strings.
            Dim pCol As DataColumn = New DataColumn("Sifra_OE", System.Type.GetType("System.String"))
            .Columns.Add(pCol)
            pCol = New DataColumn("Sifra_Dok", System.Type.GetType("System.String"))
            .Columns.Add(pCol)
            pCol = New DataColumn("Broj_Dok", System.Type.GetType("System.String"))
            .Columns.Add(pCol)
            pCol = New DataColumn("Sifra_Prim", System.Type.GetType("System.String"))
            .Columns.Add(pCol)
            pCol = New DataColumn("ImaDodatna", System.Type.GetType("System.String"))
            .Columns.Add(pCol)
            pCol = New DataColumn("Status", System.Type.GetType("System.String"))
            .Columns.Add(pCol)
            pCol = New DataColumn("Opis", System.Type.GetType("System.String"))
            .Columns.Add(pCol)
        End With
    End Sub

    ''' <summary>
    ''' dsRez is passed ByVal but is a reference, so the new row lands in the caller's DataSet,
    ''' which must have InicDataSet's column names in Tables(0).
    ''' </summary>
    Private Sub dsNovRed(ByVal dsRez As DataSet, ByVal SifOE As String, ByVal SifDok As String, ByVal BrDok As String, ByVal SifPrima As String, ByVal ImaDod As String, ByVal Status As String, ByVal Opis As String)
        Dim dtR As DataRow
        dtR = dsRez.Tables(0).NewRow
        ' The row is added before its values are set. Columns allow nulls by default, so the empty
        ' row is accepted and its items are then filled in place.
        dsRez.Tables(0).Rows.Add(dtR)
        dtR.Item("Sifra_OE") = SifOE
        dtR.Item("Sifra_Dok") = SifDok
        dtR.Item("Broj_Dok") = BrDok
        dtR.Item("Sifra_Prim") = SifPrima
        dtR.Item("ImaDodatna") = ImaDod
        dtR.Item("Status") = Status
        dtR.Item("Opis") = Opis
    End Sub

End Class
