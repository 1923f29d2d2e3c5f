' Generates the count lists for an existing, still-open inventory of the unit in txtSifOE.
' IzvrsiObrabotka runs CistoKnizi, which checks the header in MojPopis and then calls ZemiZaliha
' and PopolniBazaLPopis in that order. PopolniBazaLPopis reads the rows in the global temporary
' table ##TmpZal, filters them, can scale their quantities to a target value, cuts them into
' numbered lists and saves each list. BrisiTmp then drops ##TmpZal. The radio groups built in
' NacrtajEkran choose the stock procedure, the price mode, whether quantities are carried and
' which articles are kept. Progress and errors are appended to TekstPoraki.
Option Strict On
Option Explicit On
Imports System.Data.SqlClient

Public Class ObrGenPopis

    Private GreskaProv As New ErrorProvider
    Private lblSifOE As New Label
    Private lblImeOE As New Label
    Private lblDatum As New Label
    Private WithEvents txtSifOE As New TugaSifra("OrgEd", 3, lblImeOE, GreskaProv)
    Private WithEvents txtDatum As New DatumTextBox
    Private grboxZal As New GroupBox
    Private grboxCeni As New GroupBox
    Private grboxKolic As New GroupBox
    Private grboxKoi As New GroupBox
    Private lblDatSost As New Label
    Private txtDatSost As New DatumTextBox
    Private WithEvents btnTekZal As New OpstRadioButton
    Private WithEvents btnZalDat As New OpstRadioButton
    Private WithEvents btnTekCena As New OpstRadioButton
    Private WithEvents btnCenaDat As New OpstRadioButton
    Private WithEvents btnSoKolic As New OpstRadioButton
    Private WithEvents btnBezKolic As New OpstRadioButton
    Private WithEvents btnSiteArt As New OpstRadioButton
    Private WithEvents btnArtSoZal As New OpstRadioButton
    Private WithEvents btnArtSoPozZal As New OpstRadioButton
    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Private lblArtVoLPop As New Label
    Private WithEvents txtArtVoLPop As New NumTextBox("+")
    Private lblPocDatVlez As New Label
    Private lblSumaPopis As New Label
    Private lblTipDok As New Label
    Private txtPocDatVlez As New DatumTextBox
    Private txtSumaPopis As New NumTextBox("0+")
    Private lstTipDokVlez As New OpstChkListBox
    Private sqlTrans As SqlTransaction
    Private tekReader As SqlDataReader
    Private iGreska As Integer
    Private sCmdAzur As String
    ''' <summary>
    ''' Header of the inventory being listed. CistoKnizi resets it with Odnovo and sets Datum and
    ''' Sifra_OE before it reads IDPopis, Zatvoren and Celosen from it.
    ''' </summary>
    Private MojPopis As New BazaPopis

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()
    End Sub
    Protected Overrides Function ImeObrabotka() As String
        Return "GENERIRAWE POPISNI LISTI"
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Builds the left panel (unit, date, articles per list, ordering, and the stock, quantity and
    ''' article-filter groups) and the right panel (target sum, start date, document types and the
    ''' price group).
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-rpopis", 380, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)
        DodOpcSoKey = True
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.2)
        DodPoleOpisMe("p-OE", 3, lblSifOE, txtSifOE, lblImeOE, 30)
        DodPoleMe("m-datpopis", 8, lblDatum, txtDatum)
        DodPoleMe("m-brartvolpop", 3, lblArtVoLPop, txtArtVoLPop)
        DodPoleMe("p-podr", 15, lblPodr, lstPodr)
        ZavrsiNovBezGroup()

        NovGroupRadio(grboxZal, pnlLev, "opcii")

        DodPoleRadio("tekzal", btnTekZal)
        btnTekZal.Checked = True

        DodPoleRadio("zalnadat", btnZalDat)

        DodPole("datum", 8, lblDatSost, txtDatSost)
        ' Shrinking the label and moving the box left by the same 85 keeps the gap between them
        ' unchanged while pulling the pair inward.
        lblDatSost.Width -= 85
        txtDatSost.Left -= 85

        ZavrsiGroupRadio(190)

        NovGroupRadio(grboxKolic, pnlLev, "priv-vnes")
        DodPoleRadio("m-sokolic", btnSoKolic)

        DodPoleRadio("m-bezkolic", btnBezKolic)

        ' When TekParam.SifAvtoDel is "D", lists default to no quantities. DrugoLoad uses the same
        ' setting to default the order to by location.
        If TekParam.SifAvtoDel = "D" Then
            btnBezKolic.Checked = True
        Else

            btnSoKolic.Checked = True
        End If
        ZavrsiGroupRadio(150)

        NovGroupRadio(grboxKoi, pnlLev, "p-koi_art")

        DodPoleRadio("p-site", btnSiteArt)

        DodPoleRadio("p-nenula", btnArtSoZal)

        DodPoleRadio("p-poz", btnArtSoPozZal)
        ' Articles with nonzero book stock are the default filter.
        btnArtSoZal.Checked = True
        ZavrsiGroupRadio(190)

        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleMe("m-iznpop", 8, lblSumaPopis, txtSumaPopis)

        NadoluTekMe(0.1)
        DodPoleMe("m-pocdatvl", 8, lblPocDatVlez, txtPocDatVlez)
        DodPoleMe("meni-TD", 16, lblTipDok, lstTipDokVlez)

        ZavrsiNovBezGroup()

        NovGroupRadio(grboxCeni, pnlDesen, "meni-cena")

        DodPoleRadio("tekcena", btnTekCena)
        btnTekCena.Checked = True
        DodPoleRadio("cenanadat", btnCenaDat)
        ZavrsiGroupRadio(190)



        DefContainer()

    End Sub


    ''' <summary>
    ''' txtDatSost starts disabled because btnTekZal is checked by default. The unit and date are
    ''' prefilled from the most recent header returned by BazaPopis.NajdiPoslPopis, and 200 articles
    ''' per list is the starting value.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Top += 65
        TekstPoraki.Height -= 60
        txtDatSost.Enabled = False

        TekstPoraki.Font = New Font(fontTekNum, 9)
        txtArtVoLPop.Text = "200"

        Dim poslpopis As ZaglPopis
        poslpopis = BazaPopis.NajdiPoslPopis(cn)
        txtSifOE.Text = Convert.ToString(poslpopis.Sifra_OE)
        txtDatum.Value = poslpopis.Datum

        lstTipDokVlez.Height = 150
        lstTipDokVlez.Width = 200
        lstTipDokVlez.PopolniLista("TipDok")

        grboxKoi.Width += 50
        grboxKolic.Width += 50
        grboxCeni.Top += 100

        ' Entry order matters: index 0 orders by article and index 1 by location, and
        ' PopolniBazaLPopis chooses its SQL from that index.
        Dim arlFak As New ArrayList
        lstPodr.Font = New Font(fontTekNum, 9)
        With arlFak
            .Add(New ArrListBox(resTek.GetStrRob("p-po_art"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-po_lok"), ""))
        End With
        With lstPodr
            .DataSource = arlFak
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
            If (TekParam.SifAvtoDel = "D") Then
                .SelectedIndex = 1
            End If

        End With
        Me.ActiveControl = txtSifOE
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 610
    End Function

    Protected Overrides Sub IzvrsiObrabotka()
        CistoKnizi()
        Me.ActiveControl = cmdKraj
    End Sub

    ''' <summary>
    ''' Runs the checks first: a unit is entered, an inventory header exists for the date and unit,
    ''' and it is not closed. It then refuses to continue if lists already exist, and only after
    ''' that stages stock and writes the lists.
    ''' </summary>
    Private Sub CistoKnizi()
        Dim reader As SqlDataReader
        Dim pCmd As SqlCommand
        Dim Gr As Greski

        ' The button is disabled before any check, and none of the exits below turn it back on.
        cmdObrabotka.Enabled = False
        If txtSifOE.Text.Trim = "" Then
            TekstPoraki.Text = resTek.GetStrRob("nevneseno") & " " & resTek.GetStrRob("p-OE")
            Exit Sub
        End If
        Try
            With MojPopis
                .Odnovo()
                .Datum = txtDatum.Value
                .Sifra_OE = txtSifOE.Text
                ' An IDPopis below 1 is treated as no inventory found for that date and unit.
                If .IDPopis < 1 Then
                    TekstPoraki.Text = resTek.GetStrRob("nemapopis")
                    Exit Sub
                End If
                If .Zatvoren = "D" Then
                    TekstPoraki.Text = resTek.GetStrRob("zatvpopis")
                    Exit Sub
                End If
            End With

            pCmd = New SqlCommand
            With pCmd
                .Connection = cn
                .CommandType = CommandType.Text
                ' Any existing LPopis row for this inventory stops the run, so this path never
                ' adds a second set of lists to the same IDPopis.
                .CommandText = "SELECT Count(*) FROM LPopis WHERE IDPopis = " & _
                        MojPopis.IDPopis.ToString
                reader = .ExecuteReader
            End With
            If reader.Read Then
                If Konv.ObjVoInt(reader(0)) > 0 Then
                    TekstPoraki.Text = resTek.GetStrRob("postoilpop")
                    reader.Close()
                    Exit Sub
                End If
            End If
            reader.Close()

            ' ZemiZaliha must run first, because PopolniBazaLPopis reads the rows it leaves in
            ' ##TmpZal.
            If Not ZemiZaliha() Then
                TekstPoraki.Text += resTek.GetStrRob("greszal") & vbCrLf
                TekstPoraki.BackColor = Color.Red
                TekstPoraki.ForeColor = Color.Black
                Exit Sub
            End If
            If Not PopolniBazaLPopis() Then
                TekstPoraki.BackColor = Color.Red
                TekstPoraki.ForeColor = Color.Black
                TekstPoraki.Text += resTek.GetStrRob("neuspesno")
            Else
                TekstPoraki.Text = resTek.GetStrRob("uspesno")
                TekstPoraki.ResetBackColor()
            End If
            ' Reached only when no exception was thrown. After an exception ##TmpZal is not
            ' dropped here.
            BrisiTmp()
        Catch ex As Exception
            TekstPoraki.BackColor = Color.Red
            TekstPoraki.ForeColor = Color.Black
            TekstPoraki.Text += resTek.GetStrRob("neuspesno") & vbCrLf & ex.Message

        End Try
    End Sub

    ''' <summary>
    ''' A ## table is global in SQL Server, so it lives until it is dropped or the session that
    ''' created it ends.
    ''' </summary>
    Private Sub BrisiTmp()
        Dim Cmd As New SqlCommand
        With Cmd
            .Connection = cn
            .CommandType = CommandType.Text
            .CommandText = "DROP TABLE ##TmpZal"
            .ExecuteNonQuery()
        End With
    End Sub

    ''' <summary>
    ''' Runs one of two stored procedures with a 500-second timeout. Current stock gets only the
    ''' unit, Celosen and the fixed "D" flag. Stock on a date also gets txtDatSost and the
    ''' price-on-date flag, "D" when btnCenaDat is checked and "N" otherwise.
    ''' </summary>
    Private Function ZemiZaliha() As Boolean
        Dim VoRealOE As String = "D"
        Dim PresCena As String = "N"
        If btnCenaDat.Checked Then
            PresCena = "D"
        End If
        Dim Cmd As New SqlCommand
        With Cmd
            .Connection = cn
            .CommandTimeout = 500
            .Transaction = sqlTrans
            .CommandType = CommandType.StoredProcedure

            If btnTekZal.Checked = True Then
                .CommandText = "sp_Citaj_TekZaliha"
                .Parameters.Clear()
                ' Convert.ToInt16 throws on a non-numeric code or one above 32767. The exception
                ' reaches the Catch in CistoKnizi.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(txtSifOE.Text)))
                .Parameters.Add(New SqlParameter("@Celosen", MojPopis.Celosen))
                .Parameters.Add(New SqlParameter("@DanCenaOE", VoRealOE))
            Else
                .CommandText = "sp_Citaj_ZalihaNaDat"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(txtSifOE.Text)))
                .Parameters.Add(New SqlParameter("@Celosen", MojPopis.Celosen))
                .Parameters.Add(New SqlParameter("@DanCenaOE", VoRealOE))
                .Parameters.Add(New SqlParameter("@Datum", txtDatSost.Value))
                .Parameters.Add(New SqlParameter("@CenaNaDat", PresCena))
            End If
            ' The result is always True. A failure shows up only as an exception.
            .ExecuteNonQuery()
        End With
        TekstPoraki.Text += resTek.GetStrRob("formtabl") & " 2" & vbCrLf
        ' DoEvents lets the appended message paint before the long step that follows.
        System.Windows.Forms.Application.DoEvents()
        Return True
    End Function

    ''' <summary>
    ''' Reads the staged rows into ArrF, cuts ArrF into chunks of BrLista and saves each chunk as a
    ''' BazaLPopis numbered from 1. Returns False when a save fails or throws.
    ''' </summary>
    Private Function PopolniBazaLPopis() As Boolean
        Dim strOdbrTD As String
        Dim ArrPom() As LPopis
        Dim ArrL() As LPopis
        Dim ArrF() As LPopis
        Dim Popolna As Boolean = False
        Dim BrLista As Integer
        Dim Reader As SqlDataReader
        Dim CmdL As SqlCommand
        Dim nPom As Integer
        Dim nPrv As Integer
        Dim nVo As Integer
        Dim nBroenje As Integer
        Dim nB As Integer
        Dim Vkupno As Decimal
        Dim Debug As String = ""
        Dim arlL As BazaLPopis()
        BrLista = Konv.TxtVoInt(txtArtVoLPop.Text)
        ' A blank, zero or negative entry falls back to 200 articles per list.
        If BrLista < 1 Then BrLista = 200

        Dim decSumaPopis As Decimal = Konv.TxtVoDec(txtSumaPopis.Text)
        CmdL = New SqlCommand
        ' sp_VlezKol runs only when a target sum is given. It covers txtPocDatVlez up to the
        ' inventory date.
        If decSumaPopis > 0 Then

            Dim strTipDok As String = lstTipDokVlez.DajCekirani
            With CmdL
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_VlezKol"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", txtSifOE.Text))
                .Parameters.Add(New SqlParameter("@Datum_Od", txtPocDatVlez.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatum.Value))
                ' With no document type checked, NULL is passed instead of an empty list.
                .Parameters.Add(New SqlParameter("@TipDokVlez", IIf(strTipDok = "", DBNull.Value, strTipDok)))
                .ExecuteNonQuery()

            End With
        End If
        ' nVo is the index of the last filled slot. ArrF starts with 401 slots (0..400).
        nVo = -1
        nBroenje = 400
        ReDim ArrF(nBroenje)
        With CmdL
            .Connection = cn
            .CommandTimeout = 500
            .CommandType = CommandType.Text
            nPrv = lstPodr.SelectedIndex
            ' The selected entry decides the order, and it stays selected to show the choice.
            If nPrv >= 0 Then lstPodr.SetSelected(nPrv, True)
            ' Index 1 is the second list entry (by location), which joins KatArt to order by
            ' Lokacija. Any other index orders by article code.
            If nPrv = 1 Then
                .CommandText = "SELECT T.* FROM ##TmpZal T INNER JOIN KatArt K ON T.Sifra_Art=K.Sifra_Art ORDER BY K.Lokacija, T.Sifra_Art"
            Else
                .CommandText = "SELECT * FROM ##TmpZal ORDER BY Sifra_Art"
            End If
            Reader = .ExecuteReader

        End With
        Do While Reader.Read
            Vkupno = Konv.ObjVoDec(Reader("KnigSost"))
            ' The filter keeps nonzero stock, positive stock, or every row, depending on the
            ' selected radio button.
            If (btnArtSoZal.Checked And Vkupno <> 0) Or _
                (btnArtSoPozZal.Checked And Vkupno > 0) _
                Or btnSiteArt.Checked Then
                ' Negative stock, or the no-quantity option, writes 0. Price and Vlez are still
                ' copied.
                If Vkupno < 0 Or btnBezKolic.Checked Then Vkupno = 0
                nVo += 1
                ' The array grows by 400 slots whenever the next index passes the current upper
                ' bound.
                If nVo > nBroenje Then
                    nBroenje += 400
                    ReDim Preserve ArrF(nBroenje)
                End If
                ArrF(nVo).Sifra_Art = Konv.ObjVoStr(Reader("Sifra_Art"))
                ArrF(nVo).Kolicina = Vkupno
                ArrF(nVo).Cena = Konv.ObjVoDec(Reader("Cena"))
                ArrF(nVo).KolZaliha = Konv.ObjVoDec(Reader("Vlez"))
            End If
        Loop
        Reader.Close()
        ' Trims to the rows used. With no rows the array becomes empty (upper bound -1), no list
        ' is saved, and the function still returns True.
        nBroenje = nVo
        ReDim Preserve ArrF(nBroenje)
        ' Scales quantities so the list value approaches the target. For example, with target 1000
        ' and a capped total of 400, the factor is 2.5.
        If decSumaPopis > 0 Then
            Dim decSumMal, VkupnaVred, GlobMnoz As Decimal
            VkupnaVred = 0
            For nVo = 0 To nBroenje
                ' Each quantity is first capped at the Vlez value read for that row.
                If ArrF(nVo).Kolicina > ArrF(nVo).KolZaliha Then
                    ArrF(nVo).Kolicina = ArrF(nVo).KolZaliha
                End If
                VkupnaVred += ArrF(nVo).Kolicina * ArrF(nVo).Cena
            Next
            ' With a total of zero or less the quantities are left unscaled, which avoids dividing
            ' by zero.
            If VkupnaVred > 0 Then
                GlobMnoz = decSumaPopis / VkupnaVred
                For nVo = 0 To nBroenje
                    ' Math.Round on a Decimal rounds halves to even. At factor 2.5, quantity 3
                    ' gives 7.5, which becomes 8, and quantity 1 gives 2.5, which becomes 2.
                    ArrF(nVo).Kolicina = Math.Round(ArrF(nVo).Kolicina * GlobMnoz, 0)
                Next
            End If
            ' Compacts the array to rows whose scaled quantity is above 0, and keeps their order.
            nPrv = -1
            ReDim ArrPom(nBroenje)
            For nVo = 0 To nBroenje
                If ArrF(nVo).Kolicina > 0 Then
                    nPrv += 1
                    ArrPom(nPrv) = ArrF(nVo)
                End If
            Next
            If nPrv < nBroenje Then
                ReDim Preserve ArrPom(nPrv)
                ReDim ArrF(nPrv)
                Array.Copy(ArrPom, ArrF, nPrv + 1)
                nBroenje = nPrv
            End If

        End If
        'Konvertiranje na Lists od BazaLPopis
        Dim brojLL As Integer = Convert.ToInt32(nBroenje / BrLista)
        ' Convert.ToInt32 rounds to nearest, which is never below the floor, so the array has
        ' enough slots. For example, 450 rows (nBroenje 449) at 200 per list gives 449/200 =
        ' 2.245, rounded to 2, so there are 3 slots.
        ReDim arlL(brojLL)
        nPrv = -1
        ' With 450 rows and 200 per list, chunks start at 0, 200 and 400.
        For nVo = 0 To nBroenje Step BrLista
            nPom = BrLista
            ' The last chunk takes only what remains. At nVo 400 with nBroenje 449 that is 50
            ' rows.
            If nBroenje - nVo + 1 < nPom Then nPom = nBroenje - nVo + 1
            ReDim ArrL(nPom - 1)
            Array.Copy(ArrF, nVo, ArrL, 0, nPom)
            nPrv += 1
            arlL(nPrv) = New BazaLPopis

            With arlL(nPrv)
                .Datum = txtDatum.Value
                .Sifra_OE = txtSifOE.Text
                .BrojLista = nPrv + 1
                .StavkiLPopis = ArrL
            End With
        Next
        ' Trims the list array to the chunks actually built.
        brojLL = nPrv
        ReDim Preserve arlL(brojLL)


        Try
            For nVo = 0 To UBound(arlL)
                With arlL(nVo)
                    Dim Gr As Greski
                    ' On a failed save, Exit Function returns the default False. Lists saved
                    ' before the failing one are not undone here.
                    If Not .Zacuvaj(Gr) Then
                        TekstPoraki.Text += resTek.GetStrRob("gresvnes") & vbCrLf
                        TekstPoraki.BackColor = Color.Red
                        TekstPoraki.ForeColor = Color.Black
                        Exit Function
                    End If
                End With
            Next
        Catch ex As Exception
            TekstPoraki.Text += ex.Message & vbCrLf
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Keeps stock and price paired. Current stock selects current price and disables txtDatSost.
    ''' Stock on a date selects price on that date and enables txtDatSost.
    ''' </summary>
    Private Sub btnTekZal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTekZal.CheckedChanged
        If Not btnTekZal.Checked Then
            btnTekCena.Checked = False
            btnCenaDat.Checked = True
            txtDatSost.Enabled = True
        Else
            btnTekCena.Checked = True
            btnCenaDat.Checked = False
            txtDatSost.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Resource keys for the left-hand menu entries.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim strMenik() As String = {"a-lpopis", "a-art_popis", "a-art_vo_popis", "a-lista_popis", _
                        "a-sostart", "a-tekzal", "a-kartart"}
        Return strMenik

    End Function


    ''' <summary>
    ''' F11 calls RasiriForma.
    ''' </summary>
    Private Sub ObrGenPopis_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F11 Then
            RasiriForma()
        End If
    End Sub
End Class
