' Fills and prices the consumption grid lstStavki2 for the product rows in lstStavki, and keeps
' the totals labels in step afterwards. One button collects product codes, checks that "kg" units
' are not mixed with other units, pulls stock rows through sp_DajZalihaZaLaden and prices each one
' through UnvMater. Another button lets the user pick a recent document in frmMatic and copies its
' rows in. A third spreads the consumption cost over the product rows as unit prices. The grids,
' the tax checkboxes, the bVoKg field, the connection cn and MojRabNal are shared by these
' handlers, and after a grid changes they call PrikSumi and then PrikRazl.
Imports System.Data.SqlClient

Partial Public Class MaskZapPrerab
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' Runs in two passes. The first reads lstStavki to validate units and build the code list, and
    ''' stops before any database call if the check fails or no code is entered. The second reads
    ''' stock rows, adds their quantities into txtKolic and rebuilds lstStavki2 with one priced row
    ''' per stock line.
    ''' </summary>
    Private Sub cmdPoMapArt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPoMapArt.Click
        Dim cmd As New SqlClient.SqlCommand
        Dim dr As SqlDataReader
        Dim StPoCount As Integer
        Dim Stavki() As String
        Dim UlKolic As Decimal
        Dim StKolic As Integer
        Dim Stavr() As Stavr
        Dim Kolic As Decimal
        Dim SifArtProiz, EdMeraProiz As String

        Dim SifArtTros, EdMeraTros, cDAN, CenaSDan As String
        Dim cPlanska As String = ""
        Dim cNabavna, cNabavnaBezDDV, PDDVTros As Decimal
        Dim NajdenEvid As Boolean
        Dim Bin As String

        ' Built as a comma-and-space separated list, e.g. codes 100 and 200 give "100, 200", which
        ' is sent as @Koi_Art_Proizv.
        Dim koiArtSeProizv As String = ""
        'koi artikli treba da se proizvedat
        Dim bImaDrEdm As Boolean = False

        ' Rows of lstStavki are read from index 1 up to BrojNaRedici.
        Const ProizvKolon As Integer = 1

        ' bVoKg is a class field. It is reset on every click and later decides whether stock
        ' quantities are summed as weight, and it keeps its value after the method ends.
        bVoKg = False

        For i As Integer = ProizvKolon To lstStavki.BrojNaRedici
            With lstStavki

                SifArtProiz = .Pole("sifart", i).Trim
                EdMeraProiz = .Pole("edm", i).Trim

                If SifArtProiz <> "" Then
                    ' Units shorter than two characters set neither flag, so they never trigger
                    ' the mixed-unit message.
                    If EdMeraProiz.Length >= 2 Then
                        ' A "kg"-prefixed unit may not share a document with any other unit in
                        ' either order, e.g. rows "kom" then "kg" stop at the second row.
                        ' StartsWith is case-sensitive, so "KG" counts as another unit. The Return
                        ' leaves lstStavki2 and the totals untouched.
                        If bVoKg = True Then
                            If Not EdMeraProiz.StartsWith("kg") Then
                                MessageBox.Show("NE MOZE NA IST DOK. ARTIKLI SO kg I DR.ED.MERA")
                                Return
                            End If
                        Else
                            If EdMeraProiz.StartsWith("kg") Then
                                If bImaDrEdm Then
                                    MessageBox.Show("NE MOZE NA IST DOK. ARTIKLI SO kg I DR.ED.MERA")
                                    Return
                                End If
                                bVoKg = True
                            Else
                                bImaDrEdm = True
                            End If
                        End If
                    End If

                    If koiArtSeProizv <> "" Then
                        koiArtSeProizv = koiArtSeProizv + ", "
                    End If
                    koiArtSeProizv = koiArtSeProizv + SifArtProiz
                End If

            End With
        Next

        If koiArtSeProizv = "" Then
            MessageBox.Show("VNESI KOI ARTIKLI TREBA DA SE PROIZVEDAT")
            Exit Sub
        End If


        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajZalihaZaLaden"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Art_Proizv", koiArtSeProizv))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe_Zal", txtSifOETros.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", txtDatDok.Value))
                dr = .ExecuteReader()
            End With

            UlKolic = 0
            ' Stavr starts with slots 0..50 and StKolic holds the index of the last filled slot.
            ' Only rows with Kolic > 0 are kept.
            StPoCount = 50
            ReDim Stavr(StPoCount)
            StKolic = -1

            While dr.Read
                Kolic = Konv.ObjVoDec(dr("Kolic"))
                If Kolic > 0 Then

                    StKolic = StKolic + 1

                    ' When the 52nd row arrives (StKolic = 51), the array grows to 0..70, then
                    ' 0..90 and so on.
                    If StKolic > StPoCount Then
                        StPoCount = StPoCount + 20
                        ReDim Preserve Stavr(StPoCount)
                    End If

                    Stavr(StKolic).STSifra_Art = Konv.ObjVoStr(dr("Sifra_Art"))
                    Stavr(StKolic).STImeArt = Konv.ObjVoStr(dr("ImeArt"))
                    Stavr(StKolic).STEdMera = Konv.ObjVoStr(dr("EdMera"))
                    Stavr(StKolic).STPTar = Konv.ObjVoStr(dr("Sifra_Tar"))
                    Stavr(StKolic).STPOsn = Konv.ObjVoDec(dr("ProcOsn"))

                    Stavr(StKolic).STKolic = Kolic
                    Stavr(StKolic).STAlt_Kolic = Konv.ObjVoDec(dr("Tezina"))

                    ' In kg mode each row adds Kolic * Tezina / 1000, e.g. 40 pieces with Tezina
                    ' 250 add 10. Otherwise the plain quantities are added.
                    If bVoKg Then
                        UlKolic = UlKolic + Stavr(StKolic).STKolic * Stavr(StKolic).STAlt_Kolic / 1000
                    Else
                        UlKolic = UlKolic + Stavr(StKolic).STKolic
                    End If

                End If
            End While

            dr.Close()

            ' Trims the array to the filled rows. With no positive rows StKolic stays -1, the
            ' array becomes empty and the fill loop below does not run, so lstStavki2 ends with
            ' only the empty trailing row.
            StPoCount = StKolic
            ReDim Preserve Stavr(StPoCount)

            With lstStavki
                ' Moves the cursor to row 1, column "kolic" of the product grid and shows the
                ' summed stock quantity in txtKolic.
                .OdiNaRedicaKolona(1, "kolic")
                txtKolic.Text = UlKolic.ToString
            End With

            With lstStavki2
                .PocniCrtanje()
                .BrisiLista()
                For i As Integer = 0 To StPoCount
                    ' The lookup returns the price, tax percent and CenaSDan flag through its
                    ' ByRef arguments. The unadjusted price is copied first, so both price columns
                    ' start from the same value.
                    NajdenEvid = UnvMater.NajdiCeniITar(txtSifOETros.Text, Stavr(i).STSifra_Art, cNabavna, SifArtTros, PDDVTros, cDAN, EdMeraTros, CenaSDan)
                    cNabavnaBezDDV = cNabavna
                    If NajdenEvid Then
                        ' Converts the price to match chkSoDanokTros. If the box is checked and
                        ' the price is without tax ("N"), it is multiplied by 1 + P/100, e.g. 100
                        ' at 18 becomes 118. If the box is unchecked and the price includes tax
                        ' ("D"), it is divided instead. The second block does the same for
                        ' chkMagSoDanokTros into the other price column.
                        If chkSoDanokTros.Checked And CenaSDan = "N" Then
                            cNabavna = cNabavna * (1 + PDDVTros / 100)
                        ElseIf Not chkSoDanokTros.Checked And CenaSDan = "D" Then
                            cNabavna = cNabavna / (1 + PDDVTros / 100)
                        Else
                            cNabavna = cNabavna
                        End If
                        If chkMagSoDanokTros.Checked And CenaSDan = "N" Then
                            cNabavnaBezDDV = cNabavnaBezDDV * (1 + PDDVTros / 100)
                        ElseIf Not chkMagSoDanokTros.Checked And CenaSDan = "D" Then
                            cNabavnaBezDDV = cNabavnaBezDDV / (1 + PDDVTros / 100)
                        Else
                            cNabavnaBezDDV = cNabavnaBezDDV
                        End If

                    End If


                    ' Each new row gets a fresh token from TokenKontr.DajNov in the fourteenth
                    ' column.
                    Bin = TokenKontr.DajNov

                    ' Column order must match lstStavki2: code, name, unit, "0", cPlanska (empty
                    ' here), quantity, the two prices, tariff code, percent, blanks, token,
                    ' blanks. Decimal values are converted to String implicitly.
                    Stavki = New String() {Stavr(i).STSifra_Art, Stavr(i).STImeArt, Stavr(i).STEdMera, "0", _
                        cPlanska, Stavr(i).STKolic, _
                        cNabavna, cNabavnaBezDDV, Stavr(i).STPTar, _
                        Stavr(i).STPOsn, "", "", "", Bin, _
                        "", "", "", "", ""}
                    .DodajRedica(Stavki)
                Next
                ' The argument-less DodajRedica appends an empty trailing row. PocniCrtanje and
                ' ZavrsiCrtanje bracket the redraw.
                .DodajRedica()
                .ZavrsiCrtanje()
                .Pocni()
            End With

        Catch ex As Exception
            ' dr may not be open if ExecuteReader itself failed, so any error from closing it is
            ' swallowed and only the original message is shown.
            Try
                dr.Close()
            Catch ex1 As Exception
            End Try
            MessageBox.Show(ex.Message)
        End Try

        ' Totals are refreshed even after an error. The last argument is True for the product grid
        ' and False for the consumption grid.
        PrikSumi(lstStavki, lblDokVr, lblMagVr, chkSoDanokProiz.Checked, chkMagSoDanokProiz.Checked, True)
        PrikSumi(lstStavki2, lblDokVr2, lblMagVr2, chkSoDanokTros.Checked, chkMagSoDanokTros.Checked, False)
        PrikRazl()
    End Sub

    ''' <summary>
    ''' Looks up the planned price and converts it between with-tax and without-tax using wPOsn. If
    ''' the lookup returns False, PCena is left as the caller passed it. Example: 118 flagged "D"
    ''' with wPOsn 18 and wBaraDan False gives 100.
    ''' </summary>
    Private Sub NajdiPlanskaC(ByVal wPOsn As Decimal, _
        ByVal wSifArt As String, ByVal wSifOe As String, ByVal wDatum As Date, ByRef PCena As Decimal, ByVal wBaraDan As Boolean)
        Dim PC As Decimal = 0
        Dim wCenaVaP As String = "D"

        If UnvMater.NajdiPlanskaCena(wSifOe, wSifArt, wDatum, PC, wCenaVaP) Then
            PCena = PC
            If wCenaVaP = "D" And Not wBaraDan Then
                PCena = PCena / (1 + wPOsn / 100)
            ElseIf wCenaVaP = "N" And wBaraDan Then
                PCena = PCena * (1 + wPOsn / 100)
            End If
        End If

    End Sub

    Private Sub cmdPredlDokPotr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPredlDokPotr.Click

        If Me.MojRabNal.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Prvo zapocni NOV dokument")
            Exit Sub
        End If

        Dim cmd As New SqlClient.SqlCommand
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PreglMatDokKratok"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", txtSifOETros.Text))
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_TipDok", DBNull.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@VlIzl", "V"))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Date.Today.AddDays(-5)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Date.Today))
        End With

        Dim frmm As New frmMatic("Dokr", cmd)
        Dim DobItem As String
        Dim dr As SqlDataReader
        Dim StPoCount As Integer


        Dim Stavki() As String
        Dim StKolic As Integer
        Dim Stavr() As Stavr
        Dim Kolic As Decimal

        Dim cCenaSoPopustBezDDV As Decimal

        Dim PlaniranMag As Integer
        Dim Bin As String
        Dim NovBin As String


        frmm.ShowDialog()
        ' If the picker names a follow-up control, it becomes the active control of oForm.
        If Not frmm.NarednaForma Is Nothing Then
            oForm.ActiveControl = frmm.NarednaForma
        End If
        ' An empty selection means nothing was picked. The grids and totals stay as they are, and
        ' only the focus change at the end runs.
        DobItem = frmm.Sifra
        frmm.Close()
        If DobItem <> "" Then

            PlaniranMag = Konv.TxtVoInt(DobItem)
            txtDobav.Text = frmm.Ime

            cmd = New SqlClient.SqlCommand

            Bin = ""

            Try
                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    ' LotoviEvidTros "D" or "S" selects the lot-aware procedure, which takes only
                    ' @DokrID. Otherwise sp_StavkiPoDok runs with every filter null except
                    ' @DokrID. The reading loop below must take the column set that matches the
                    ' procedure chosen.
                    If MojRabNal.LotoviEvidTros = "D" OrElse MojRabNal.LotoviEvidTros = "S" Then
                        .CommandText = "SP_PodigniMagStavr_DokrID1"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@DokrID", PlaniranMag))
                    Else
                        .CommandText = "sp_StavkiPoDok"
                        .Parameters.Clear()

                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", DBNull.Value))
                        .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", DBNull.Value))
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
                        .Parameters.Add(New SqlClient.SqlParameter("@ImaDodatna", DBNull.Value))
                        .Parameters.Add(New SqlClient.SqlParameter("@DokrID", PlaniranMag))
                    End If
                    dr = .ExecuteReader()
                End With

                StPoCount = 50
                ReDim Stavr(StPoCount)
                StKolic = -1

                While dr.Read
                    Kolic = Konv.ObjVoDec(dr("Kolic"))
                    If Kolic > 0 Then

                        StKolic = StKolic + 1

                        If StKolic > StPoCount Then
                            StPoCount = StPoCount + 20
                            ReDim Preserve Stavr(StPoCount)
                        End If

                        Stavr(StKolic).STSifra_Art = Konv.ObjVoStr(dr("Sifra_Art"))
                        Stavr(StKolic).STImeArt = Konv.ObjVoStr(dr("ImeArt"))
                        Stavr(StKolic).STEdMera = Konv.ObjVoStr(dr("EdMera"))
                        Stavr(StKolic).STPTar = Konv.ObjVoStr(dr("Sifra_Tar"))
                        Stavr(StKolic).STPOsn = Konv.ObjVoDec(dr("ProcOsn"))

                        Stavr(StKolic).STKolic = Kolic


                        ' In lot mode the row carries LotBr as its serial and alternate quantity
                        ' 0. Otherwise it carries Alt_Kolic and an empty serial.
                        If MojRabNal.LotoviEvidTros = "D" OrElse MojRabNal.LotoviEvidTros = "S" Then
                            Stavr(StKolic).STAlt_Kolic = 0
                            Stavr(StKolic).STKontrSer = Konv.ObjVoStr(dr("LotBr"))
                        Else
                            Stavr(StKolic).STAlt_Kolic = Konv.ObjVoDec(dr("Alt_Kolic"))
                            Stavr(StKolic).STKontrSer = ""
                        End If

                        Stavr(StKolic).STDokCena = Konv.ObjVoDec(dr("DokCena"))
                        Stavr(StKolic).STDanDokCena = Konv.ObjVoStr(dr("DanDokCena"))

                    End If
                End While
                dr.Close()

                StPoCount = StKolic
                ReDim Preserve Stavr(StPoCount)

                With lstStavki2
                    .PocniCrtanje()
                    .BrisiLista()

                    For i As Integer = 0 To StPoCount
                        ' The document price is converted to match chkSoDanokTros using the row's
                        ' own ProcOsn percent. The same value then fills both price columns,
                        ' whatever chkMagSoDanokTros is set to.
                        If chkSoDanokTros.Checked And Stavr(i).STDanDokCena = "N" Then
                            cCenaSoPopustBezDDV = Stavr(i).STDokCena * (1 + Stavr(i).STPOsn / 100)

                        ElseIf Not chkSoDanokTros.Checked And Stavr(i).STDanDokCena = "D" Then
                            cCenaSoPopustBezDDV = Stavr(i).STDokCena / (1 + Stavr(i).STPOsn / 100)

                        Else
                            cCenaSoPopustBezDDV = Stavr(i).STDokCena

                        End If


                        NovBin = TokenKontr.DajNov

                        ' Column four holds the alternate quantity and column five holds Bin,
                        ' which is empty here. The lot serial goes before the new token.
                        Stavki = New String() {Stavr(i).STSifra_Art, Stavr(i).STImeArt, Stavr(i).STEdMera, Stavr(i).STAlt_Kolic.ToString, _
                            Bin, Stavr(i).STKolic, _
                            cCenaSoPopustBezDDV, cCenaSoPopustBezDDV, Stavr(i).STPTar, _
                            Stavr(i).STPOsn, "", "", Stavr(i).STKontrSer, NovBin, _
                             "", "", "", "", ""}
                        .DodajRedica(Stavki)

                    Next
                    .DodajRedica()
                    .ZavrsiCrtanje()
                    .Pocni()
                End With


            Catch ex As Exception
                Try
                    dr.Close()
                Catch ex1 As Exception
                End Try
                MessageBox.Show(ex.Message)
            End Try

            PrikSumi(lstStavki, lblDokVr, lblMagVr, chkSoDanokProiz.Checked, chkMagSoDanokProiz.Checked, True)
            PrikSumi(lstStavki2, lblDokVr2, lblMagVr2, chkSoDanokTros.Checked, chkMagSoDanokTros.Checked, False)
            PrikRazl()
        End If

        ' Focus returns to txtSifArt whether or not a document was picked.
        Me.ActiveControl = txtSifArt

    End Sub

    ''' <summary>
    ''' Spreads the consumption cost over the product rows. VkT is the sum of kolic*cena in
    ''' lstStavki2 and UlKolic is its total quantity. Product rows whose article Koef is positive
    ''' share the cost left after subtracting VkP, the current value of the other product rows. The
    ''' shares are weighted by quantity times Koef.
    ''' </summary>
    Private Sub cmdPresmCenaCini_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPresmCenaCini.Click
        If Me.MojRabNal.SostObj = SostDataObj.Nedefiniran Then
            MsgBox("Prvo zapocni NOV dokument")
            Exit Sub
        End If
        Dim G As Greski
        Dim i As Integer
        Dim PlanCeni(), Koef() As Decimal
        Dim SifArtProiz As String
        Dim ArtP As BazaArtikl
        Dim VkT As Decimal = 0
        Dim VkP As Decimal = 0
        Dim UlKolic As Decimal = 0
        Dim brCeni As Integer = 0
        Dim Kolic, cPlan, scena, vildo As Decimal

        ArtP = New BazaArtikl
        Try
            For i = 1 To lstStavki2.BrojNaRedici
                Kolic = Konv.TxtVoDec(lstStavki2.Pole("kolic", i))
                cPlan = Konv.TxtVoDec(lstStavki2.Pole("cena", i))

                VkT = VkT + Kolic * cPlan
                UlKolic = UlKolic + Kolic

            Next

            ' Arrays are sized BrojNaRedici + 1 so their indexes match the 1-based row numbers.
            ' Index 0 is unused.
            ReDim PlanCeni(lstStavki.BrojNaRedici)
            ReDim Koef(lstStavki.BrojNaRedici)
            For i = 1 To lstStavki.BrojNaRedici
                SifArtProiz = lstStavki.Pole("sifart", i)
                If SifArtProiz <> "" Then
                    ' Rows whose article fails to load keep PlanCeni 0 and are not added to VkP
                    ' either.
                    If ArtP.Podigni(SifArtProiz, PodigniOpcii.Postoecki, G) Then
                        PlanCeni(i) = ArtP.Koef
                        Koef(i) = 1
                        If PlanCeni(i) > 0 Then
                            brCeni = brCeni + 1
                        Else
                            Kolic = Konv.TxtVoDec(lstStavki.Pole("kolic", i))
                            cPlan = Konv.TxtVoDec(lstStavki.Pole("cena", i))
                            VkP = VkP + Kolic * cPlan
                        End If
                    End If
                End If
            Next

            If brCeni > 0 Then
                vildo = 0
                For i = 1 To lstStavki.BrojNaRedici
                    If PlanCeni(i) > 0 Then
                        Kolic = Konv.TxtVoDec(lstStavki.Pole("kolic", i))
                        ' The factor 100 / UlKolic is the same for every row, so it cancels in
                        ' Koef(i) / vildo, leaving each row's share as Kolic * Koef over the sum.
                        ' Example: 10 units at 2 and 5 units at 4 both weigh 20, so each gets
                        ' half. A zero UlKolic raises a division error that the handler shows as a
                        ' message.
                        Koef(i) = Kolic * 100 * PlanCeni(i) / UlKolic
                        vildo = vildo + Koef(i)
                    End If
                Next

                For i = 1 To lstStavki.BrojNaRedici
                    If PlanCeni(i) > 0 Then
                        Kolic = Konv.TxtVoDec(lstStavki.Pole("kolic", i))
                        ' Example: VkT 1000, VkP 200 and a half share over 10 units give 400 / 10
                        ' = 40.00. A row with zero quantity raises a division error, and rows
                        ' already updated keep their new prices.
                        scena = Math.Round((Koef(i) / vildo * (VkT - VkP)) / Kolic, 2)
                        ' Results of 0.5 or less are not written, so such rows keep their previous
                        ' cena and pcena.
                        If scena > 0.5 Then
                            lstStavki.Stavi("cena", i, scena.ToString)
                            lstStavki.Stavi("pcena", i, scena.ToString)
                        End If
                    End If
                Next
                ' The grid is refreshed and totals recomputed only when at least one row had a
                ' positive Koef.
                lstStavki.OsveziOdLista()

                PrikSumi(lstStavki, lblDokVr, lblMagVr, chkSoDanokProiz.Checked, chkMagSoDanokProiz.Checked, True)
                PrikRazl()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Returns True if the product document or the consumption document has Broj_nal &gt; 0. Both
    ''' are looked up with the same document number. The first match returns at once, and the same
    ''' BazaDokr object is reused for the second lookup.
    ''' </summary>
    Private Function ProveriVoNalog(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wBrDok As String, _
        ByVal wSifOeTros As String, ByVal wSifDokTros As String) As Boolean

        Dim Bin As Boolean = False
        Dim Naloga As Integer
        Dim GDokr As Greski
        Dim BDokr As New BazaDokr
        If BDokr.Podigni(wSifOe, wSifDok, wBrDok, "", "", PodigniOpcii.Postoecki, GDokr) Then
            Naloga = BDokr.Broj_nal
            If Naloga > 0 Then
                Bin = True
                Return Bin
            End If
        End If

        If BDokr.Podigni(wSifOeTros, wSifDokTros, wBrDok, "", "", PodigniOpcii.Postoecki, GDokr) Then
            Naloga = BDokr.Broj_nal
            If Naloga > 0 Then
                Bin = True
            End If
        End If


        Return Bin
    End Function

    ''' <summary>
    ''' Each Validated handler copies its textbox into the matching MojRabNal field after
    ''' validation, and numeric fields go through Konv conversions.
    ''' </summary>
    Private Sub txtAltBrRN_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAltBrRN.Validated
        Me.MojRabNal.Alt_BrojRN = Me.txtAltBrRN.Text
    End Sub

    Private Sub txtSifSmena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifSmena.Validated
        Me.MojRabNal.Sifra_Smena = Me.txtSifSmena.Text
    End Sub

    Private Sub txtSifra_PFaza_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_PFaza.Validated
        Me.MojRabNal.Sifra_PFaza = Me.txtSifra_PFaza.Text
    End Sub

    Private Sub txtKolicTopli_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKolicTopli.Validated
        Me.MojRabNal.KolicTopli = Konv.TxtVoDec(Me.txtKolicTopli.Text)
    End Sub

    Private Sub txtBrRab_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrRab.Validated
        Me.MojRabNal.GrupaDokRab = Konv.TxtVoInt(txtBrRab.Text)
    End Sub


    ''' <summary>
    ''' Calls SP_Najdi_EkvivArt_PoDezen and reads the mapped code from a 30-character varchar output
    ''' parameter. A True result means the call ran without an exception, not that a code was found,
    ''' so callers should also test wMapArt. wMapArt is cleared first, so it is empty on failure.
    ''' </summary>
    Public Shared Function NajdiEkvivArt_PoDezen(ByVal wSifArt As String, ByVal wDezen As String _
       , ByRef wMapArt As String) As Boolean

        Dim cmd As New SqlClient.SqlCommand
        wMapArt = ""
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Najdi_EkvivArt_PoDezen"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Osn", wSifArt))
                .Parameters.Add(New SqlClient.SqlParameter("@Dezen", wDezen))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Map", SqlDbType.VarChar, 30))
                .Parameters("@Sifra_Art_Map").Direction = ParameterDirection.Output

                .ExecuteNonQuery()

                wMapArt = Konv.ObjVoStr(.Parameters("@Sifra_Art_Map").Value)

            End With
            Return True
        Catch ex As Exception
            ' On failure the base exception text and the message are both shown, and False is
            ' returned.
            MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Shows the consumption cost per unit produced. The kolic*cena total of the lstStavki2 rows
    ''' that have a code is divided by the total quantity of the lstStavki rows that have a code,
    ''' then rounded to four places. Example: 1000 / 300 gives 3.3333. A zero quantity shows 0.
    ''' </summary>
    Private Sub PrikCenaCinenje()
        Dim pom As Decimal
        Dim i As Integer

        Dim VkT As Decimal = 0
        Dim UlKolic As Decimal = 0

        With lstStavki2
            For i = 1 To .BrojNaRedici
                If .Pole("sifart", i).Trim <> "" Then
                    VkT = VkT + Konv.TxtVoDec(.Pole("kolic", i)) * Konv.TxtVoDec(.Pole("cena", i))
                End If
            Next
        End With

        With lstStavki
            For i = 1 To .BrojNaRedici
                If .Pole("sifart", i).Trim <> "" Then
                    UlKolic = UlKolic + Konv.TxtVoDec(.Pole("kolic", i))
                End If
            Next
        End With

        pom = 0
        If UlKolic <> 0 Then
            pom = Math.Round(VkT / UlKolic, 4)
        End If

        ' The format "0.###" shows at most three decimals and drops trailing zeros, e.g. 3.3333
        ' shows as "3.333" and 2.5000 as "2.5".
        lblTekCenaCinenje.Text = pom.ToString("0.###")
    End Sub

End Class
