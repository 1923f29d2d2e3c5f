''' <summary>
''' Moves counted inventory quantities from one organisational unit's stock count into a second
''' unit's, as a pair of count sheets both numbered 999. CistoKnizi drives the run: it checks that
''' both counts exist and are open for the chosen date, reads the first unit's count lines and
''' confirms the second unit has none, and reads both units' stock. Raspredeli then writes the
''' quantity to move into a new Popis2 column, and ZacuvajPopisnaLista saves it. The three radio
''' buttons choose the rule Raspredeli applies, progress and errors are appended to TekstPoraki as
''' each step runs, and any step returning False stops the chain.
''' </summary>
Public Class ObrRasprPopis

    Public Sub New(AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Override ObrOpst Funkcii ----------------------------------------"

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Function DaliMozePak() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-rpopis", 430, fontTekNum, 9, 880)

        SetirajParamForma(TipoviMaski.Gusta)

        'Izgled na forma
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.2)

        DodPoleOpisMe("p-OE", 3, lblSifOE, txtSifOE, lblImeOE, 30)
        DodPoleMe("m-datpopis", 8, lblDatum, txtDatum)
        DodPoleMe("zalnadat", 8, lblDatZal, txtDatZal)
        ' When this box is checked, ZemiZaliha sends txtDatZal as the stock date; otherwise no
        ' date is passed to the stock procedure.
        DodPoleMeDesno("po-zal-nadat", 1, lblCh, chZalNaDat)
        lblCh.Height += 10
        NadoluTekMe(0.2)
        DodPoleOpisMe("raspr-vo-org", 3, lblSifVtora, txtVtora, lblImeVtora, 30)

        ZavrsiNovBezGroup()

        ' The three options are read only in ZemiPopis and Raspredeli and choose how each counted
        ' quantity is split between the two units.
        NovGroupRadio(grboxKako, pnlLev, "opcii")
        DodPoleRadio("naj-tocno-osnovna", btnTocnaPrvata)
        DodPoleRadio("naj-tocno-druga", btnTocnaVtorata)
        DodPoleRadio("m-samovtora", btnSamoVtorata)
        ZavrsiGroupRadio(190)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()

        TekstPoraki.Font = New Font(fontTekNum, 9)
        ' Prefills the unit and both dates from the count that BazaPopis.NajdiPoslPopis returns,
        ' so the stock date starts equal to the count date.
        Dim KPopis As ZaglPopis = BazaPopis.NajdiPoslPopis(cn)
        txtSifOE.Text = Convert.ToString(KPopis.Sifra_OE)
        txtDatum.Value = KPopis.Datum
        txtDatZal.Value = KPopis.Datum

        With chZalNaDat
            .Left -= 90
        End With
        With lblCh
            .Width -= 40
            .Left -= 55
        End With
        With grboxKako
            .Width += 100
        End With
        With btnTocnaPrvata
            .Width += 100
        End With
        With btnTocnaVtorata
            .Width += 100
        End With
        With btnSamoVtorata
            .Width += 100
        End With

        ' The first rule is the default, so Raspredeli always has one branch selected.
        btnTocnaPrvata.Checked = True

        Me.ActiveControl = txtSifOE
    End Sub

    Protected Overrides Function TocnaVisina() As Integer

        Return 510
    End Function

    Protected Overrides Sub IzvrsiObrabotka()

        ' Disabling the button stops a second run from starting while this one works; it is
        ' enabled again only on failure, so after a successful run the same sheets cannot be saved
        ' twice from this form.
        cmdObrabotka.Enabled = False
        Dim Uspeh As Boolean

        Uspeh = CistoKnizi()

        If Not Uspeh Then cmdObrabotka.Enabled = True
        Me.ActiveControl = cmdKraj
    End Sub

#End Region

    'Default Array-a na pozicii na kopcinja za LEVO meni.
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-lpopis", "a-od-scanpal", "a-art_popis", "a-art_vo_popis", _
                                "a-lista_popis", "a-sostart", "a-tekzal", "a-kartart"}
    End Function


    ''' <summary>
    ''' Sets the date and unit on the object, then reads back IDPopis and Zatvoren; a missing count
    ''' (IDPopis below 1) or a closed one ("D") is refused and replaces the message text rather than
    ''' appending to it.
    ''' </summary>
    Private Function ProvPopis(wPopis As BazaPopis, wDat As Date, wOe As String) As Boolean
        With wPopis
            .Datum = wDat
            .Sifra_OE = wOe
            If .IDPopis < 1 Then
                TekstPoraki.Text = resTek.GetStrRob("nemapopis") & " " & .Sifra_OE
                Return False
            ElseIf .Zatvoren = "D" Then
                TekstPoraki.Text = resTek.GetStrRob("zatvpopis") & " " & .Sifra_OE
                Return False
            End If
        End With
        Return True
    End Function


    ''' <summary>
    ''' Reads the count lines of MojPopis into dsPopis through sp_Citaj_PopisVk_Sel; Prv marks the
    ''' first unit, which alone may get the extra unit filter below.
    ''' </summary>
    Private Function ZemiPopis(MojPopis As BazaPopis, ByRef dsPopis As DataSet, Prv As Boolean) As Boolean

        Dim objCommand As New SqlClient.SqlCommand
        Dim objAdapter As SqlClient.SqlDataAdapter
        Try

            With objCommand
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutPogolem
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Citaj_PopisVk_Sel"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@IDPopis", MojPopis.IDPopis))

                If btnSamoVtorata.Checked Then
                    ' The extra @Sifra_OE1 parameter is sent only in the only-second mode, only
                    ' for the first unit, and only when Celosen is not "N".
                    If Prv AndAlso MojPopis.Celosen <> "N" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE1", txtSifOE.Text))
                    End If
                End If

                objAdapter = New SqlClient.SqlDataAdapter
                objAdapter.SelectCommand = objCommand
                ' The table is named after the procedure, but callers always use Tables(0).
                objAdapter.Fill(dsPopis, .CommandText)

                With TekstPoraki
                    .Text &= "Prevzedov popis " & MojPopis.Sifra_OE.ToString & " (" & dsPopis.Tables(0).Rows.Count & " zapisi)" & vbCrLf
                    ' DoEvents lets the message box repaint between the long-running reads.
                    Application.DoEvents()
                End With
            End With
        Catch ex As Exception
            Neuspeh(resTek.GetStrRob("greslisti") & " " & MojPopis.Sifra_OE.ToString)
            Return False
        End Try

        Return True
    End Function


    ''' <summary>
    ''' Reads the stock of MojPopis's unit through sp_Citaj_TekZaliha_Sel; Raspredeli takes the Vlez
    ''' and Izlez columns per Sifra_Art from it.
    ''' </summary>
    Private Function ZemiZaliha(MojPopis As BazaPopis, ByRef dsZaliha As DataSet) As Boolean
        Dim objCommand As New SqlClient.SqlCommand
        Dim objAdapter As SqlClient.SqlDataAdapter

        Try
            With objCommand
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutPogolem
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Citaj_TekZaliha_Sel"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", MojPopis.Sifra_OE))
                If chZalNaDat.Checked Then .Parameters.Add(New SqlClient.SqlParameter("@Datum", txtDatZal.Value))
                objAdapter = New SqlClient.SqlDataAdapter
                objAdapter.SelectCommand = objCommand
                objAdapter.Fill(dsZaliha, .CommandText)

                With TekstPoraki
                    .Text &= "Prevzedov zaliha " & MojPopis.Sifra_OE.ToString & " (" & dsZaliha.Tables(0).Rows.Count & " zapisi)" & vbCrLf
                    Application.DoEvents()
                End With
            End With
        Catch ex As Exception
            Neuspeh(resTek.GetStrRob("greszal") & " " & MojPopis.Sifra_OE.ToString)
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' For each count line of the first unit, works out stock as Vlez minus Izlez in each unit (0
    ''' when the article is absent) and stores in Popis2 the quantity that goes to the second unit.
    ''' </summary>
    Private Function Raspredeli(dsPopis1 As DataSet, dsZaliha1 As DataSet, dsZaliha2 As DataSet) As Boolean
        ' Vo ovaa procedura ne se vrakja NULL vo poleto Popis2, tuku 0.00.
        Dim tblZalihaPrv As DataTable = dsZaliha1.Tables(0)
        Dim tblZalihaVtor As DataTable = dsZaliha2.Tables(0)
        Dim tblPopisPrv As DataTable

        Dim PopisInt As Integer
        Dim KlucStrukt(0) As DataColumn

        Dim drPopis As DataRow
        Dim drZal As DataRow
        Dim sSifArt As String
        Dim KolNum, KolINum, KolVoPopis, StaraKol As Decimal
        Dim Vl, Izl As Decimal
        Dim VlV, IzlV As Decimal

        Dim KrajPop As Integer

        tblPopisPrv = dsPopis1.Tables(0)
        Dim colPopisUIDInt As New DataColumn("Popis2")
        tblPopisPrv.Columns.Add(colPopisUIDInt)

        With tblZalihaPrv
            KlucStrukt(0) = .Columns("Sifra_Art")
            ' Keying both stock tables on Sifra_Art lets Rows.Find look up each counted article
            ' directly.
            .PrimaryKey = KlucStrukt
        End With

        With tblZalihaVtor
            ReDim KlucStrukt(0)
            KlucStrukt(0) = .Columns("Sifra_Art")
            .PrimaryKey = KlucStrukt
        End With

        KrajPop = tblPopisPrv.Rows.Count
        For PopisInt = 0 To KrajPop - 1
            drPopis = tblPopisPrv.Rows(PopisInt)
            sSifArt = drPopis("Sifra_Art").ToString
            KolNum = ObjVoDec(drPopis("Popis"))
            Vl = 0
            Izl = 0
            KolINum = 0
            IzlV = 0
            VlV = 0

            'Prv baraj dali imas Ovaa Sifra_Art vo PrvaOE
            drZal = tblZalihaPrv.Rows.Find(sSifArt)
            If Not drZal Is Nothing Then
                Vl = ObjVoDec(drZal("Vlez"))
                Izl = ObjVoDec(drZal("Izlez"))
                StaraKol = Vl - Izl
            Else
                StaraKol = 0
            End If

            'Potoa baraj dali imas Ovaa Sifra_Art vo VtoraOE
            drZal = tblZalihaVtor.Rows.Find(sSifArt)
            If Not drZal Is Nothing Then
                VlV = ObjVoDec(drZal("Vlez"))
                IzlV = ObjVoDec(drZal("Izlez"))
                KolINum = VlV - IzlV
            Else
                KolINum = 0
            End If

            ' First-unit rule: the first unit keeps up to its own stock and only the excess moves,
            ' and nothing moves when the second unit has no movement for the article. Example:
            ' count 10, first stock 6, second has movement, so Popis2 is 4.
            If btnTocnaPrvata.Checked Then
                If KolNum <= StaraKol Then
                    KolVoPopis = 0
                ElseIf VlV = 0 AndAlso IzlV = 0 Then
                    KolVoPopis = 0
                ElseIf StaraKol > 0 Then
                    KolVoPopis = KolNum - StaraKol
                Else
                    KolVoPopis = KolNum
                End If
            ElseIf btnTocnaVtorata.Checked Then
                If KolNum <= KolINum Then
                    KolVoPopis = KolNum
                ElseIf Vl = 0 AndAlso Izl = 0 Then
                    KolVoPopis = KolNum
                ElseIf KolINum > 0 Then
                    KolVoPopis = KolINum
                Else
                    KolVoPopis = 0
                End If
            ElseIf btnSamoVtorata.Checked Then
                KolVoPopis = KolNum - StaraKol
            End If

            drPopis("Popis2") = KolVoPopis
        Next
        Return True
    End Function

    ''' <summary>
    ''' Saves two sheets numbered 999: the second unit gets each nonzero Popis2 quantity and the
    ''' first unit gets the same articles with the sign reversed, so the two sheets cancel across
    ''' the units.
    ''' </summary>
    Private Function ZacuvajPopisnaLista(MojPopis1 As BazaPopis, MojPopis2 As BazaPopis, dsPopis1 As DataSet) As Boolean
        ' Vo dsPopis1 se popishani artiklite na posakuvanata/ciljnata OE (od dvete OE)

        Dim LPopis1, LPopis2 As LPopis()
        Dim iLP As Integer = 999
        Dim LPo As Integer

        ' If a sheet 999 already exists in either count, nothing is saved.
        If VekePostoi(MojPopis1, iLP) Then
            Return False
        ElseIf VekePostoi(MojPopis2, iLP) Then
            Return False
        End If

        NapolniLPopis(dsPopis1.Tables(0), LPopis2)

        ' LPopis2 is Nothing only when the table is Nothing; with no nonzero rows it is an empty
        ' array, and the copy and negation run over zero items.
        If LPopis2 Is Nothing = False Then
            ReDim LPopis1(UBound(LPopis2))
            Array.Copy(LPopis2, LPopis1, UBound(LPopis2) + 1)
            For LPo = 0 To UBound(LPopis1)
                LPopis1(LPo).Kolicina = -LPopis1(LPo).Kolicina
            Next
        End If

        Dim MPLista2 As New BazaLPopis
        With MPLista2
            .Datum = MojPopis2.Datum
            .Sifra_OE = MojPopis2.Sifra_OE
            .BrojLista = iLP
            .StavkiLPopis = LPopis2
        End With

        Dim MPLista1 As New BazaLPopis
        With MPLista1
            .Datum = MojPopis1.Datum
            .Sifra_OE = MojPopis1.Sifra_OE
            .BrojLista = iLP
            .StavkiLPopis = LPopis1
        End With

        Try
            ' The second unit is saved first so that, if the first unit's save fails, the handler
            ' below can remove it.
            ZacuvajPLista(MPLista2)
            ZacuvajPLista(MPLista1)
        Catch ex As Exception
            ' The second unit's sheet, if it was saved, is deleted again, so that unit does not keep
            ' its half of the move without the first unit's.
            Dim GrBr As Greski
            Try
                If MPLista2.SostObj = SostDataObj.DefiniranOdBaza Then MPLista2.Brisi(GrBr)
            Catch ex1 As Exception
            End Try
            MsgBox(ex.Message)
            Neuspeh("Greska pri zacuvuvanje na popisnite listi")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Sets the count ID and sheet number on a new BazaLPopis and treats the sheet as present when
    ''' the object then reports itself as defined from the database.
    ''' </summary>
    Private Function VekePostoi(MojPopis As BazaPopis, iLP As Integer) As Boolean
        Dim PL As New BazaLPopis

        With PL
            .IDPopis = MojPopis.IDPopis
            .BrojLista = iLP
            If .SostObj = SostDataObj.DefiniranOdBaza Then
                Neuspeh("Veke postoi popisnata lista " & iLP.ToString & " vo org." & MojPopis.Sifra_OE)
                Return True
            End If
        End With
        Return False
    End Function

    ''' <summary>
    ''' Collects rows whose Popis2 is nonzero, growing the array 100 slots at a time and trimming it
    ''' at the end. Example: 150 nonzero rows grow it to 200 slots, then trim it to 150.
    ''' </summary>
    Private Sub NapolniLPopis(tblPopis1 As DataTable, ByRef ArtLPopis() As LPopis)
        ' Preku tblPopis1 ja popolnuva LPopis. Pri toa Kolicina <> 0

        Dim salokS As String '       popis sifra artikal
        Dim salokD As Decimal '      popis kolicina
        Dim br, iArt, iTekIndex, iMaxIndex As Integer
        Dim dr As DataRow
        Dim ArtStrKvo As Integer = 100

        If tblPopis1 Is Nothing Then Exit Sub
        iTekIndex = -1
        iMaxIndex = ArtStrKvo - 1
        ReDim ArtLPopis(iMaxIndex)
        br = tblPopis1.Rows.Count

        For iArt = 0 To br - 1
            dr = tblPopis1.Rows(iArt)
            salokD = ObjVoDec(dr("Popis2"))
            salokS = ObjVoStr(dr("Sifra_Art"))
            If salokD <> 0 Then

                iTekIndex += 1
                If iTekIndex > iMaxIndex Then
                    iMaxIndex += ArtStrKvo
                    ReDim Preserve ArtLPopis(iMaxIndex)
                End If
                With ArtLPopis(iTekIndex)
                    .Sifra_Art = salokS

                    ' Vo ovoj slucaj so zadoljuvanje 
                    .Kolicina = salokD
                    .KontrSer = ""

                End With
            End If
        Next

        ' With no nonzero rows iTekIndex is still -1, so this leaves a zero-length array.
        ReDim Preserve ArtLPopis(iTekIndex)
    End Sub

    ''' <summary>
    ''' The red background stays until CistoKnizi resets it to white at the start of the next run.
    ''' </summary>
    Private Sub Neuspeh(wPor As String)
        With TekstPoraki
            .BackColor = Color.Red
            .ForeColor = Color.Black
            .Text &= wPor & vbCrLf
        End With
    End Sub

    Private Sub ZacuvajPLista(MojLPopis As BazaLPopis)

        Dim GrEq As Greski

        ' A sheet that is not saved raises, so ZacuvajPopisnaLista reports it and undoes the other.
        If Not MojLPopis.Zacuvaj(GrEq) Then Throw New Exception("Ne e zacuvana popisna lista " & MojLPopis.BrojLista.ToString & " vo org." & MojLPopis.Sifra_OE & " " & GrEq.Poraka)
        With TekstPoraki
            .Text &= "Zacuvana popisna lista " & MojLPopis.BrojLista.ToString & " vo org." & MojLPopis.Sifra_OE & vbCrLf
        End With
    End Sub

    Private Function CistoKnizi() As Boolean

        ' Both unit codes must be entered before any database work starts.
        If txtSifOE.Text.Trim = "" Then
            TekstPoraki.Text = resTek.GetStrRob("nevneseno") & " " & resTek.GetStrRob("p-OE")
            Return False
        End If

        If txtVtora.Text.Trim = "" Then
            TekstPoraki.Text = resTek.GetStrRob("nevneseno") & " " & resTek.GetStrRob("raspr-vo-org")
            Return False
        End If

        TekstPoraki.Text = ""
        TekstPoraki.BackColor = Color.White
        TekstPoraki.ForeColor = Color.Black


        Dim PopisOE, PopisNovaOE As New BazaPopis
        Dim dsPopis1, dsPopis2 As DataSet
        Dim dsZaliha1, dsZaliha2 As DataSet

        Try

            If ProvPopis(PopisOE, txtDatum.Value, txtSifOE.Text) = False Then Return False
            If ProvPopis(PopisNovaOE, txtDatum.Value, txtVtora.Text) = False Then Return False

            dsPopis1 = New DataSet
            If Not ZemiPopis(PopisOE, dsPopis1, True) Then Return False
            dsPopis2 = New DataSet
            If Not ZemiPopis(PopisNovaOE, dsPopis2, False) Then Return False
            ' The second unit must have no count lines yet, since this run creates them all.
            If dsPopis2.Tables(0).Rows.Count > 0 Then
                Neuspeh("Veke ima popisni listi vo " & txtVtora.Text)
                Return False
            End If
            ' Prv zema ja Zalihata (bez popis) na posakuvanata OE, potoa na vtorata OE
            dsZaliha1 = New DataSet
            If ZemiZaliha(PopisOE, dsZaliha1) = False Then Return False
            dsZaliha2 = New DataSet
            If ZemiZaliha(PopisNovaOE, dsZaliha2) = False Then Return False
            ' Raspredeli runs only after both stock reads succeed, because it looks up articles in
            ' both stock tables.
            If Raspredeli(dsPopis1, dsZaliha1, dsZaliha2) = False Then Return False
            If ZacuvajPopisnaLista(PopisOE, PopisNovaOE, dsPopis1) = False Then Return False
        Catch ex As Exception
            Neuspeh(resTek.GetStrRob("neuspesno") & vbCrLf & ex.Message)
            Return False
        End Try
        Return True
    End Function

End Class
