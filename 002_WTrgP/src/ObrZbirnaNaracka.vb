' Builds one combined order per customer and site from the orders picked up to a chosen date,
' saves it and prints it. ZemiNaracki runs a stored procedure that returns item rows, one header
' row per customer and site, and the source order ids. FormirajZbirniNaracki walks the headers and
' gathers the matching items into a new order. It saves that order in one transaction together
' with links to its source orders, and after the commit prints it per location through
' PecatiNarackiPoLok. The class-level codes are shared by the fetch, the save and the number
' formatting, and changing the customer reloads the site list used as a filter.
Imports System.Data.SqlClient

Public Class ObrZbirnaNaracka

#Region "VARIJABLI I INICIJALIZACIJA"

    ''' <summary>
    ''' Last customer code for which the site list was loaded; txtKomint_Validated compares against
    ''' it so the list is cleared and refilled only when the code really changes.
    ''' </summary>
    Dim bBeseKom As String

    ''' <summary>
    ''' Unit code for the new orders and for formatting source numbers; the next code is the kind
    ''' given to each saved combined order, and the one after it is the kind of the source orders,
    ''' sent to the pick-up procedure and used when listing source numbers in the new order's text.
    ''' </summary>
    Dim bSifra_Oe As String = "1"
    Dim bSifra_Nar As String = "12"
    Dim bSifra_Nar_Orig As String = "10"

#End Region

#Region "WINDOW MANAGAMENT FUNCTIONS"

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean

        Return False

    End Function
    ''' <summary>
    ''' Lays out the left panel top to bottom: date limit, customer code with its name label, site
    ''' list, a half-line gap, then the copy count with its label; the right panel is opened and
    ''' left empty.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-kart_art", 380, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Mala)


        NovContainer(pnlLev)

        DodPoleMe("m-datumdo", 10, lblDatumDo, txtDatumDo)

        DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPoleMe("m-obj", 18, lblSifra_Obj, lstObj)

        NadoluTekMe(0.5)

        DodPoleOpisMe("p-pecati", 2, lblPecati, txtPecati, lblKopii, 10)


        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        'mora ova. ako se stavi vo Nacrtaj ekran ne raboti

        Me.ActiveControl = txtDatumDo

        ' The default date limit is tomorrow, the same date every combined order gets on save,
        ' with one printed copy per location.
        txtDatumDo.Value = Date.Today.AddDays(1)
        lblKopii.Text = resTek.GetStrRob("m-kopii")
        txtPecati.Text = "1"

    End Sub
    Protected Overrides Sub NaknPoPotv()

        Me.ActiveControl = txtDatumDo

    End Sub

    Protected Overrides Function TocnaVisina() As Integer

        Return 500

    End Function

    Protected Overrides Sub IzvrsiObrabotka()

        ' Messages pile up one line per customer and site during FormirajZbirniNaracki, so the
        ' area is emptied before each run.
        TekstPoraki.Text = ""
        Dim dtNar As DataTable
        Dim dtStaNar As DataTable
        Dim dtNarID As DataTable

        If ZemiNaracki(dtNar, dtStaNar, dtNarID) = True Then


            If FormirajZbirniNaracki(dtNar, dtStaNar, dtNarID) = True Then

            End If
        Else

            TekstPoraki.Text = ""
        End If


    End Sub

#End Region

#Region "FORMIRAJ OBRAB."

    ''' <summary>
    ''' Each header row is handled on its own: a failed save or link rolls back only that customer
    ''' and site and the loop goes on. Only an exception outside the inner try, such as a missing
    ''' column, ends the whole run.
    ''' </summary>
    Private Function FormirajZbirniNaracki(ByVal dtNar As DataTable, ByVal dtStaNar As DataTable, ByVal dtNarID As DataTable) As Boolean

        Dim rwNar As DataRow
        Dim rwStaNar As DataRow

        ' One BazaNar instance serves every customer and site; each field assigned in the With
        ' block below is overwritten on every pass, and Broj_Nar gets a fresh number from
        ' SledenBroj each time.
        Dim BazaNar As New BazaNaracki


        Dim StaNar_Brojac As Integer
        Dim NewSTNaracki() As StaNaracki

        Dim Sifra_Kup As String
        Dim Sifra_Obj As String

        Dim rwNarID As DataRow

        Dim GreskiZac As Greski

        Dim bznArtikl As BazaArtikl

        Dim mojaTrans As SqlTransaction
        Dim TekstRab As String
        Dim Sifra_Art As String
        Dim Broj_Nar As String

        Dim rwPom As DataRow

        Dim NarID_Orig As Integer
        Dim NarID_Real As Integer
        Dim ZacRezult As Boolean
        Dim grEx As Exception
        Dim grEx1 As Exception

        Dim bOdg As Integer

        Try

            For Each rwNar In dtNar.Rows

                bznArtikl = New BazaArtikl

                Sifra_Kup = Konv.ObjVoStr(rwNar.Item("Sifra_Kup"))
                Sifra_Obj = Konv.ObjVoStr(rwNar.Item("Sifra_Obj"))

                ' Each customer and site starts with an empty item array; the counter starts at -1
                ' so the first matched row lands at index 0.
                ReDim NewSTNaracki(-1)  'BUKVALNO NEMOZE LOC(0)
                StaNar_Brojac = -1

                For Each rwStaNar In dtStaNar.Select("Sifra_Kup = '" & Sifra_Kup & "' AND Sifra_Obj = '" & Sifra_Obj & "'")

                    Sifra_Art = Konv.ObjVoStr(rwStaNar.Item("Sifra_Art"))

                    StaNar_Brojac = StaNar_Brojac + 1

                    ReDim Preserve NewSTNaracki(StaNar_Brojac)

                    With NewSTNaracki(StaNar_Brojac)

                        ' Line numbers are 1-based: the item at index 0 gets 1, the one at index 2
                        ' gets 3.
                        .STRBr = StaNar_Brojac + 1  'ZATOA STO TREBA DA SE ISREDNI PRIKAZUVANJETO
                        .STSifra_Art = Sifra_Art
                        .STKolic = Konv.ObjVoDec(rwStaNar.Item("Kolic"))

                        .STDokCena = Konv.ObjVoDec(rwStaNar.Item("DokCena"))
                        ' Both the document price and the stock price, and both their D/N flags
                        ' below, are taken from DokCena and DanDokCena.
                        .STMagCena = Konv.ObjVoDec(rwStaNar.Item("DokCena"))

                        .STPTar = Konv.ObjVoStr(rwStaNar.Item("Sifra_Tar"))
                        .STPOsn = Konv.ObjVoDec(rwStaNar.Item("Posn"))

                        .STUces = Konv.ObjVoDec(rwStaNar.Item("Uces"))


                        .STDanDokCena = Konv.ObjVoStr(rwStaNar.Item("DanDokCena"))
                        .STDanMagCena = Konv.ObjVoStr(rwStaNar.Item("DanDokCena"))

                        .STEdMera = ""
                        .STPaketi = Konv.ObjVoDec(rwStaNar.Item("Paketi"))
                        .STLokacija = "" 'mora da se stavi

                        .STCenaIznos = "N"

                        .STImeMat = ""

                        .STUcesOsn = Konv.ObjVoDec(rwStaNar.Item("UcesOsn"))
                        .STUcesDod = Konv.ObjVoDec(rwStaNar.Item("UcesDod"))
                        .STUcesKol = Konv.ObjVoDec(rwStaNar.Item("UcesKol"))

                        .STAlt_Kolic = 0
                        .STKolic_BO = 0
                        .STKolicOdZal = 0

                        .STCrr = ""
                        .STSifBoja = ""
                        .STSifVelic = ""
                        .STSifra_KatStatus = ""
                        .STOzn_Dekl = ""
                        .STKontrSer = ""

                    End With

                Next rwStaNar

                With BazaNar

                    .Sifra_Nar = bSifra_Nar
                    .Sifra_oe = bSifra_Oe
                    .Broj_Nar = BazaNar.SledenBroj()
                    .Datum_dok = Date.Today.AddDays(1) 'treba da e sutresna
                    .Sifra_Kup = Sifra_Kup
                    .Sifra_Obj = Sifra_Obj
                    .Uces = 0
                    .Rok = 0
                    .Sifra_Pat = ""
                    .DanDokCena = "D"
                    .DanMagCena = "D"
                    .CenaIznos = "N"

                    .Stavki = NewSTNaracki

                    .NajdiSmestiZbirovi(.DanDokCena, .DanMagCena, "")


                    'vo ova mestos procitaj gi nalozite za tekovnoto kupuvac i formiraj go tekstot dole
                    TekstRab = ""

                    ' Lists the source orders of this customer and site, each formatted with the
                    ' unit and source order kind and followed by a space, so the text always ends
                    ' with a space when any source order exists.
                    For Each rwNarID In dtNarID.Select("Sifra_Kup = '" & Sifra_Kup & "' AND Sifra_Obj = '" & Sifra_Obj & "'")

                        Broj_Nar = Konv.ObjVoStr(rwNarID.Item("Broj_Nar"))
                        TekstRab = TekstRab & UnvFormat.OeDokBroj(bSifra_Oe, bSifra_Nar_Orig, Broj_Nar) + " "

                    Next rwNarID

                    .TekstPosle = TekstRab


                    ' Lets the form repaint the messages added for earlier customers before the
                    ' database work starts.
                    Application.DoEvents()

                    ' The save and all source-order links share this transaction, so a saved order
                    ' is committed only together with all of its links.
                    mojaTrans = cn.BeginTransaction
                    Try

                        If .Zacuvaj(GreskiZac, mojaTrans) Then

                            NarID_Orig = .NarID

                            ZacRezult = True
                            'NADJI GI SITE NARACKI KOI ZAVRSUVAAT VO TEKOVNIOT NALOG

                            For Each rwPom In dtNarID.Select("Sifra_Kup = '" & Sifra_Kup & "' AND Sifra_Obj = '" & Sifra_Obj & "'")

                                ' ZacuvajNarRealNar reports its own error and returns False
                                ' instead of throwing, so the first failed link stops this loop
                                ' and leads to the rollback below.
                                NarID_Real = Konv.ObjVoInt(rwPom.Item("NarID"))

                                'tuka treba da se zapise vo dvete tabeli za realizirani narcki

                                If ZacuvajNarRealNar(NarID_Real, NarID_Orig, mojaTrans) = False Then

                                    ZacRezult = False
                                    Exit For

                                End If


                            Next rwPom

                            If ZacRezult = True Then

                                mojaTrans.Commit()
                                TekstPoraki.Text = TekstPoraki.Text & vbCrLf & "Formirana nara~ka: " & UnvFormat.OeDokBroj(.Sifra_oe, .Sifra_Nar, .Broj_Nar)

                                ' Printing runs only after the commit, with the copy count read
                                ' from the form at that moment.
                                bOdg = Konv.TxtVoInt(txtPecati.Text)

                                Call PecatiNarackiPoLok(.Sifra_oe, .Sifra_Nar, .Broj_Nar, .DaliVredn, bOdg)

                            Else

                                mojaTrans.Rollback()
                                TekstPoraki.Text = TekstPoraki.Text & vbCrLf & "Ne e formirana nara~ka"

                            End If
                        Else

                            mojaTrans.Rollback()
                            TekstPoraki.Text = TekstPoraki.Text & vbCrLf & "Ne e formirana nara~ka"

                        End If

                    Catch grEx

                        ' The rollback is wrapped because it can throw once the transaction is
                        ' already finished. The error is shown in the message list and the loop
                        ' goes on with the next customer and site.
                        Try
                            mojaTrans.Rollback()
                        Catch grEx1

                        End Try
                        TekstPoraki.Text = TekstPoraki.Text & vbCrLf & "Ne e formirana nara~ka: " & grEx.Message

                    End Try

                End With

            Next rwNar

        Catch grEx

            ' Orders already committed for earlier customers stay saved; the remaining headers are
            ' not processed.
            MsgBox(grEx.ToString)

        End Try

    End Function

    ''' <summary>
    ''' Reads the locations of a saved order through sp_VratiLokacii and prints the order once per
    ''' location and copy; two locations and 2 copies give four print calls. Any DaliVredn other
    ''' than "N" prints with values.
    ''' </summary>
    Private Function PecatiNarackiPoLok(ByVal Sifra_Oe As String, _
                                        ByVal Sifra_Nar As String, _
                                        ByVal Broj_Nar As String, _
                                        ByVal DaliVredn As String, _
                                        ByVal KolkuKopii As Integer) As Boolean

        Dim cmd As New SqlClient.SqlCommand
        Dim i As Integer
        Dim j As Integer
        Dim bLok(-1) As String

        Dim dr As SqlDataReader

        Dim DaliVredn1 As DaNe

        DaliVredn1 = DaNe.Da

        If DaliVredn = "N" Then

            DaliVredn1 = DaNe.Ne

        End If

        'pri odvoi na direktno pecatenje treba da e da ne

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_VratiLokacii"
            .Parameters.Clear()
            ' The codes are converted to Int16 and Int32 here, so a non-numeric or out-of-range
            ' code throws before the query runs.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(Sifra_Oe)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", Convert.ToInt16(Sifra_Nar)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", Convert.ToInt32(Broj_Nar)))
        End With

        dr = cmd.ExecuteReader

        i = -1

        Do While dr.Read()

            i = i + 1
            ReDim Preserve bLok(i)

            ' A blank location is replaced by "X", so every returned row still gets its own print
            ' run.
            If Konv.ObjVoStr(dr.Item("Lokacija")).Trim <> "" Then

                bLok(i) = Konv.ObjVoStr(dr.Item("Lokacija"))

            Else

                bLok(i) = "X"

            End If


        Loop

        dr.Close()

        Application.DoEvents()

        ' With no rows bLok stays empty and UBound is -1, so nothing prints; a copy count of 0
        ' also prints nothing.
        For i = 0 To UBound(bLok)

            For j = 1 To KolkuKopii

                Call IzvMater.Naracka("P", Sifra_Oe, Sifra_Nar, Broj_Nar, False, bLok(i), DaliVredn1, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)

            Next j

        Next i

    End Function
#End Region

#Region "ZEMI NARACKI"

    ''' <summary>
    ''' Fills the three tables by reference and returns True only after a successful fill; on an
    ''' exception it shows the message and returns False with the tables left unset.
    ''' </summary>
    Private Function ZemiNaracki(ByRef dtNar As DataTable, ByRef dtStaNar As DataTable, ByRef dtNarID As DataTable) As Boolean

        Dim cmd As New SqlClient.SqlCommand
        Dim ds As New DataSet
        Dim da As New SqlClient.SqlDataAdapter

        Dim bSifra_Kup As String
        Dim bSifra_Obj As String

        bSifra_Kup = txtKomint.Text.Trim

        bSifra_Obj = ""
        ' The site filter applies only when a customer is given, and a selection of "" or "0"
        ' leaves the sites unfiltered.
        If bSifra_Kup <> "" AndAlso lstObj.SelektiranaSifra <> "" AndAlso lstObj.SelektiranaSifra <> "0" Then
            bSifra_Obj = lstObj.SelektiranaSifra
        End If

        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniNarackiZaZbirni"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@DatumDo", txtDatumDo.Value))
                ' Empty codes are sent as DBNull rather than as empty strings.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", IIf(bSifra_Nar_Orig = "", System.DBNull.Value, Konv.TxtVoInt16(bSifra_Nar_Orig))))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(bSifra_Kup = "", System.DBNull.Value, bSifra_Kup)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", IIf(bSifra_Obj = "", System.DBNull.Value, Konv.TxtVoInt16(bSifra_Obj))))

            End With

            da.SelectCommand = cmd
            da.Fill(ds)

            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then


                ' The procedure must return its result sets in this order: items, headers per
                ' customer and site, then source order ids. With fewer than three sets these lines
                ' throw, the catch reports it and the function returns False.
                dtNarID = ds.Tables(2)
                dtNar = ds.Tables(1)
                dtStaNar = ds.Tables(0)
                ZemiNaracki = True

            End If

        Catch grEx As Exception

            MsgBox(grEx.ToString)

        End Try
    End Function


#End Region

#Region "ZAPISUVANJE NAR-REALNAR"

    ''' <summary>
    ''' Runs sp_ZacuvajNarRealNar inside the caller's transaction with Realiziran "D"; returns True
    ''' only after ExecuteNonQuery completes, otherwise shows the error and returns False so the
    ''' caller rolls back.
    ''' </summary>
    Private Function ZacuvajNarRealNar(ByVal NarID_Orig As Integer, _
                                       ByVal NarID_Real As Integer, _
                                       ByVal mojaTrans As SqlTransaction) As Boolean

        Dim cmd As New SqlClient.SqlCommand
        Dim ds As New DataSet
        Dim da As New SqlClient.SqlDataAdapter


        Try
            With cmd
                .Connection = cn
                ' SqlClient refuses a command on a connection with an open local transaction
                ' unless the command is enlisted in it, so this line is required.
                .Transaction = mojaTrans
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZacuvajNarRealNar"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@NarID_Orig", NarID_Orig))
                .Parameters.Add(New SqlClient.SqlParameter("@NarID_Real", NarID_Real))
                .Parameters.Add(New SqlClient.SqlParameter("@Realiziran", "D"))
                .ExecuteNonQuery()

                ZacuvajNarRealNar = True


            End With

        Catch grEx As Exception

            MsgBox(grEx.ToString)

        End Try

    End Function
#End Region

    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated

        Dim bKom As String = txtKomint.Text.Trim

        ' Re-entering the same code keeps the list and its selection; emptying the field clears
        ' the list and resets the remembered code.
        If bBeseKom <> bKom Then

            lstObj.BrisiCelaLista()

            If bKom <> "" Then
                Call UnvKomObj.KomObjZemi(bKom, lstObj)
                bBeseKom = txtKomint.Text.Trim
            Else
                bBeseKom = ""
            End If
        End If
    End Sub


End Class
