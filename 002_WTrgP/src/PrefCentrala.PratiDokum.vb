' Sends locally stored documents and orders to a central server through the wTrgSrv web service,
' then records locally which ones the server accepted. PratiDokum flags qualifying Dokr headers
' with Prenesen='T' and reads those headers, their Stavr lines and the linked DevKalk records into
' datasets. It sends them in two phases, then walks the status table the service returns, marking
' each document through sp_OznPrateniDok or listing it via DodajProblemi. PratiNaracki does the
' same for Naracki/StaNarac orders in a single phase. Both share the open connection cn, report
' progress through form labels and stsNar, and return False on an exception or when the service
' signals an error.
Imports System
Imports System.Data
Imports System.Data.SqlClient

Partial Public Class PrefCentrala
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Zero or negative Sifra_OE, Sifra_Dok or Sifra_Prim leave that column unfiltered in the
    ''' flagging UPDATE. The later selects filter on the textboxes and the 'T' flag instead. A
    ''' positive Vo_Sifra_Dok is emitted as a literal that takes the Sifra_Dok alias, so rows are
    ''' sent under that type: 120 yields "SELECT Sifra_oe, 120 Sifra_Dok, Broj_Dok, ...". Returns
    ''' True without contacting the service when no header matches.
    ''' </summary>
    Private Function PratiDokum(ByVal Sifra_OE As Integer, ByVal Sifra_Dok As Integer, ByVal Sifra_Prim As Integer, ByVal Vo_Sifra_Dok As Integer) As Boolean
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim Sequel As String, SqlKriterium1 As String
        Dim ds1 As DataSet, ds2 As DataSet, ds3 As DataSet, ds4 As DataSet, ds5 As DataSet
        Dim i As Integer, Sifra_Za As String
        Dim Greska As Boolean
        Dim GreskiTipDok As Greski

        Dim TipDok As New BazaTipDok
        Dim DokBroj As String, ImaDod As String, Status As String, Opis As String
        Dim BrPratenDok As Integer = 0, BrPratenDokSoGr As Integer, BrNeprateniDok As Integer
        Dim Sifra_OE_Dokum As String, Sifra_Dok_Dokum As String, Sifra_Prim_Dokum As String

        BrNeprateniDok = 0
        BrPratenDokSoGr = 0

        Greska = False
        ds2 = New DataSet
        ds5 = New DataSet
        ds3 = New DataSet
        ds1 = New DataSet
        ds4 = New DataSet

        'Ako prenos e od tip dokumenta so postoecka proverka
        If Vo_Sifra_Dok > 0 Then
            ' Loads the target document type. Its Sifra_Za decides whether a receiving unit is
            ' required here. It also decides whether txtSifPrim later overrides Sifra_Prim in the
            ' sent rows.
            If TipDok.Podigni(Vo_Sifra_Dok.ToString, PodigniOpcii.Postoecki, GreskiTipDok) Then
                Sifra_Za = TipDok.Sifra_Za
                'proveri dali e zadolzitelno za prenos ORG.ED. POLAG
                If TipDok.Sifra_Za = "3" AndAlso Sifra_Prim < 1 AndAlso txtSifPrim.Text = "" Then
                    ' Returns before any database change, so nothing gets flagged when the
                    ' receiving unit is missing.
                    MessageBox.Show("Za prenos na tip dok. " & Sifra_Dok & " treba da se vnese org.ed.prima")
                    Return False
                End If
            End If
        End If

        'Prepisuva naracka vo matichna baza
        lblNar.Text = resTek.GetStrRob("p-matdok")
        Try
            'Ja oznacuvame za prenos naracavachkata
            Sequel = "UPDATE Dokr SET Prenesen='T' WHERE (Prenesen IS NULL OR Prenesen<>'D') AND (ImaDodatna IS NULL OR ImaDodatna IN ('', ' ', 'D')) "
            ' SamoZaDatum "D" takes exactly the txtDatDo date; any other value takes every date up
            ' to and including it.
            If SamoZaDatum = "D" Then
                Sequel = Sequel & "AND Datum_Dok='" & VoSqlDatMe(txtDatDo.Value) & "' "
            Else
                Sequel = Sequel & "AND Datum_Dok<='" & VoSqlDatMe(txtDatDo.Value) & "' "
            End If
            If Pren100Fisk = "D" Then
                If Sifra_Dok = 100 OrElse Sifra_Dok = 101 Then
                    ' For types 100 and 101 this keeps only headers matching a KPromet entry paid
                    ' through a Fisc_Nacin of P or N. The match compares fixed-width
                    ' concatenations: OE 5, type 100, number 42 becomes '5  ' + '100' + '42    '
                    ' on both sides. The same casts are applied to K.Sifra_OE, K.Grp_Kasa and
                    ' K.Departm.
                    Sequel = Sequel & " AND cast(Sifra_OE as char(3))+cast(Sifra_Dok as char(3))+cast(Broj_Dok as char(6)) IN (SELECT cast(K.Sifra_OE as char(3))+cast(K.Grp_Kasa as char(3))+cast(K.Departm as char(6)) FROM KPromet K INNER JOIN KPlkProm P On P.Sifra_Oe=K.Sifra_Oe And P.Grp_Kasa=K.Grp_Kasa And P.BrKasa=K.BrKasa And P.Broj_Ska=K.Broj_Ska Inner Join NacPlak N On N.Sifra_Nac=P.Sifra_Nac WHERE K.Datum_Evid"
                    If SamoZaDatum = "D" Then
                        Sequel = Sequel & "="
                    Else
                        Sequel = Sequel & "<="
                    End If
                    ' Closes the subquery opened above; the date comparison mirrors the
                    ' SamoZaDatum choice.
                    Sequel = Sequel & "'" & VoSqlDatMe(txtDatDo.Value) & "' AND N.Fisc_Nacin IN ('P','N'))"
                End If
            End If
            If Sifra_OE > 0 Then
                Sequel = Sequel & " AND Sifra_OE = " & Sifra_OE
            End If
            If Sifra_Dok > 0 Then
                Sequel = Sequel & " AND Sifra_Dok = " & Sifra_Dok
            End If
            If Sifra_Prim > 0 Then
                Sequel = Sequel & " AND Sifra_Prim = " & Sifra_Prim
            End If
            With cmd
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = Sequel
                .ExecuteNonQuery()
            End With

            ' SqlKriterium1 feeds both the header select and the #KoiDokr insert. Both therefore
            ' see the same 'T' rows narrowed by type and number range from the textboxes.
            If SamoZaDatum = "D" Then
                SqlKriterium1 = "WHERE Prenesen ='T' AND Datum_Dok='" & VoSqlDatMe(txtDatDo.Value) & "' "
            Else
                SqlKriterium1 = "WHERE Prenesen ='T' AND Datum_Dok<='" & VoSqlDatMe(txtDatDo.Value) & "' "
            End If
            If txtSifDok.Text <> "" Then
                ' CLng throws on non-numeric text; the Catch below shows the message and the
                ' method returns False.
                SqlKriterium1 = SqlKriterium1 & " AND Sifra_Dok=" & CLng(txtSifDok.Text) & " "
            End If
            If txtBrDokOd.Text <> "" Then
                SqlKriterium1 = SqlKriterium1 & " AND Broj_Dok>=" & CLng(txtBrDokOd.Text) & " "
            End If
            If txtBrDokDo.Text <> "" Then
                SqlKriterium1 = SqlKriterium1 & " AND Broj_Dok<=" & CLng(txtBrDokDo.Text) & " "
            End If

            Sequel = "SELECT Sifra_oe, "
            If Vo_Sifra_Dok > 0 Then
                Sequel = Sequel & Vo_Sifra_Dok.ToString & " "
            End If
            Sequel = Sequel & "Sifra_Dok, Broj_Dok, "
            ' With Sifra_Za "3" and a receiving unit typed in, every sent header takes that unit
            ' with ImaDodatna 'D' and VlIzl 'I'. The unit is not read from the table.
            If Sifra_Za = "3" AndAlso txtSifPrim.Text <> "" Then
                Sequel = Sequel & CLng(txtSifPrim.Text) & " Sifra_Prim, 'D' ImaDodatna, 'I' VlIzl, "
            Else
                Sequel = Sequel & "Sifra_Prim, ImaDodatna, VlIzl, "
            End If
            Sequel = Sequel & " Identif_br, Ispratnica, Opis, Sifra_kup, Sifra_obj, Datum_Dok, Uces, Kasa, Rok, Sifra_Pat, Kto, KojaVal, Kurs, DanMagCena, TekstPosle, TekstPred, Sifra_Mest, KasaPoDDV, Usluzna, Spremil, Toc200"
            ' With a type list present, the query becomes a UNION of two halves sharing the
            ' current column list. Unlisted types keep DanDokCena from Dokr, while listed types
            ' get TekParam.Cena2SoDanok as a literal. Sequel is concatenated into the second half
            ' before being reassigned, so its prefix appears twice. The ORDER BY sorts the whole
            ' union.
            If wTipDLanveNexMalCenaPrenos <> "" Then
                Sequel = Sequel & ", DanDokCena, DokrID FROM Dokr " & SqlKriterium1 & " AND Sifra_Dok NOT IN (" & wTipDLanveNexMalCenaPrenos & _
                        ") UNION " & Sequel & ", '" & TekParam.Cena2SoDanok & _
                        "' DanDokCena, DokrID FROM Dokr " & SqlKriterium1 & " AND Sifra_Dok IN (" & wTipDLanveNexMalCenaPrenos & _
                        ") ORDER BY VlIzl DESC, DokrID ASC"
            Else
                Sequel = Sequel & ", DanDokCena FROM Dokr " & SqlKriterium1 & " ORDER BY VlIzl DESC, DokrID ASC"
            End If
            With cmd
                .CommandText = Sequel
            End With
            da.SelectCommand = cmd
            da.Fill(ds1)
            lblStatus.Text = "Spremeni " & ds1.Tables(0).Rows.Count & " dokumenti"
            Application.DoEvents()

            ' An empty header set returns True here, before the temp table is created.
            If ds1.Tables(0).Rows.Count > 0 Then
                stsNar.Maximum = ds1.Tables(0).Rows.Count
                'Select za stavki
                cmd.CommandText = "Create Table #KoiDokr (DokrID int)"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "Insert Into #KoiDokr SELECT DokrID FROM Dokr " & SqlKriterium1
                cmd.ExecuteNonQuery()

                Sequel = "SELECT S.Sifra_oe, "
                If Vo_Sifra_Dok > 0 Then
                    Sequel = Sequel & Vo_Sifra_Dok.ToString & " "
                End If
                Sequel = Sequel & "Sifra_Dok, S.Broj_Dok, "
                If Sifra_Za = "3" AndAlso txtSifPrim.Text <> "" Then
                    Sequel = Sequel & CLng(txtSifPrim.Text) & " Sifra_Prim, 'D' ImaDodatna, "
                Else
                    Sequel = Sequel & " S.Sifra_Prim, S.ImaDodatna, "
                End If
                Sequel = Sequel & " S.Rbr, S.Sifra_Art, S.Kolic, S.NabCena, S.POsnPren, S.POsn, S.PTar, S.Uces, S.CenaIznos, S.Kod_danok, S.Tros, S.ImeMat, S.EdMera, S.KontrSer,S.DokrID, S.DokID, "
                If wTipDLanveNexMalCenaPrenos <> "" Then
                    ' Listed types take KatArt.MalCena as both DokCena and MagCena, with
                    ' Cena2SoDanok as both price flags. Other types keep the stored Stavr prices.
                    Sequel = Sequel & " S.DokCena, S.DanDokCena, S.MagCena, S.DanMagCena FROM Stavr S WHERE DokrID IN (SELECT DokrID FROM #KoiDokr)  AND s.Sifra_Dok NOT IN (" & wTipDLanveNexMalCenaPrenos & _
                            ") UNION " & Sequel & " A.MalCena DokCena, '" & TekParam.Cena2SoDanok & _
                            "' DanDokCena, A.MalCena MagCena, '" & TekParam.Cena2SoDanok & _
                            "' DanMagCena FROM Stavr S INNER JOIN KatArt A ON S.Sifra_Art=A.Sifra_Art WHERE S.DokrID IN (SELECT DokrID FROM #KoiDokr) AND S.Sifra_Dok IN (" & wTipDLanveNexMalCenaPrenos & _
                            ") ORDER BY S.DokrID, S.DokID"
                Else
                    Sequel = Sequel & " S.DokCena, S.DanDokCena, S.MagCena, S.DanMagCena FROM Stavr S WHERE S.DokrID IN (SELECT DokrID FROM #KoiDokr) "
                    ' The article range applies only in this branch; single quotes are doubled so
                    ' the values stay inside the SQL literal.
                    If PratiArtOd <> "" Then
                        Sequel = Sequel & " And S.Sifra_Art >= '" & PratiArtOd.Replace("'", "''") & "' "
                    End If
                    If PratiArtDo <> "" Then
                        Sequel = Sequel & " And S.Sifra_Art <= '" & PratiArtDo.Replace("'", "''") & "' "
                    End If
                    Sequel = Sequel & " ORDER BY S.DokrID, S.DokID"
                End If
                cmd.CommandText = Sequel
                da.SelectCommand = cmd
                da.Fill(ds2)

                'Select za devizni kalkulacii
                Sequel = "Select DK.Sifra_OE, DK.Broj_Kalk, DK.Storno, DK.Datum_Dok, DK.ECD, DK.Opis, DK.KojaVal, DK.Kurs, DK.Sifra_Nal, DK.Broj_Nal, DK.Sifra_Dok, DK.Broj_Dok, DK.Datum_Vnes, DK.Datum_Izm, DK.TrosVoMatFak, DK.NeFaktTros, DK.NeFaktDanok1, DK.NeFaktDanok2, DK.Prevoz, DK.Spedicija, DK.BProvizija, DK.Carina, DK.Drugo, DK.Prelevman, DK.Osiguruv, DK.VoGlk, DK.PrevozPoTez, DK.Kalo, DK.Danok1Opc, DK.Danok2Opc, DK.Kasa, DK.Akciza "
                Sequel = Sequel & "From DevKalk DK "
                Sequel = Sequel & "Inner Join Dokr D On D.Sifra_Oe=DK.Sifra_Oe And D.Sifra_Dok=DK.Sifra_Dok And D.Broj_Dok=DK.Broj_Dok "
                Sequel = Sequel & "Inner Join #KoiDokr KD On KD.DokrID=D.DokrID"
                cmd.CommandText = Sequel
                da.SelectCommand = cmd
                da.Fill(ds3)
                ' Dropped once the three reads are done, so the next call can create it again on
                ' the same connection.
                cmd.CommandText = "Drop Table #KoiDokr"
                cmd.ExecuteNonQuery()
            Else
                lblTekNar.Text = "0/0"
                Return True
            End If
            lblStatus.Text = lblStatus.Text & " i " & ds2.Tables(0).Rows.Count & " stavki"
            Application.DoEvents()

            'FAZA 1 Od metichna all vo centrala
            Dim PratiCentral As New WebRefSrv.wTrgSrv

            ' SOAP client timeouts are in milliseconds, so this allows 500 seconds per call.
            PratiCentral.Timeout = 500000

            lblStatus.Text = "PRAKAM " & ds1.Tables(0).Rows.Count & " dok./" & ds2.Tables(0).Rows.Count & " stavki"
            Application.DoEvents()
            ' A True result means an error, since the method returns Not Greska. ds4 is read
            ' afterwards as the per-document result table.
            Greska = PratiCentral.PratiDokum(ds1, ds2, ds4)

            'FAZA 2 Prenos na devizni kalkulacii
            lblStatus.Text = "PRAKAM " & ds3.Tables(0).Rows.Count & " devizni kalk."
            Application.DoEvents()
            ' PratiDevKalk is evaluated first, so it runs even after a phase-1 error, and OrElse
            ' keeps that earlier error.
            Greska = PratiCentral.PratiDevKalk(ds3, ds5) OrElse Greska

            lblTekNar.BackColor = Color.AntiqueWhite
            'Ne smee da ima rezultat na druga faza
            For i = 0 To ds4.Tables(0).Rows.Count - 1
                Status = Konv.ObjVoStr(ds4.Tables(0).Rows(i).Item("Status"))
                Sifra_OE_Dokum = Konv.ObjVoStr(ds4.Tables(0).Rows(i).Item("Sifra_oe"))
                Sifra_Dok_Dokum = Konv.ObjVoStr(ds4.Tables(0).Rows(i).Item("Sifra_dok"))
                DokBroj = Konv.ObjVoStr(ds4.Tables(0).Rows(i).Item("Broj_Dok"))
                Sifra_Prim_Dokum = Konv.ObjVoStr(ds4.Tables(0).Rows(i).Item("Sifra_Prim"))
                ImaDod = Konv.ObjVoStr(ds4.Tables(0).Rows(i).Item("ImaDodatna"))
                Opis = Konv.ObjVoStr(ds4.Tables(0).Rows(i).Item("Opis"))
                lblTekNar.Text = UnvFormat.OeDokBroj(Sifra_OE_Dokum, Sifra_Dok_Dokum, DokBroj)
                Application.DoEvents()
                If Status = "N" OrElse Status = "P" Then
                    If Status = "N" Then
                        BrNeprateniDok = BrNeprateniDok + 1
                    Else
                        ' A P document already exists centrally, so it is marked locally to keep
                        ' it out of later runs.
                        OznaciPrateniDok(Sifra_OE_Dokum, Sifra_Dok_Dokum, DokBroj, Sifra_Prim_Dokum, ImaDod)
                        BrPratenDokSoGr = BrPratenDokSoGr + 1
                        Opis = "Veke bese vnesen"
                    End If
                    DodajProblemi(Sifra_OE_Dokum, Sifra_Dok_Dokum, DokBroj, Sifra_Prim_Dokum, Status, Opis)
                Else
                    OznaciPrateniDok(Sifra_OE_Dokum, Sifra_Dok_Dokum, DokBroj, Sifra_Prim_Dokum, ImaDod)
                    BrPratenDok = BrPratenDok + 1
                End If
                ' The bar's Maximum was set from the header count.
                stsNar.Value = i + 1
                Application.DoEvents()
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Greska = True
        End Try
        Return Not Greska
    End Function

    ''' <summary>
    ''' Marks one document through sp_OznPrateniDok. Empty Sifra_Prim or ImaDod strings are sent as
    ''' DBNull rather than as empty text.
    ''' </summary>
    Private Sub OznaciPrateniDok(ByVal Sifra_OE As String, ByVal Sifra_Dok As String, ByVal Broj_Dok As String, ByVal Sifra_Prim As String, ByVal ImaDod As String)
        Dim cmd As New SqlCommand
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_OznPrateniDok"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Sifra_OE))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Sifra_Dok))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Broj_Dok))
            .Parameters.Add(New SqlParameter("@Sifra_Prim", IIf(Sifra_Prim = "", DBNull.Value, Sifra_Prim)))
            .Parameters.Add(New SqlParameter("@ImaDodatna", IIf(ImaDod = "", DBNull.Value, ImaDod)))
            .ExecuteNonQuery()
        End With
    End Sub

    ''' <summary>
    ''' Same flow for orders, but with no flagging UPDATE. The lines query re-runs the header
    ''' criteria in a subquery, and the date filter is always "up to" regardless of SamoZaDatum.
    ''' Zero or negative arguments leave OE and order type unfiltered.
    ''' </summary>
    Private Function PratiNaracki(ByVal Sifra_OE As Integer, ByVal Sifra_Dok As Integer) As Boolean
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim Sequel As String, SqlKriterium As String
        Dim ds1 As DataSet, ds2 As DataSet, ds3 As DataSet
        Dim i As Integer
        Dim Greska As Boolean

        Dim DokBroj As String, Status As String, Opis As String
        Dim BrPratenDok As Integer = 0, BrPratenDokSoGr As Integer, BrNeprateniDok As Integer
        Dim Sifra_OE_Dokum As String, Sifra_Dok_Dokum As String

        BrNeprateniDok = 0
        BrPratenDokSoGr = 0
        Greska = False
        ds1 = New DataSet
        ds2 = New DataSet
        ds3 = New DataSet

        lblNar.Text = resTek.GetStrRob("m-naracki")
        Try
            Sequel = "SELECT Sifra_oe, Sifra_Nar, Broj_Nar, Identif_br, Sifra_kup, Sifra_obj, Datum_Nar, Uces, Kasa, Rok, Sifra_Pat, KojaVal, Kurs, DanDokCena, DanMagCena, TekstPosle, Sifra_Nivo FROM Naracki "
            SqlKriterium = "WHERE (Prenesen IS NULL OR Prenesen<>'D') AND Datum_Nar<='" & VoSqlDatMe(txtDatDo.Value) & "'"
            If Sifra_OE > 0 Then
                SqlKriterium = SqlKriterium & " AND Sifra_OE = " & Sifra_OE
            End If
            If Sifra_Dok > 0 Then
                SqlKriterium = SqlKriterium & " AND Sifra_Nar = " & Sifra_Dok
            End If
            Sequel = Sequel & SqlKriterium & " ORDER BY NarID"
            With cmd
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = Sequel
            End With

            da.SelectCommand = cmd
            da.Fill(ds1)
            lblStatus.Text = "Spremeni " & ds1.Tables(0).Rows.Count & " naracki"
            Application.DoEvents()

            If ds1.Tables(0).Rows.Count > 0 Then
                stsNar.Maximum = ds1.Tables(0).Rows.Count
                ' NarID IN (...) repeats SqlKriterium, so lines belong to the same orders as the
                ' headers read just above.
                cmd.CommandText = "SELECT Sifra_oe, Sifra_Nar, Broj_Nar, Rbr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, CenaIznos, Uces, DanDokCena, DanMagCena, ImeMat, EdMera, Paketi, KontrSer FROM StaNarac WHERE NarID IN (SELECT NarID FROM Naracki " & SqlKriterium & ") ORDER BY NarID, StaNarID"
                da.SelectCommand = cmd
                da.Fill(ds2)
            Else
                lblTekNar.Text = "0/0"
                Return True
            End If

            lblStatus.Text = lblStatus.Text & " i " & ds2.Tables(0).Rows.Count & " stavki"
            Application.DoEvents()

            'FAZA 1 Od metichna all vo centrala
            Dim PratiCentral As New WebRefSrv.wTrgSrv

            PratiCentral.Timeout = 500000

            lblStatus.Text = "PRAKAM " & ds1.Tables(0).Rows.Count & " dok. vo centrala"
            Application.DoEvents()
            ' One phase only; ds3 is read afterwards as the status table, and a True result means
            ' an error.
            Greska = PratiCentral.PratiNarac(ds1, ds2, ds3)

            lblTekNar.BackColor = Color.AntiqueWhite
            'Ne smee da ima rezultat na druga faza
            For i = 0 To ds3.Tables(0).Rows.Count - 1
                Status = Konv.ObjVoStr(ds3.Tables(0).Rows(i).Item("Status"))
                Sifra_OE_Dokum = Konv.ObjVoStr(ds3.Tables(0).Rows(i).Item("Sifra_oe"))
                Sifra_Dok_Dokum = Konv.ObjVoStr(ds3.Tables(0).Rows(i).Item("Sifra_Dok"))
                DokBroj = Konv.ObjVoStr(ds3.Tables(0).Rows(i).Item("Broj_Dok"))
                Opis = Konv.ObjVoStr(ds3.Tables(0).Rows(i).Item("Opis"))
                lblTekNar.Text = UnvFormat.OeDokBroj(Sifra_OE_Dokum, Sifra_Dok_Dokum, DokBroj)
                Application.DoEvents()
                ' Same status rules as for documents, except the service's Opis is kept and no
                ' receiving unit is listed.
                If Status = "N" OrElse Status = "P" Then
                    If Status = "N" Then
                        BrNeprateniDok = BrNeprateniDok + 1
                    Else
                        OznaciPratenaNar(Sifra_OE_Dokum, Sifra_Dok_Dokum, DokBroj)
                        BrPratenDokSoGr = BrPratenDokSoGr + 1
                    End If
                    DodajProblemi(Sifra_OE_Dokum, Sifra_Dok_Dokum, DokBroj, "", Status, Opis)
                Else
                    OznaciPratenaNar(Sifra_OE_Dokum, Sifra_Dok_Dokum, DokBroj)
                    BrPratenDok = BrPratenDok + 1
                End If
                stsNar.Value = i + 1
                Application.DoEvents()
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Greska = True
        End Try
        Return Not Greska
    End Function

    ''' <summary>
    ''' Row number of the last line added to lvwStatus; each DodajProblemi call recomputes it from
    ''' the item count.
    ''' </summary>
    Private t As Integer   'Rbr vo ListView-to

    ''' <summary>
    ''' Appends one problem row whose first column is the next row number: with 3 items present, the
    ''' new row shows "4". Subitems are added in a fixed order that the list's columns follow.
    ''' </summary>
    Private Sub DodajProblemi(ByVal Sifra_OE As String, ByVal Sifra_Dok As String, ByVal Broj_Dok As String, ByVal Sifra_prim As String, ByVal Status As String, ByVal Opis As String)
        Dim lvwi As System.Windows.Forms.ListViewItem
        'Dodavanje na red vo Grid
        t = Me.lvwStatus.Items.Count + 1
        lvwi = New System.Windows.Forms.ListViewItem(t.ToString)
        Me.lvwStatus.Items.Add(lvwi)
        With lvwi
            .SubItems.Add(Sifra_OE)
            .SubItems.Add(Sifra_Dok)
            .SubItems.Add(Broj_Dok)
            .SubItems.Add(Sifra_prim)
            .SubItems.Add(Status)
            .SubItems.Add(Opis)
        End With
        Application.DoEvents()
    End Sub

#Region " Code generated by the Windows Form Designer "

#End Region

End Class
