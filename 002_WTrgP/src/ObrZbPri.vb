' Builds one summary document per customer from source document rows returned by a stored
' procedure, and lets the user look up and delete a saved summary document. IzvrsiObrabotka reads
' the rows into an array and builds a list of customers, then passes both to ZacuvajDokr. For each
' customer, ZacuvajDokr fills the header through SmestiVoBazaDokr, merges that customer's rows
' into one line per article and saves the result through AzDokrVoBaza. AzDokrVoBaza saves the
' document and its links to the source documents in one transaction. The codes and percentages
' that the steps share live in fields that DrugoLoad adjusts, and StsDok carries the lookup result
' from PrikPodZaDok to btnOslobodi_Click.
Imports System.Data.SqlClient

Public Class ObrZbPri
    Inherits WTrgP.ObrOpst

    ''' <summary>
    ''' Error provider for the form; NacrtajEkran binds it to this form as its container.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Organisational unit and document type given to every new summary header. DrugoLoad replaces
    ''' them when Drzava is "SR".
    ''' </summary>
    Private wSifOEZb As String = "301"
    Private wSifDokZb As String = "2"
    Private wSifDokZbNeg As String = "102"
    ''' <summary>
    ''' Both percentages come from parameters; DrugoLoad replaces a value below 1 with 35 and 10
    ''' respectively. They adjust prices and Plat_PerDan for customers with Priv_Lice "2".
    ''' </summary>
    Private wProcOslPDan As Decimal = Konv.ObjVoDec(TekParam.ZemiStr("ProcOslPDan"))
    Private wProcPerDan As Decimal = Konv.ObjVoDec(TekParam.ZemiStr("Proc_PD1"))
    ''' <summary>
    ''' When "D" (and Drzava is not "SR"), the "sp_DajDokZaDokrVoZbirni" procedure is used and line
    ''' prices are fixed per article; otherwise the price is averaged over quantities.
    ''' </summary>
    Private PresmOtkSamoSoMasl As String = TekParam.ZemiStr("PresmOtkSamoSoMasl")
    ''' <summary>
    ''' Copied into each line's STPOsn; IzvrsiObrabotka raises it to 8 for "SR" when the start date
    ''' is on or after a fixed cutoff.
    ''' </summary>
    Private wPOsn As Decimal = 5
    ''' <summary>
    ''' Lookup state set by PrikPodZaDok and read by btnOslobodi_Click: "" means not looked up, "N"
    ''' not found, "D" found without a posting order, and "K" found with Broj_nal above 0.
    ''' </summary>
    Private StsDok As String = ""
    ''' <summary>
    ''' One row read from the source procedure; IzvrsiObrabotka keeps one of these per row.
    ''' </summary>
    Private Structure PolinjaZaDok
        Dim Sifra_Kup As String
        Dim DokrID As Integer
        Dim Sifra_Art As String
        Dim Cena As Decimal
        Dim Vrednost As Decimal
        Dim Kolic As Decimal
        Dim MagCena As Decimal
    End Structure

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub
    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Left panel holds the filters and the preview button; the start-date field is added only for
    ''' "SR". Right panel holds the document key fields, the info label and the delete button.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-promcena", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleOpisMe("punkt", 6, lblKDrugo1, txtKDrugo1, lblImeKDrugo1, 10)
        DodPoleOpisMe("p-kom_od", 6, lblSifKupOd, txtSifKupOd, lblImeSifKupOd, 10)
        DodPoleOpisMe("p-kom_do", 6, lblSifKupDo, txtSifKupDo, lblImeSifKupDo, 10)

        If TekParam.Drzava = "SR" Then
            DodPoleMe("m-datod", 8, lblDatOd, txtDatOd)
        End If
        DodPoleMe("m-datdo", 8, lblDatum, txtDatum)

        NadoluTekMe(0.3)
        DodButtonMe("p-prik", 10, btnPrik)
        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleOpisMe("p-OE", 3, lblSifOE, txtSifOE, lblImeOE, 10)
        DodPoleOpisMe("m-TipDok", 3, lblSifDok, txtSifDok, lblImeDok, 10)
        DodPoleMe("m-brdok", 6, lblBrDok, txtBrDok)
        DodLabelaMe("", lblInformacii)
        NadoluTekMe(1)
        DodButtonMe("brisi-dok", 10, btnOslobodi)
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        ' Falls back to fixed percentages when a parameter is missing or below 1.
        If wProcOslPDan < 1 Then wProcOslPDan = 35
        If wProcPerDan < 1 Then wProcPerDan = 10
        If TekParam.Drzava = "SR" Then
            wSifOEZb = "2"
            wSifDokZb = "8"
            wSifDokZbNeg = "9"
        End If
        lblInformacii.Width += 100
        lblInformacii.Height += 40
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 10)
        Me.ActiveControl = Me.txtKDrugo1
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 530
    End Function
    ''' <summary>
    ''' Runs the source procedure and collects each row into DokZaDokr. It also builds TekSifKup,
    ''' the list of customers. A new customer is added only when Sifra_Kup differs from the previous
    ''' row, so the procedure must return rows ordered by customer.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim mrSred As SqlDataReader
        Dim pCmd As New SqlCommand
        Dim TipOEPla As String
        Dim MaxStavki As Integer
        ' -1 means no rows read yet; after the loop it holds the index of the last row.
        Dim Brojac As Integer = -1
        MaxStavki = 2000
        ' Bounds 0..2000, so 2001 slots before the first growth.
        Dim DokZaDokr(MaxStavki) As PolinjaZaDok
        Dim Gr As Greski
        Dim Sifra_Kup, SifPredh_Kup As String
        Dim TekSifKup() As String
        Dim OrgEd As BazaOrgEd
        SifPredh_Kup = ""
        Sifra_Kup = ""

        Dim poc As Integer = -1
        Dim wMaxKup As Integer = 650
        ReDim TekSifKup(wMaxKup)
        If TekParam.Drzava = "SR" AndAlso txtDatOd.Value >= Konv.TxtVoDate("2012-10-01") Then
            wPOsn = 8
        End If
        OrgEd = New BazaOrgEd
        TipOEPla = ""
        ' TipOEPla "D" makes the query also pass @Sifra_OE_CeniPlanski with the summary unit code.
        If OrgEd.Podigni(wSifOEZb, PodigniOpcii.Postoecki, Gr) Then
            TipOEPla = OrgEd.VleciPlanskaC
        End If

        With pCmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            ' Procedure choice: "SR" always takes the SR variant and also needs @Datum_Od;
            ' elsewhere PresmOtkSamoSoMasl decides.
            If TekParam.Drzava = "SR" Then
                .CommandText = "sp_DajDokZaDokrVoZbirniSR"
            ElseIf PresmOtkSamoSoMasl = "D" Then
                .CommandText = "sp_DajDokZaDokrVoZbirni"
            Else
                .CommandText = "sp_DajDokZaDokrVoZbirniCen"
            End If
            .Parameters.Clear()
            If TekParam.Drzava = "SR" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatOd.Value))
            End If
            .Parameters.Add(New SqlParameter("@Datum_Do", txtDatum.Value))
            ' An empty range field becomes DBNull so that the procedure receives SQL NULL instead
            ' of an empty string.
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", IIf(txtSifKupOd.Text = "", DBNull.Value, txtSifKupOd.Text)))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", IIf(txtSifKupDo.Text = "", DBNull.Value, txtSifKupDo.Text)))
            .Parameters.Add(New SqlParameter("@SamoPregl", "N"))
            .Parameters.Add(New SqlParameter("@KDrugo1", IIf(txtKDrugo1.Text = "", DBNull.Value, txtKDrugo1.Text)))
            If TipOEPla = "D" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE_CeniPlanski", wSifOEZb))
            End If

        End With
        Try
            mrSred = pCmd.ExecuteReader
            With mrSred
                Do While .Read

                    Brojac += 1
                    ' Grows by 100 when the index passes the bound, e.g. row index 2001 raises the
                    ' bound to 2100.
                    If Brojac > MaxStavki Then
                        MaxStavki += 100
                        ReDim Preserve DokZaDokr(MaxStavki)
                    End If
                    Sifra_Kup = Konv.ObjVoStr(.Item("Sifra_Kup"))
                    If Sifra_Kup <> SifPredh_Kup Then
                        poc += 1
                        ' The customer list grows by 20 when its initial 651 slots are used up.
                        If poc > wMaxKup Then
                            wMaxKup += 20
                            ReDim Preserve TekSifKup(wMaxKup)
                        End If
                        TekSifKup(poc) = Sifra_Kup
                        SifPredh_Kup = Sifra_Kup
                    End If
                    DokZaDokr(Brojac).Sifra_Kup = Sifra_Kup
                    DokZaDokr(Brojac).Sifra_Art = Convert.ToString(.Item("Sifra_Art"))
                    DokZaDokr(Brojac).DokrID = Convert.ToInt32(.Item("DokrID"))
                    DokZaDokr(Brojac).Cena = Konv.ObjVoDec(.Item("Cena"))
                    DokZaDokr(Brojac).Vrednost = Konv.ObjVoDec(.Item("Vrednost"))
                    DokZaDokr(Brojac).Kolic = Konv.ObjVoDec(.Item("Kolic"))
                    DokZaDokr(Brojac).MagCena = Konv.ObjVoDec(.Item("MagCena"))
                Loop
                .Close()
            End With
            ' Trims both arrays to the rows and customers actually read; with no rows both become
            ' empty arrays.
            ReDim Preserve DokZaDokr(Brojac)
            ReDim Preserve TekSifKup(poc)
            If Brojac > -1 Then
                ZacuvajDokr(DokZaDokr, TekSifKup)
            ElseIf TekParam.Drzava = "SR" Then
                Me.TekstPoraki.Text = "NIJE SE NAPRAVIO NI JEDAN DOKUMENAT"
            Else
                Me.TekstPoraki.Text = "NE SE NAPRAVI NI EDEN DOKUMENT"
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' Closes the reader in a nested Try, since the error may have come before the reader
            ' existed.
            Try
                mrSred.Close()
            Catch exr As Exception
            End Try
        End Try
    End Sub
    ''' <summary>
    ''' For each customer, works out the tax flags from the customer record and then builds the
    ''' header. It scans every row for that customer, merges rows by trimmed article code and
    ''' collects the distinct source DokrIDs. It then saves the document. Afterwards it reports
    ''' counts and can print each saved document.
    ''' </summary>
    Private Sub ZacuvajDokr(ByVal TekStavki() As PolinjaZaDok, ByVal TekSifKup() As String)
        Dim Gr As Greski
        Dim SleDokrID As Integer
        Dim i, Brojac, TekDokrZaBaza, j, TekIznosStavki As Integer
        Dim wDokrID() As Integer
        Dim j2 As Integer
        Dim Nevneseni As Integer
        Dim StavkaN() As Stavr
        Dim MojaDokr As New BazaDokr
        Dim MNKup As New BazaKomint
        Dim TipDokSostojba As BazaTipDok
        Dim PrivLice As String
        PrivLice = ""
        TekstPoraki.Text = ""
        Dim U As Integer = -1
        Dim TekKluc() As PolinjaZaKluc
        ' Starts empty; U is the last used index and AzDokrVoBaza raises it by one for each
        ' committed document.
        ReDim TekKluc(U)
        TekIznosStavki = UBound(TekStavki)
        TekDokrZaBaza = UBound(TekSifKup)
        Dim KonNiz() As String
        TipDokSostojba = New BazaTipDok
        ' The document type's KoeKto text, split on whitespace: entry 0 is the default account and
        ' entry 1 is used when DanObvrz is False. Without the type, two empty entries are used.
        If TipDokSostojba.Podigni(wSifDokZb, PodigniOpcii.Postoecki, Gr) Then
            KonNiz = TipDokSostojba.KoeKto.Trim.Split
        Else
            ReDim KonNiz(1)
            KonNiz(0) = ""
            KonNiz(1) = ""
        End If
        Try
            Dim Cm As Decimal
            Dim ProcDanoc As Decimal
            Dim DanObvrz As Boolean
            For i = 0 To TekDokrZaBaza
                DanObvrz = False
                PrivLice = ""
                ' If the customer cannot be loaded, PrivLice stays "" and DanObvrz stays False.
                If MNKup.Podigni(TekSifKup(i), PodigniOpcii.Postoecki, Gr) Then
                    PrivLice = MNKup.Priv_Lice
                    If PrivLice = "2" Then
                        ProcDanoc = wProcPerDan
                    Else
                        ProcDanoc = 0
                        ' In effect, DanObvrz is True when Priv_Lice is "" or "4".
                        If PrivLice <> "1" AndAlso (PrivLice = "" OrElse PrivLice = "4") Then
                            DanObvrz = True
                        End If
                    End If
                End If
                ' For "SR", customers with Priv_Lice "4" get no document.
                If TekParam.Drzava <> "SR" OrElse PrivLice <> "4" Then
                    ' MojaDokr is reused for every customer; SmestiVoBazaDokr resets it and
                    ' assigns a new number.
                    SmestiVoBazaDokr(MojaDokr, TekSifKup(i), KonNiz, DanObvrz)
                    SleDokrID = -1
                    ReDim wDokrID(SleDokrID)
                    Brojac = -1
                    ReDim StavkaN(Brojac)
                    For j = 0 To TekIznosStavki
                        If TekStavki(j).Sifra_Kup = TekSifKup(i) Then
                            Dim WPostoi As Boolean = False
                            ' For an empty StavkaN the bound is -1 and the loop is skipped. When a
                            ' match is found, j2 is left at the existing line's index.
                            For j2 = 0 To UBound(StavkaN)
                                If TekStavki(j).Sifra_Art.Trim = StavkaN(j2).STSifra_Art.Trim Then
                                    WPostoi = True
                                    Exit For
                                End If
                            Next
                            Cm = TekStavki(j).Cena
                            If PrivLice = "2" AndAlso TekParam.Drzava <> "SR" Then
                                ' Example: Cena 100 with 35 and 10 gives 100 - 100*0.65*10/100 =
                                ' 93.5.
                                Cm = Cm - (Cm * (1 - (wProcOslPDan / 100)) * wProcPerDan / 100)
                            End If
                            If Not WPostoi Then
                                Brojac += 1
                                ReDim Preserve StavkaN(Brojac)
                                ' j2 points at the new line so that the quantity and price
                                ' additions below apply to it.
                                j2 = Brojac
                                Dim M As Decimal = TekStavki(j).MagCena
                                ' For "D" or "SR", Cm becomes Cena*Vrednost, and "SR" then
                                ' overrides that with the plain Cena. Outside "SR", a zero MagCena
                                ' is replaced by Cm.
                                If PresmOtkSamoSoMasl = "D" OrElse TekParam.Drzava = "SR" Then
                                    Cm = TekStavki(j).Cena * TekStavki(j).Vrednost
                                End If
                                If TekParam.Drzava = "SR" Then
                                    Cm = TekStavki(j).Cena
                                ElseIf M = 0 Then
                                    M = Cm
                                End If

                                StavkaN(Brojac).STSifra_Art = TekStavki(j).Sifra_Art
                                ' In averaging mode, STDokCena starts at 0 and gathers Kolic*Cm
                                ' for each row of the article; the division by quantity comes
                                ' later.
                                If TekParam.Drzava <> "SR" AndAlso PresmOtkSamoSoMasl <> "D" Then
                                    StavkaN(Brojac).STDokCena = 0
                                Else
                                    StavkaN(Brojac).STDokCena = Cm
                                End If
                                StavkaN(Brojac).STMagCena = M
                                StavkaN(Brojac).STNabCena = M
                                StavkaN(Brojac).STKolic = 0
                                StavkaN(Brojac).STRBr = Brojac + 1
                                StavkaN(Brojac).STVlIzl = "V"
                                StavkaN(Brojac).STPTar = "002"
                                StavkaN(Brojac).STPOsn = wPOsn
                                ' STPOsnPren is filled only for customers with DanObvrz.
                                If DanObvrz Then
                                    StavkaN(Brojac).STPOsnPren = wPOsn
                                Else
                                    StavkaN(Brojac).STPOsnPren = 0
                                End If

                                StavkaN(Brojac).STDobav = ""
                                StavkaN(Brojac).STDanDokCena = "N"
                                StavkaN(Brojac).STDanMagCena = "N"
                                StavkaN(Brojac).STCenaIznos = "N"
                                StavkaN(Brojac).STKod_Danok = "D"

                                StavkaN(Brojac).STKontrSer = ""
                                StavkaN(Brojac).STTros = ""
                                StavkaN(Brojac).STImeMat = ""
                                StavkaN(Brojac).STEdMera = ""
                                StavkaN(Brojac).STUces = 0
                                ' Rounded Vrednost of the article's first row, only for non-"SR"
                                ' with "D".
                                If TekParam.Drzava <> "SR" AndAlso PresmOtkSamoSoMasl = "D" Then
                                    StavkaN(Brojac).STProc_Rand = Math.Round(TekStavki(j).Vrednost, 2)
                                End If

                            End If
                            ' The quantity of each row is added; in fixed-price modes the price
                            ' comes from the article's first row only.
                            StavkaN(j2).STKolic += TekStavki(j).Kolic
                            If TekParam.Drzava <> "SR" AndAlso PresmOtkSamoSoMasl <> "D" Then
                                StavkaN(j2).STDokCena += TekStavki(j).Kolic * Cm
                            End If
                            WPostoi = False
                            ' j2 is reused here, so the quantity and price updates above must stay
                            ' before this loop.
                            For j2 = 0 To UBound(wDokrID)
                                If TekStavki(j).DokrID = wDokrID(j2) Then
                                    WPostoi = True
                                    Exit For
                                End If
                            Next
                            If Not WPostoi Then
                                SleDokrID += 1
                                ReDim Preserve wDokrID(SleDokrID)
                                wDokrID(SleDokrID) = TekStavki(j).DokrID
                            End If
                        End If
                    Next
                    ' A document is saved only if at least one row matched this customer.
                    If SleDokrID > -1 Then
                        If TekParam.Drzava <> "SR" AndAlso PresmOtkSamoSoMasl <> "D" Then
                            For j = 0 To UBound(StavkaN)
                                ' Weighted average: rows of 10 at 93.5 and 30 at 100 give 3935/40
                                ' = 98.375, which rounds to 98.38. A line whose total quantity is
                                ' 0 skips the division. Magazine and purchase prices take the
                                ' averaged value.
                                If StavkaN(j).STKolic <> 0 Then StavkaN(j).STDokCena = Math.Round((StavkaN(j).STDokCena / StavkaN(j).STKolic), 2)
                                StavkaN(j).STMagCena = StavkaN(j).STDokCena
                                StavkaN(j).STNabCena = StavkaN(j).STDokCena
                            Next
                        End If
                        MojaDokr.Stavki = StavkaN
                        MojaDokr.NajdiSmestiZbirovi("D", "D", "")
                        If PrivLice = "2" Then
                            ' Based on Magvr after NajdiSmestiZbirovi. Example: Magvr 1000 with 35
                            ' and 10 gives 1000*0.65*0.10 = 65.
                            MojaDokr.Plat_PerDan = Math.Round(MojaDokr.Magvr * (1 - (wProcOslPDan / 100)) * wProcPerDan / 100, 0)
                            MojaDokr.Proc_PerDan = wProcPerDan
                        End If
                        AzDokrVoBaza(MojaDokr, wDokrID, TekKluc, U, Nevneseni)
                    End If
                End If

            Next
            ' U+1 is the number of committed documents; Nevneseni counts failed saves and starts
            ' at 0.
            TekstPoraki.Text += resTek.GetStrRob("vneseni-stavki") & " " & (U + 1).ToString & vbCrLf
            If Nevneseni > 0 Then
                TekstPoraki.Text += resTek.GetStrRob("zavr-so-probl")
            Else
                TekstPoraki.Text += resTek.GetStrRob("uspesno")
            End If
        Catch ex As Exception
            TekstPoraki.Text = resTek.GetStrRob("neuspesno")
            TekstPoraki.BackColor = System.Drawing.Color.Red
            TekstPoraki.ForeColor = System.Drawing.Color.Black
            MessageBox.Show(ex.Message)
        End Try
        ' On confirmation, prints every committed document; "SR" uses its own print routine.
        If Msg.Norrelor("pec-dokumenti", DaNe.Da) Then
            For j = 0 To UBound(TekKluc)
                If TekParam.Drzava = "SR" Then
                    IzvProizvodstvo.PecPresmOtkupSR("P", TekKluc(j).Sifra_OE.ToString, TekKluc(j).Sifra_Dok.ToString, TekKluc(j).Broj_dok.ToString)
                Else
                    IzvProizvodstvo.PecPresmOtkup("P", TekKluc(j).Sifra_OE.ToString, TekKluc(j).Sifra_Dok.ToString, TekKluc(j).Broj_dok.ToString, "")
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Saves the header and lines inside a new transaction on cn. Then, for each original DokrID,
    ''' it calls the linking procedure with the new DokrID in the same transaction, so a failure
    ''' rolls back both. On success it appends the document key to VneseniDok and raises iVn; on
    ''' failure it raises iVkNevneseni.
    ''' </summary>
    Private Sub AzDokrVoBaza(ByVal MojDokr As BazaDokr, ByVal DokrIDOrig() As Integer, ByRef VneseniDok() As PolinjaZaKluc, ByRef iVn As Integer, ByRef iVkNevneseni As Integer)
        Dim cmd As New SqlCommand
        Dim tr As SqlTransaction
        Dim Gr As Greski
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajDokrVoZbirni"
        End With
        Dim result As Boolean
        Dim LastMov As Integer
        Dim k As Integer
        Try
            tr = cn.BeginTransaction

            result = MojDokr.Zacuvaj(Gr, tr)
            If result Then
                LastMov = MojDokr.DokrID
                With cmd
                    For k = 0 To UBound(DokrIDOrig)
                        ' Each link call must join the transaction, or it would run outside it
                        ' while the transaction is open.
                        .Transaction = tr
                        .Parameters.Clear()

                        .Parameters.Add(New SqlParameter("@DokrID_Orig", DokrIDOrig(k)))
                        .Parameters.Add(New SqlParameter("@DokrID_Zb", LastMov))
                        If TekParam.Drzava = "SR" Then
                            .Parameters.Add(New SqlParameter("@StaviCena", "D"))
                        End If
                        .ExecuteNonQuery()
                    Next
                End With

                ' The key is recorded only after the commit, so the print list holds committed
                ' documents only.
                tr.Commit()
                Me.TekstPoraki.Text += resTek.GetStrRob("vnesen-dok") & " " & MojDokr.Broj_dok & vbCrLf
                iVn += 1
                ReDim Preserve VneseniDok(iVn)
                VneseniDok(iVn).Sifra_OE = Convert.ToInt32(MojDokr.Sifra_oe)
                VneseniDok(iVn).Sifra_Dok = Convert.ToInt32(MojDokr.Sifra_dok)
                VneseniDok(iVn).Broj_dok = Convert.ToInt32(MojDokr.Broj_dok)
            Else
                Try
                    ' Rollback errors are swallowed so that the failure is still reported and
                    ' counted.
                    tr.Rollback()
                Catch exRoll As Exception
                End Try
                Me.TekstPoraki.Text += resTek.GetStrRob("nevneseno") & " dok. " & MojDokr.Broj_dok & " za kup. " & MojDokr.Sifra_Kup & " GR: " & Gr.Poraka & vbCrLf
                iVkNevneseni += 1
            End If
        Catch ex As Exception
            Try
                tr.Rollback()
            Catch exRoll As Exception
            End Try
            Me.TekstPoraki.Text += resTek.GetStrRob("nevneseno") & " dok. " & MojDokr.Broj_dok & " za kup. " & MojDokr.Sifra_Kup & " GR: " & ex.Message & vbCrLf
            iVkNevneseni += 1
        End Try
    End Sub
    ''' <summary>
    ''' Resets KojDokr, then fills the header for a new summary document for wSifKup, dated txtDatum
    ''' and numbered by SledenBroj.
    ''' </summary>
    Private Sub SmestiVoBazaDokr(ByRef KojDokr As BazaDokr, ByVal wSifKup As String, ByVal Konto() As String, ByVal wDanObvrz As Boolean)
        Dim DokrZbrBaza As BazaDokr
        With KojDokr
            .Odnovo()
            DokrZbrBaza = KojDokr
            DokrZbrBaza.ForsNov = True
            DokrZbrBaza.Sifra_oe = wSifOEZb
            DokrZbrBaza.Sifra_dok = wSifDokZb
            DokrZbrBaza.Broj_dok = DokrZbrBaza.SledenBroj()
            DokrZbrBaza.Sifra_prim = ""
            DokrZbrBaza.Imadodatna = ""
            DokrZbrBaza.Broj_nal = 0
            If TekParam.Drzava = "SR" Then
                DokrZbrBaza.Identif_Br = ""
            Else
                DokrZbrBaza.Identif_Br = "Presmetka"
            End If
            DokrZbrBaza.Ispratnica = ""
            DokrZbrBaza.Opis = ""
            DokrZbrBaza.Sifra_Kup = wSifKup
            DokrZbrBaza.Sifra_Obj = ""
            DokrZbrBaza.Datum_dok = txtDatum.Value
            DokrZbrBaza.Uces = 0
            DokrZbrBaza.Kasa = 0
            DokrZbrBaza.KasaPoDDV = 0
            DokrZbrBaza.Rok = 0
            DokrZbrBaza.Sifra_Pat = ""
            DokrZbrBaza.SerBr = ""
            DokrZbrBaza.Kurs = 1
            DokrZbrBaza.KojaVal = ""
            DokrZbrBaza.Marza = 0
            DokrZbrBaza.Magvr = 0
            DokrZbrBaza.MagVrDan = 0

            DokrZbrBaza.Danok1 = 0
            DokrZbrBaza.Danok2 = 0
            DokrZbrBaza.Pdanok1 = 0
            DokrZbrBaza.Pdanok2 = 0
            DokrZbrBaza.PTrosok = 0
            DokrZbrBaza.DanDokCena = "N"
            DokrZbrBaza.DanMagCena = "N"
            DokrZbrBaza.CenaIznos = ""
            DokrZbrBaza.ProcMarza = 0
            DokrZbrBaza.TekstPosle = ""
            DokrZbrBaza.TekstPred = ""
            DokrZbrBaza.Kto = Konto(0)
            ' With DanObvrz the tax code is empty and account entry 0 is kept. Otherwise the code
            ' is "C" and entry 1 is used if KoeKto had at least two entries.
            If wDanObvrz Then
                DokrZbrBaza.Kod_Danok = ""
            Else
                DokrZbrBaza.Kod_Danok = "C"
                If UBound(Konto) > 0 Then
                    DokrZbrBaza.Kto = Konto(1)
                End If
            End If
        End With

    End Sub
    ''' <summary>
    ''' Menu keys for the left side; the first entry is empty.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim M(7) As String
        M(0) = ""
        M(1) = "a-izv_prom_ceni"
        M(2) = "a-katart"
        M(3) = "a-pregart"
        M(4) = "a-kartart"
        M(5) = "a-tekzal"
        M(6) = "a-ispfakt"
        M(7) = "a-kalk"
        Return M
    End Function
    Private Sub btnPrik_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrik.Click
        ' Preview report over the end date and customer range only; the start date and KDrugo1 are
        ' not passed.
        Call IzvPopis.DokZaZbirni("G", txtDatum.Value, txtSifKupOd.Text, txtSifKupDo.Text)
    End Sub

    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        PrikPodZaDok()
    End Sub


    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        PrikPodZaDok()
    End Sub

    Private Sub txtBrDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrDok.Validated
        PrikPodZaDok()
    End Sub
    ''' <summary>
    ''' Runs after each key field is validated. It looks up only when all three fields are filled,
    ''' and it sets StsDok and the info text.
    ''' </summary>
    Private Sub PrikPodZaDok()
        StsDok = ""
        lblInformacii.Text = ""
        If txtSifOE.Text <> "" AndAlso txtSifDok.Text <> "" AndAlso txtBrDok.Text <> "" Then
            Dim MD As New BazaDokr
            Dim Gr As Greski
            If MD.Podigni(txtSifOE.Text, txtSifDok.Text, txtBrDok.Text, "", "", PodigniOpcii.Postoecki, Gr) Then
                lblInformacii.Text = "Komint.: " & MD.Sifra_Kup & " Datum: " & Format(MD.Datum_dok, "dd/MM/yyyy")
                If MD.Broj_nal > 0 Then
                    lblInformacii.Text += " NALOG: " & MD.Sifra_nal & "/" & MD.Broj_nal
                    StsDok = "K"
                Else
                    StsDok = "D"
                End If
            Else
                StsDok = "N"
            End If
        End If
    End Sub

    Private Sub btnOslobodi_Click(sender As Object, e As EventArgs) Handles btnOslobodi.Click
        Dim cmd As SqlCommand
        Dim Gr As Greski
        ' With StsDok "" nothing happens; only "D" continues to the delete.
        If StsDok = "K" Then
            Msg.Por("proknizan")
            Exit Sub
        ElseIf StsDok = "N" Then
            Msg.Por("doknepost")
            Exit Sub
        ElseIf StsDok = "D" Then
            Dim MD As BazaDokr
            Dim tr As SqlTransaction
            MD = New BazaDokr
            cmd = New SqlCommand
            Try
                MD.Sifra_oe = txtSifOE.Text
                MD.Sifra_dok = txtSifDok.Text
                MD.Broj_dok = txtBrDok.Text
                ' Removes the links through sp_BrisiDokrVoZbirni first, then deletes the document
                ' in the same transaction. A failed Brisi rolls back the link removal as well.
                tr = cn.BeginTransaction
                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_BrisiDokrVoZbirni"
                    .Transaction = tr
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@DokrID_Zb", MD.DokrID))
                    .ExecuteNonQuery()
                End With
                If Not MD.Brisi(Gr, tr) Then
                    tr.Rollback()
                    MessageBox.Show(Gr.Poraka)
                    Exit Sub
                End If
                tr.Commit()
                TekstPoraki.Text = resTek.GetStrRob("izbrisano") & " dok. " & UnvFormat.OeDokBroj(txtSifOE.Text, txtSifDok.Text, txtBrDok.Text)
                ' Clears the number so that the next delete needs a new lookup through
                ' PrikPodZaDok.
                txtBrDok.Text = ""
                lblInformacii.Text = ""
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                Try
                    tr.Rollback()
                Catch exRoll As Exception
                End Try
            End Try

        End If
    End Sub

End Class
