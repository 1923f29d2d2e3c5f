' Builds and saves stock documents for each selected org.ed. and each day of a date range, from
' rows that a stored procedure returns. IzvrsiObrabotka copies the document types from the form
' when in mode "P". It then lets Proverki check the input and collect the org.ed. codes, and calls
' RasknDokumenti once per org.ed. and day. RasknDokumenti groups the procedure rows into DokRaskn
' headers and ZaStavr items, and turns each header into a BazaDokr through SmestiVoBazaDokr and
' SmestiVoStavr1Dok. It saves all of them, together with a follow-up procedure call, in one
' transaction. The mode kept in bKojPromet picks the procedure, its optional parameters and
' whether the document type fields appear on the form.
Imports System.Data.SqlClient

Partial Public Class ObrRaskNormOdPromet
    Inherits ObrOpst

    Private iGreska As Integer

    ''' <summary>
    ''' The four document type codes are read from parameters when the form is created. In mode "P",
    ''' IzvrsiObrabotka overwrites them with the form fields before each run.
    ''' </summary>
    Private TipDokPoz As String = TekParam.ZemiStr("TipDokRasknKafPoz")
    Private TipDokNeg As String = TekParam.ZemiStr("TipDokRasknKafNeg")
    Private TipDokPozVlez As String = TekParam.ZemiStr("TipDokRasknKafPozVlez")
    Private TipDokNegVlez As String = TekParam.ZemiStr("TipDokRasknKafNegVlez")
    ''' <summary>
    ''' Proverki fills these with the first account of the positive and negative exit types. Entry
    ''' documents get no account.
    ''' </summary>
    Private KontoPoz As String
    Private KontoNeg As String
    ''' <summary>
    ''' The constructor sets this. "P" adds the four document type fields and calls
    ''' sp_SpremiZaRasknKafPromet, any other value calls sp_SpremiZaRasknKaf, and only "K" passes
    ''' the optional count, payment and composition parameters.
    ''' </summary>
    Private bKojPromet As String = "K" 'definirani promet na ulez/izlez
    ''' <summary>
    ''' Header of one document to create. RasknDokumenti keeps one per distinct pair of Sifra_OE and
    ''' Sifra_Dok within a single day.
    ''' </summary>
    Private Structure DokRaskn
        Public Sifra_OE As String
        Public Sifra_Dok As String
        Public Broj_Dok As String
        Public Konto As String
        Public Datum_Dok As Date
        Public DanDokCena As String
        Public DanMagCena As String
    End Structure
    ''' <summary>
    ''' One item row from the procedure. Sifra_OE and Sifra_Dok tie it to its DokRaskn header, and
    ''' STRBr counts across all documents of the day until SmestiVoStavr1Dok renumbers it per
    ''' document.
    ''' </summary>
    Private Structure ZaStavr
        Dim STRBr As Integer
        Dim STVlIzl As String
        Dim STSifra_Art As String
        Dim STKolic As Decimal
        Dim STDokCena As Decimal
        Dim STMagCena As Decimal
        Dim STNabCena As Decimal
        Dim STPOsn As Decimal
        Dim STPTar As String
        Dim STUces As Decimal
        Dim STDanDokCena As String
        Dim STDanMagCena As String
        Dim STCenaIznos As String
        Dim STKod_Danok As String
        Dim STTros As String
        Dim STImeMat As String
        Dim STEdMera As String
        Dim STPOsnPren As Decimal
        Dim STDobav As String
        Dim STKontrSer As String 'Serisko-kontralna iden
        Dim STKaloProc As Decimal
        Dim Sifra_OE As String
        Dim Sifra_Dok As String
    End Structure

    ''' <summary>
    ''' Stores the mode that decides the document type fields and the stored procedure used.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String, ByVal KojPromet As String)
        MyBase.New("", AktMoznost)

        bKojPromet = KojPromet
        InitializeComponent()
    End Sub


    Protected Overloads Overrides Function ImeObrabotka() As String
        Return ("RASKNI@UVAWE PO NORMATIV OD PROMET VO OBJEKTI")
    End Function
    Protected Overloads Overrides Function ImaDodOpc() As Boolean
        Return (False)
    End Function
    Protected Overloads Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        ' TocnaVisina supplies the form height of 500.
        OpstiPodatociForma("meni-azurdok", TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGrOrgEd, txtGrOrgEd, lblImeGrOrgEd, 10)
        DodPoleMe("datum", 8, lblDatOd, txtDatOd)
        DodPoleMeDesnoTxt(1, 8, lblDatOd, txtDatDo)

        ' The document type fields are laid out only in mode "P", the only mode in which
        ' IzvrsiObrabotka reads them back.
        If bKojPromet = "P" Then
            DodPoleOpisMe("m-tdpozizl", 3, lblTDIzlPoz, txtTDIzlPoz, lblTDImeIzlPoz, 10)
            DodPoleDesnoOpisMe("m-tdnegizl", 3, lblTDIzlNeg, txtTDIzlNeg, lblTDImeIzlNeg, 10)
            DodPoleOpisMe("m-tdpozvl", 3, lblTDVlPoz, txtTDVlPoz, lblTDImeVlPoz, 10)
            DodPoleDesnoOpisMe("m-tdnegvl", 3, lblTDVlNeg, txtTDVlNeg, lblTDImeVlNeg, 10)
        End If
        DodLabelaMe("prazen", lblPrazen)
        NovContainer(pnlDesen)
        DefContainer()

    End Sub
    Protected Overloads Overrides Sub DrugoLoad()

        With TekstPoraki
            .Top = .Top + 70
            .Height = .Height - 20
        End With

        With lblDatOd
            .Text = .Text & " " &
                resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")
        End With

        ' Both dates default to yesterday, so a plain run covers a single day.
        txtDatOd.Value = Date.Today.AddDays(-1)
        txtDatDo.Value = Date.Today.AddDays(-1)
        ' These are filled in every mode, though the fields are only laid out in mode "P".
        txtTDIzlPoz.Text = TipDokPoz
        txtTDIzlNeg.Text = TipDokNeg
        txtTDVlPoz.Text = TipDokPozVlez
        txtTDVlNeg.Text = TipDokNegVlez

        Me.ActiveControl = txtOrgEd

        Me.Width = Me.Width + 80

    End Sub
    Protected Overloads Overrides Function TocnaVisina() As Integer
        Return (500)
    End Function
    Protected Overloads Overrides Sub NaknPoPotv()

        Me.ActiveControl = txtOrgEd

    End Sub
    ''' <summary>
    ''' Checks the dates and document types and returns through BOrgEd the org.ed. codes to process.
    ''' Any failure leaves a message and returns False.
    ''' </summary>
    Private Function Proverki(ByRef BOrgEd() As String) As Boolean

        'sifra org.ed: prazno ili vrakja eden org.ed. ili vrakja redica org.ed (za grupa org.ed)
        'grupa org.ed: prazno ili maksimum eden vo string

        Dim TekGreska As Greski
        Dim iGodD, iMesD As Integer
        Dim iGodO, iMesO As Integer
        iGodD = txtDatOd.Value.Year
        iGodO = txtDatDo.Value.Year
        iMesD = txtDatOd.Value.Month
        iMesO = txtDatDo.Value.Month
        ' A range must stay within one month of one year unless parameter dozv_neogr_raskn is "D";
        ' for example, the 30th to the 2nd of the next month is rejected.
        If Not ((iGodD = iGodO) AndAlso (iMesD = iMesO)) Then
            If TekParam.ZemiStr("dozv_neogr_raskn").Trim <> "D" Then
                Msg.Por("IstMesec")
                Return False
            End If
        End If

        Dim BazaTekTip As New BazaTipDok


        ' Only the two exit types are looked up here, and their first account is kept for exit
        ' documents. The entry types are not checked.
        If BazaTekTip.Podigni(TipDokPoz, PodigniOpcii.Postoecki, TekGreska) Then
            KontoPoz = BazaTipDok.PrvoKonto(TipDokPoz)
        Else
            TekstPoraki.Text = "Ne postoi tip dok. " & TipDokPoz
            Return (False)
        End If

        If BazaTekTip.Podigni(TipDokNeg, PodigniOpcii.Postoecki, TekGreska) Then
            KontoNeg = BazaTipDok.PrvoKonto(TipDokNeg)
        Else
            TekstPoraki.Text = "Ne postoi tip dok. " & TipDokNeg
            Return (False)
        End If

        ' If the group is found and its GotovPro is "D", its org.ed. list becomes the result. If
        ' it is not found, BOrgEd is left as it came in.
        If txtGrOrgEd.Text <> "" Then 'grupa org ed
            Dim BazaTekGrOrgEd As New BazaGrOrg
            Dim TekSifraGrOrgEd As TugaSifra

            TekSifraGrOrgEd = txtGrOrgEd
            If BazaTekGrOrgEd.Podigni(TekSifraGrOrgEd.Text, PodigniOpcii.Postoecki, TekGreska) Then
                If BazaTekGrOrgEd.GotovPro <> "D" Then
                    TekstPoraki.Text = "Za grupa org.ed. " & txtGrOrgEd.Text &
                                      " ne e predvideno raskn.po normativ"
                    Return (False)
                End If
                ReDim BOrgEd(UBound(BazaTekGrOrgEd.OrgEdinici))
                BOrgEd = BazaTekGrOrgEd.OrgEdinici
            End If
        End If

        ' A single org.ed. is accepted only if it belongs to some group with GotovPro "D". It then
        ' replaces any list taken from the group above.
        If txtOrgEd.Text <> "" Then 'organizaciona edinica
            Dim SifGrOrgEd As String = ""
            Dim cmd As New SqlClient.SqlCommand
            Dim reader As SqlClient.SqlDataReader
            Try
                With cmd
                    .Connection = cn
                    .CommandType = CommandType.Text
                    .CommandText = "SELECT G.Sif_GrOrg FROM GrOrg G " &
                        "Inner Join SGrOrg S On G.Sif_GrOrg=S.Sif_GrOrg And S.Sifra_OE=@Sifra_OE" &
                        " WHERE G.GotovPro='D'"
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", txtOrgEd.Text))
                    reader = .ExecuteReader
                End With
                If reader.Read Then
                    SifGrOrgEd = Konv.ObjVoStr(reader("Sif_GrOrg"))
                End If
                reader.Close()
                If SifGrOrgEd = "" Then
                    TekstPoraki.Text = "Za org.ed. " & txtOrgEd.Text &
                                      " ne e predvideno raskn.po normativ"
                    Return (False)
                End If
                ReDim BOrgEd(0)
                BOrgEd(0) = txtOrgEd.Text
            Catch ex As Exception
                ' Closing the reader is guarded because the failure may have come before it was
                ' opened; any error from the close is ignored.
                Try
                    reader.Close()
                Catch
                End Try
                TekstPoraki.Text = ex.Message
                Return (False)
            End Try
        End If

        ' With neither field filled, every distinct org.ed. of every group with GotovPro "D" is
        ' processed.
        If txtOrgEd.Text = "" AndAlso txtGrOrgEd.Text = "" Then
            Dim cmd As New SqlClient.SqlCommand
            Dim reader As SqlClient.SqlDataReader
            Try
                With cmd
                    .Connection = cn
                    .CommandType = CommandType.Text
                    .CommandText = "SELECT DISTINCT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg IN " &
                        "(SELECT Sif_GrOrg FROM GrOrg WHERE GotovPro='D')"
                    reader = .ExecuteReader
                End With
                ' The array starts with 51 slots and grows by 20 when full. After reading, it is
                ' trimmed to the rows read, and no rows at all is reported as an error.
                Dim iBr As Integer = -1
                Dim iMax As Integer = 50
                ReDim BOrgEd(iMax)
                While reader.Read
                    iBr += 1
                    If iBr > iMax Then
                        iMax += 20
                        ReDim Preserve BOrgEd(iMax)
                    End If
                    BOrgEd(iBr) = Konv.ObjVoStr(reader("Sifra_OE"))
                End While
                reader.Close()
                If iBr < 0 Then
                    TekstPoraki.Text = "Ne se definirani org.ed. za koi se raskn.po normativ"
                    Return (False)
                End If
                ReDim Preserve BOrgEd(iBr)
            Catch ex As Exception
                Try
                    reader.Close()
                Catch
                End Try
                TekstPoraki.Text = ex.Message
                Return (False)
            End Try

        End If

        Return (True)

    End Function
    ''' <summary>
    ''' Calls RasknDokumenti once per org.ed. and per day, both end dates included; for example, 3
    ''' org.ed. over the 1st to the 5th gives 15 calls. Each call is saved or rolled back on its
    ''' own, and its Boolean result is not used.
    ''' </summary>
    Protected Overloads Overrides Sub IzvrsiObrabotka()

        TekstPoraki.Text = ""
        Application.DoEvents()

        If bKojPromet = "P" Then
            TipDokPoz = txtTDIzlPoz.Text
            TipDokNeg = txtTDIzlNeg.Text
            TipDokPozVlez = txtTDVlPoz.Text
            TipDokNegVlez = txtTDVlNeg.Text
        End If

        Dim BOrgEd() As String
        If Not Proverki(BOrgEd) Then Exit Sub
        ' BOrgEd stays Nothing when only a group was given and it was not found, and then nothing
        ' runs.
        If Not BOrgEd Is Nothing Then

            Dim iBrI As Integer
            For iBrI = 0 To UBound(BOrgEd)

                Dim dtDatum As Date = txtDatOd.Value
                While dtDatum <= txtDatDo.Value
                    RasknDokumenti(BOrgEd(iBrI), dtDatum)
                    dtDatum = dtDatum.AddDays(1)
                End While
            Next
        End If

    End Sub

    ''' <summary>
    ''' Creates and saves all documents of one org.ed. for one day. It reads the procedure rows,
    ''' groups them into headers and items and builds BazaDokr objects, then saves them and calls
    ''' sp_IzmeniKSPrometRKolic in one transaction. Returns False if reading fails or a document
    ''' cannot be saved.
    ''' </summary>
    Private Function RasknDokumenti(ByVal SifOrgEd As String,
                ByVal Datum As Date) As Boolean

        Dim Uspeh As Boolean = True
        Dim cmdProc As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim readProc As SqlClient.SqlDataReader
        Dim ZacGreska As Greski
        Dim tran As SqlClient.SqlTransaction
        Dim iBrPoz As Integer
        Dim dMagCena As Decimal
        Dim sOrgEd, sTipDok, sKonto, sSto, sDanDokCena As String
        Dim bFound As Boolean
        Dim SpremDok() As DokRaskn
        Dim SpremStavki() As ZaStavr
        Dim Dokumenti() As BazaDokr
        Dim iBrDok As Integer = -1
        Dim iMaxDok As Integer = 50
        Dim iBrOZaSt As Integer = -1
        Dim iMaxOZaSt As Integer = 300
        Dim BrVrtenja As Integer
        Dim sKoiNacPlak As String
        ' The count, payment type and composition settings are passed only in mode "K" and only
        ' when set.
        BrVrtenja = TekParam.ZemiInt("RK_Raskn_BrVrt")
        sKoiNacPlak = TekParam.ZemiStr("RK_Raskn_KoiNacPlak").Trim
        Dim dKol As Decimal
        Dim sSamoOdGSostav As String
        Dim dPOsn As Decimal
        sSamoOdGSostav = TekParam.ZemiStr("RK_Raskn_SamoOdGSostav").Trim
        Dim RasknNorPoNNabCena As String
        RasknNorPoNNabCena = TekParam.ZemiStr("RasknNorPoNNab")
        ReDim SpremDok(iMaxDok)
        ReDim SpremStavki(iMaxOZaSt)
        Dim ClArtScNemaR As String
        Try
            With cmdProc

                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                If bKojPromet = "P" Then
                    .CommandText = "sp_SpremiZaRasknKafPromet"
                Else
                    .CommandText = "sp_SpremiZaRasknKaf"
                End If

                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@DokrID", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OEPr", SifOrgEd))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", Datum))
                If bKojPromet = "K" AndAlso BrVrtenja > 0 Then
                    .Parameters.Add(New SqlClient.SqlParameter("@BrVrtenja", BrVrtenja))
                End If
                If bKojPromet = "K" AndAlso sKoiNacPlak <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiNacPlak", sKoiNacPlak))
                End If
                If bKojPromet = "K" AndAlso sSamoOdGSostav <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@SamoOdGSostav", sSamoOdGSostav))
                End If
                If RasknNorPoNNabCena = "D" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@RasknNorPoNNab", "D"))
                End If

                ' Output parameter through which the procedure returns the articles it could not
                ' handle, up to 2000 characters.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ArtNemaRaskn",
                            SqlDbType.VarChar, 2000))
                .Parameters("@Sifra_ArtNemaRaskn").Direction = ParameterDirection.Output
                .Parameters("@Sifra_ArtNemaRaskn").Value = ""

                readProc = .ExecuteReader
            End With

            While readProc.Read

                sSto = Convert.ToString(readProc("Sto"))
                dKol = Convert.ToDecimal(readProc("Kolic"))
                sOrgEd = Convert.ToString(readProc("Sifra_OE"))
                ' Rows with Sto "V" become entry documents with no account, and other rows become
                ' exit documents with the account from Proverki. The sign of Kolic picks the
                ' positive or negative type, and zero counts as negative.
                If sSto = "V" Then
                    sKonto = ""
                    If dKol > 0 Then
                        sTipDok = TipDokPozVlez
                    Else
                        sTipDok = TipDokNegVlez
                    End If
                Else
                    If dKol > 0 Then
                        sTipDok = TipDokPoz
                        sKonto = KontoPoz
                    Else
                        sTipDok = TipDokNeg
                        sKonto = KontoNeg
                    End If
                End If
                bFound = False
                ' Linear scan over every slot up to iMaxDok, so only one header is kept per pair
                ' of org.ed. and type.
                For iBrPoz = 0 To iMaxDok
                    If SpremDok(iBrPoz).Sifra_OE = sOrgEd AndAlso
                            SpremDok(iBrPoz).Sifra_Dok = sTipDok Then
                        bFound = True
                        Exit For
                    End If
                Next

                ' A null DanDokCena counts as "N". The same flag fills both price flags of the
                ' header and of the item.
                If readProc("DanDokCena") Is DBNull.Value Then
                    sDanDokCena = "N"
                Else
                    sDanDokCena = Convert.ToString(readProc("DanDokCena"))
                End If
                dMagCena = Konv.ObjVoDec(readProc("DokCena"))

                ' A header takes the price flag of the first row of its pair; later rows of the
                ' same pair do not change it.
                If Not bFound Then

                    iBrDok += 1
                    If iBrDok > iMaxDok Then
                        iMaxDok += 10
                        ReDim Preserve SpremDok(iMaxDok)
                    End If
                    SpremDok(iBrDok).Sifra_OE = sOrgEd
                    SpremDok(iBrDok).Sifra_Dok = sTipDok
                    SpremDok(iBrDok).Konto = sKonto
                    SpremDok(iBrDok).Datum_Dok = Datum
                    SpremDok(iBrDok).DanDokCena = sDanDokCena
                    SpremDok(iBrDok).DanMagCena = sDanDokCena
                End If

                ' Items grow from 301 slots by 100 at a time, and headers grow from 51 slots by
                ' 10.
                iBrOZaSt += 1
                If iBrOZaSt > iMaxOZaSt Then
                    iMaxOZaSt += 100
                    ReDim Preserve SpremStavki(iMaxOZaSt)
                End If

                dPOsn = Convert.ToDecimal(readProc("POsn"))
                SpremStavki(iBrOZaSt).STRBr = iBrOZaSt + 1
                SpremStavki(iBrOZaSt).Sifra_OE = sOrgEd
                SpremStavki(iBrOZaSt).Sifra_Dok = sTipDok
                SpremStavki(iBrOZaSt).STSifra_Art =
                        Convert.ToString(readProc("Sifra_art"))
                ' The quantity is stored unsigned because its sign has already chosen the positive
                ' or negative document type.
                SpremStavki(iBrOZaSt).STKolic = Math.Abs(dKol)
                SpremStavki(iBrOZaSt).STDanDokCena = sDanDokCena
                SpremStavki(iBrOZaSt).STDanMagCena = sDanDokCena
                SpremStavki(iBrOZaSt).STDokCena = dMagCena
                SpremStavki(iBrOZaSt).STMagCena = dMagCena
                ' With flag "N" the price is used as is. Otherwise the tax percent is taken out:
                ' price 118 with POsn 18 gives 118 / 1.18 = 100.0000, rounded to 4 decimals.
                If SpremStavki(iBrOZaSt).STDanMagCena = "N" Then
                    SpremStavki(iBrOZaSt).STNabCena = dMagCena
                Else
                    SpremStavki(iBrOZaSt).STNabCena =
                        Decimal.Round(dMagCena / (1 + (dPOsn / 100)), 4)
                End If
                If sSto = "V" Then
                    SpremStavki(iBrOZaSt).STVlIzl = "V"
                Else
                    SpremStavki(iBrOZaSt).STVlIzl = "I"
                End If

                SpremStavki(iBrOZaSt).STPTar =
                        Convert.ToString(readProc("Sifra_tar"))
                SpremStavki(iBrOZaSt).STPOsn = dPOsn
                SpremStavki(iBrOZaSt).STPOsnPren = dPOsn
                SpremStavki(iBrOZaSt).STDobav = ""
                SpremStavki(iBrOZaSt).STCenaIznos = "N"
                SpremStavki(iBrOZaSt).STKod_Danok = "D"
                SpremStavki(iBrOZaSt).STKontrSer = ""
                SpremStavki(iBrOZaSt).STTros = ""
                SpremStavki(iBrOZaSt).STImeMat = ""
                SpremStavki(iBrOZaSt).STEdMera = ""
                SpremStavki(iBrOZaSt).STUces = 0

            End While
            ' The reader is closed before the output parameter is read, because SqlClient fills
            ' output parameters only after the reader is closed.
            readProc.Close()
            ClArtScNemaR = Konv.ObjVoStr(cmdProc.Parameters("@Sifra_ArtNemaRaskn").Value)
            ' Unhandled articles are reported per org.ed. but do not stop the run; the same list
            ' goes to sp_IzmeniKSPrometRKolic below.
            If ClArtScNemaR <> "" Then
                TekstPoraki.Text &= "Za artiklite " & ClArtScNemaR &
                        " vo org.ed. " & SifOrgEd & " ne e def. kako se rasknizuva" & vbNewLine
                Application.DoEvents()
            End If

            ' Arrays are trimmed to the filled count. With no rows, iBrDok is -1, the arrays
            ' become empty and no documents are built.
            ReDim Preserve SpremDok(iBrDok)
            ReDim Dokumenti(iBrDok)
            ReDim Preserve SpremStavki(iBrOZaSt)
            Dim Stavr1Dok() As Stavr
            ' Each header gets a new BazaDokr, its own items, and totals computed from the
            ' header's price flags.
            For iBrPoz = 0 To iBrDok
                SmestiVoBazaDokr(Dokumenti(iBrPoz), SpremDok(iBrPoz))
                SmestiVoStavr1Dok(Stavr1Dok, SpremStavki, SpremDok(iBrPoz))
                Dokumenti(iBrPoz).Stavki = Stavr1Dok
                Dokumenti(iBrPoz).NajdiSmestiZbirovi(SpremDok(iBrPoz).DanDokCena,
                        SpremDok(iBrPoz).DanMagCena, "")
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Try
                readProc.Close()
            Catch
            End Try
            Return (False)
        End Try

        Dim cmdIzmeni As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Try

            ' All documents of this org.ed. and day, and the follow-up procedure, commit or roll
            ' back together. The first failed save stops the loop and rolls everything back.
            tran = cn.BeginTransaction

            For iBrPoz = 0 To iBrDok

                Uspeh = Dokumenti(iBrPoz).Zacuvaj(ZacGreska, tran)
                If Not Uspeh Then
                    TekstPoraki.Text &= "Ne mo`e da se zapi{e dok. " &
                           UnvFormat.OeDokBroj(Dokumenti(iBrPoz).Sifra_oe,
                                Dokumenti(iBrPoz).Sifra_dok, Dokumenti(iBrPoz).Broj_dok) & vbNewLine
                    Application.DoEvents()
                    Exit For
                End If
                TekstPoraki.Text &= "Vnesen dok. " &
                       UnvFormat.OeDokBroj(Dokumenti(iBrPoz).Sifra_oe,
                            Dokumenti(iBrPoz).Sifra_dok, Dokumenti(iBrPoz).Broj_dok) &
                            " - " & Datum.ToShortDateString & vbNewLine
                TekstPoraki.SelectionStart = TekstPoraki.Text.Length
                TekstPoraki.ScrollToCaret()
                Application.DoEvents()

            Next

            ' This branch is also reached when no documents were built, so sp_IzmeniKSPrometRKolic
            ' still runs and commits for that org.ed. and day.
            If Uspeh Then 'spremi gi site dokumenti

                With cmdIzmeni
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_IzmeniKSPrometRKolic"
                    .Transaction = tran
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", SifOrgEd))
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum", Datum))
                    ' An empty list of unhandled articles is sent as NULL.
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ArtNemaRaskn",
                            IIf(ClArtScNemaR = "", DBNull.Value, ClArtScNemaR)))

                    .ExecuteNonQuery()
                End With

                tran.Commit()
            Else
                tran.Rollback()
            End If

        Catch ex As Exception
            tran.Rollback()
            TekstPoraki.Text &= vbNewLine & ex.Message
            TekstPoraki.SelectionStart = TekstPoraki.Text.Length
            TekstPoraki.ScrollToCaret()
            Application.DoEvents()
        End Try

        Return (Uspeh)

    End Function
    ''' <summary>
    ''' Creates a new BazaDokr for one header, marked as new and numbered by SledenBroj, with the
    ''' date, type, account and price flags taken from the header. The other header fields are set
    ''' to zero or empty, and Kurs to 1.
    ''' </summary>
    Private Sub SmestiVoBazaDokr(ByRef KojDokr As BazaDokr, ByVal SpremenDok As DokRaskn)

        KojDokr = New BazaDokr
        With KojDokr
            .Odnovo 'nov zapis vo ram memorijata
            .ForsNov = True
            .Sifra_oe = SpremenDok.Sifra_OE
            .Sifra_dok = SpremenDok.Sifra_Dok
            .Broj_dok = .SledenBroj
            .Sifra_prim = ""
            .Imadodatna = ""
            .Broj_nal = 0
            .Identif_Br = "raskn."
            .Ispratnica = ""
            .Opis = ""
            .Sifra_Kup = ""
            .Sifra_Obj = ""
            .Datum_dok = SpremenDok.Datum_Dok
            .Uces = 0
            .Kasa = 0
            .KasaPoDDV = 0
            .Rok = 0
            .Sifra_Pat = ""
            .SerBr = ""
            .Kto = SpremenDok.Konto
            .Kurs = 1
            .KojaVal = ""
            .Marza = 0
            .Magvr = 0
            .MagVrDan = 0
            .Danok1 = 0
            .Danok2 = 0
            .Pdanok1 = 0
            .Pdanok2 = 0
            .PTrosok = 0
            .DanDokCena = SpremenDok.DanDokCena
            .DanMagCena = SpremenDok.DanMagCena
            .CenaIznos = ""
            .ProcMarza = 0
            .TekstPosle = ""
            .TekstPred = ""
            .Kod_Danok = ""

        End With
    End Sub
    ''' <summary>
    ''' Copies the items that match the header's org.ed. and type into Stavr1Dok, numbering them
    ''' from 1 within the document. The array is sized for all items first and trimmed to the
    ''' matches afterwards; every header was created from a row, so at least one item matches.
    ''' </summary>
    Private Sub SmestiVoStavr1Dok(ByRef Stavr1Dok() As Stavr, ByVal RStavr() As ZaStavr,
                ByVal TekDok As DokRaskn)

        Dim iOd, iDo As Integer
        Dim iBrStavr As Integer = -1

        iDo = UBound(RStavr)
        ReDim Stavr1Dok(iDo)
        For iOd = 0 To iDo

            If RStavr(iOd).Sifra_OE = TekDok.Sifra_OE AndAlso
                    RStavr(iOd).Sifra_Dok = TekDok.Sifra_Dok Then

                iBrStavr += 1

                Stavr1Dok(iBrStavr).STRBr = iBrStavr + 1
                Stavr1Dok(iBrStavr).STSifra_Art = RStavr(iOd).STSifra_Art
                Stavr1Dok(iBrStavr).STKolic = RStavr(iOd).STKolic
                Stavr1Dok(iBrStavr).STDanDokCena = RStavr(iOd).STDanDokCena
                Stavr1Dok(iBrStavr).STDanMagCena = RStavr(iOd).STDanMagCena
                Stavr1Dok(iBrStavr).STDokCena = RStavr(iOd).STDokCena
                Stavr1Dok(iBrStavr).STMagCena = RStavr(iOd).STMagCena

                Stavr1Dok(iBrStavr).STNabCena = RStavr(iOd).STNabCena
                Stavr1Dok(iBrStavr).STVlIzl = RStavr(iOd).STVlIzl 'V ili I
                Stavr1Dok(iBrStavr).STPTar = RStavr(iOd).STPTar
                Stavr1Dok(iBrStavr).STPOsn = RStavr(iOd).STPOsn
                Stavr1Dok(iBrStavr).STPOsnPren = RStavr(iOd).STPOsnPren

                Stavr1Dok(iBrStavr).STDobav = RStavr(iOd).STDobav
                Stavr1Dok(iBrStavr).STCenaIznos = RStavr(iOd).STCenaIznos
                Stavr1Dok(iBrStavr).STKod_Danok = RStavr(iOd).STKod_Danok
                Stavr1Dok(iBrStavr).STKontrSer = RStavr(iOd).STKontrSer
                Stavr1Dok(iBrStavr).STTros = RStavr(iOd).STTros
                Stavr1Dok(iBrStavr).STImeMat = RStavr(iOd).STImeMat
                Stavr1Dok(iBrStavr).STEdMera = RStavr(iOd).STEdMera
                Stavr1Dok(iBrStavr).STUces = RStavr(iOd).STUces

            End If
        Next
        ReDim Preserve Stavr1Dok(iBrStavr)

    End Sub

End Class
