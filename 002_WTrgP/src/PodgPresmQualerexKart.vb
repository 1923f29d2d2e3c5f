''' <summary>
''' A form that collects filters for calculating interest per customer or supplier card and then
''' saves and prints the resulting lists. NacrtajEkran lays out the controls and DrugoLoad sets
''' their defaults. IzvrsiPrikaz runs sp_Specif_ZaKLista with those filters and buffers every
''' returned row. It splits the rows into runs of consecutive rows sharing a partner code and saves
''' each run as a new list through VnesiKLista. It then prints every list that saved successfully
''' with IzvMater.PecKLista. The event handlers keep the two organisational-unit filters exclusive
''' and show or hide the calculation-date and currency fields to match the options chosen.
''' </summary>
Public Class PodgPresmQualerexKart
    Inherits PodgOpst

    ''' <summary>
    ''' Holds one row read from the stored procedure; IzvrsiPrikaz later copies these fields one by
    ''' one into KLista entries for the matching partner.
    ''' </summary>
    Private Structure StavZaKLista
        Dim Sifra_kup As String
        Dim BrojFak As String
        Dim DatFak As DateTime
        Dim Rok As Integer
        Dim DatDosp As DateTime
        Dim DatUpl As DateTime
        Dim Iznos As Decimal
        Dim Ekster As String
        Dim AnIDF As Integer
        Dim AnIDU As Integer
    End Structure

    ''' <summary>
    ''' The base constructor receives an empty first argument plus AktMoznost, and
    ''' InitializeComponent runs only after the base has been built.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()
    End Sub

#Region "SpecifMaskaPresmetkaKK"

    Protected Overrides Function ImeIzvestaj() As String
        Return "PRESMETKA NA KAMATA PO KARTICI"
    End Function

    Protected Overrides Function ImeInterno() As String

        ' Unlike ImeIzvestaj, this name is not fixed: it changes with the value of ImeNaUserot.
        Return ImeNaUserot & "PresmQualerexPoKart"
    End Function

    ''' <summary>
    ''' Builds the left panel first (two radio groups, then the filter fields) and then the right
    ''' panel (list text, foreign-currency checkbox, currency). DefContainer is called last to
    ''' finish the layout.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kart_art", 380, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovGroupRadio(grboxKupDob, pnlLev, "prazen")
        DodPoleRadio("m-kupuvac", optKup)
        DodPoleRadio("m-dobavuvac", optDob)
        ZavrsiGroupRadio(190)
        NovGroupRadio(grboxOpt, pnlLev, "p-prik")
        DodPoleRadio("p-delplateni", optDelumno)
        DodPoleRadio("p-neplatdelplateni", optNeplatIDelumno)
        DodPoleRadio("p-plateni", optPlateni)
        DodPoleRadio("p-neplateni", optNeplateni)
        DodPoleRadio("site", optSite)
        ZavrsiGroupRadio(190)
        ' Lifts the payment-status group 5 pixels after ZavrsiGroupRadio has placed it.
        grboxOpt.Top = grboxOpt.Top - 5
        NovBezGroup()
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("p-kom_od", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPoleOpisMe("p-kom_do", 6, lblKomintDo, txtKomintDo, lblImeKomintDo, 10)
        DodPoleOpisMe("m-kto", 8, lblKonto, txtKonto, lblImeKonto, 10)
        DodPoleMe("mp-Datum_dok", 8, lblOd, txtOd)
        ' txtDo goes on the same row as txtOd and shares lblOd, so the two boxes read as a from–to
        ' document date range.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("p-datkam", 8, lblDatQualerex, txtDatQualerex)
        DodPoleMe("p-zgol", 5, lblZgol, txtZgol)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        NovBezGroup()
        DodPoleMe("p-qualerex_lista", 6, lblBrQualerexLista, txtBrQualerexLista)
        DodPoleMe("prazen", 10, lblDaliDevizno, chkDaliDevizno)
        DodPoleOpisMe("m-val", 6, lblValuta, txtValuta, lblImeValuta, 10)
        ZavrsiNovBezGroup()
        DefContainer()

    End Sub

    ''' <summary>
    ''' Defaults are customers and partially paid, a surcharge of 10, and a from date taken from
    ''' PrvDatumGod(Now). The currency fields stay hidden until chkDaliDevizno is checked.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        ActiveControl = optKup
        txtOd.Value = PrvDatumGod(Now)
        optKup.Checked = True
        optDelumno.Checked = True
        IminjataPostavi()
        txtZgol.Text = "10"
        chkDaliDevizno.Text = resTek.GetStrRob("a-dalidev")
        txtValuta.Visible = False
        lblValuta.Visible = False
        lblImeValuta.Visible = False
    End Sub

    ''' <summary>
    ''' Gives short Name values to the filter controls. optNeplatIDelumno and optDob's group partner
    ''' controls outside this list keep the names they already had.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtKomint.Name = "tKomint"
        txtKomintDo.Name = "tKomintDo"
        optKup.Name = "oKup"
        optDob.Name = "oDob"
        optDelumno.Name = "oDelumno"
        optPlateni.Name = "oPlateni"
        optNeplateni.Name = "oNeplateni"
        optSite.Name = "oSite"
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = optKup
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 650
    End Function

    ''' <summary>
    ''' Reads the filters, loads all matching rows into StavZaK, saves one list per run of
    ''' same-partner rows, then prints the saved lists in the order they were saved.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Const Vistinito As Boolean = True
        ' Foreign-currency mode needs a currency code, so the method returns before any database
        ' work when the code is blank.
        If chkDaliDevizno.Checked AndAlso txtValuta.Text.Trim = "" Then
            Msg.Por("vnesi-val")
            Return
        End If
        Dim KoiFri As String
        ' Za is sent as @Sifra_Za: "1" when customers are chosen and "2" when suppliers are.
        Dim Za As String = "1"
        Dim CmdTrans As New SqlClient.SqlCommand
        Dim rdrBaza As SqlClient.SqlDataReader
        Dim b As String = ""
        Dim BaraSe As Integer = 300
        Dim BrStav As Integer = -1
        Dim k As Integer
        Dim l As Integer
        Dim StavKl As String = ""
        Dim StavSedTab As Integer = 100
        Dim StavSedBTab As Integer = 100
        Dim StavSedBSt As Integer = -1

        Dim StavZaK() As StavZaKLista
        Dim StavKListi() As KLista
        Dim StavSedStK As Integer = -1
        Dim StavSedTabBK() As Integer
        Dim Sifra_Oe As String = ""
        Dim Sifra_Ok As String = ""
        Dim Br_dok As String = ""
        If optDob.Checked = Vistinito Then Za = "2"
        ' KoiFri defaults to "D", which matches optDelumno. The other options map to P (paid), N
        ' (unpaid), S (all) and X (unpaid and partially paid).
        KoiFri = "D"

        If optPlateni.Checked = Vistinito Then
            KoiFri = "P"
        ElseIf optNeplateni.Checked = Vistinito Then
            KoiFri = "N"
        ElseIf optSite.Checked = Vistinito Then
            KoiFri = "S"
        ElseIf optNeplatIDelumno.Checked = Vistinito Then
            KoiFri = "X"
        End If

        With CmdTrans
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_Specif_ZaKLista"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Za", Za))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", txtOd.Value))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", txtDo.Value))
            ' "All" and "paid" hide txtDatQualerex, so the end document date is used as the calculation
            ' date for them.
            If optSite.Checked = Vistinito OrElse optPlateni.Checked = Vistinito Then
                .Parameters.Add(New SqlClient.SqlParameter("@DatumPresm", txtDo.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@DatumPresm", txtDatQualerex.Value))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@KoiFri", KoiFri))
            ' Empty filter boxes are sent as DBNull. The test is against "" without trimming, so
            ' text made only of spaces is sent as it stands.
            If txtKonto.Text = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiKta", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiKta", txtKonto.Text))
            End If

            If txtKomint.Text = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", txtKomint.Text))
            End If

            If txtKomintDo.Text = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", txtKomintDo.Text))
            End If

            If txtOrgEd.Text = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", txtOrgEd.Text))
            End If

            If txtGOrgEd.Text = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Oe", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Oe", txtGOrgEd.Text))
            End If

            ' @DaliDev and @SImeVal are only added when the checkbox is ticked; in the other case
            ' the command carries neither parameter.
            If chkDaliDevizno.Checked = True Then
                .Parameters.Add(New SqlClient.SqlParameter("@DaliDev", "D"))
                .Parameters.Add(New SqlClient.SqlParameter("@SImeVal", txtValuta.Text.Trim))
            End If

        End With

        rdrBaza = CmdTrans.ExecuteReader
        Try

        StavSedTab = BaraSe
        StavSedBSt = -1
        ' The buffer starts with an upper bound of 300 and grows by 100 whenever the next index
        ' passes it. For example, the row at index 301 raises the bound to 400.
        ReDim StavZaK(StavSedTab)

        With rdrBaza
            Do While .Read

                StavSedBSt = StavSedBSt + 1

                If StavSedBSt > StavSedTab Then
                    StavSedTab = StavSedTab + 100
                    ReDim Preserve StavZaK(StavSedTab)
                End If

                ' These three columns are not stored directly; UnvFormat.OeDokBroj combines them
                ' into BrojFak. Convert.ToString turns DBNull into an empty string.
                Sifra_Oe = Convert.ToString(.Item("Sifra_OE"))
                Sifra_Ok = Convert.ToString(.Item("Sifra_Dok"))
                Br_dok = Convert.ToString(.Item("Broj_Dok"))

                StavZaK(StavSedBSt).Sifra_kup = Convert.ToString(.Item("Sifra_kup"))
                StavZaK(StavSedBSt).AnIDF = Konv.ObjVoInt(.Item("AnIDF"))
                StavZaK(StavSedBSt).AnIDU = Konv.ObjVoInt(.Item("AnIDU"))
                StavZaK(StavSedBSt).BrojFak = UnvFormat.OeDokBroj(Sifra_Oe, Sifra_Ok, Br_dok)
                StavZaK(StavSedBSt).Ekster = Konv.ObjVoStr(.Item("BrojDok"))
                StavZaK(StavSedBSt).Iznos = Convert.ToDecimal(.Item("IznosZatv"))
                StavZaK(StavSedBSt).DatFak = Convert.ToDateTime(.Item("Datum_Dok"))
                StavZaK(StavSedBSt).Rok = Konv.ObjVoInt(.Item("Rok"))
                StavZaK(StavSedBSt).DatDosp = Convert.ToDateTime(.Item("Datum_Dosp"))
                StavZaK(StavSedBSt).DatUpl = Convert.ToDateTime(.Item("DatumZatv"))
            Loop
            .Close()
        End With
        Finally
            rdrBaza.Close()
            CmdTrans.Dispose()
        End Try

        ' Trims the buffer to the rows actually read. With no rows StavSedBSt is still -1, so the
        ' array becomes empty and the grouping loop never runs.
        StavSedTab = StavSedBSt
        ReDim Preserve StavZaK(StavSedTab)
        StavSedStK = -1
        StavSedBTab = 100
        ReDim StavSedTabBK(StavSedBTab)
        StavKl = ""
        b = ""

        BrStav = -1

        ' Grouping only compares each row with the one before it. A partner code that shows up
        ' again after a different code starts a second, separate list.
        For l = 0 To StavSedTab
            b = StavZaK(l).Sifra_kup
            ' StavKl starts out empty, so on the first row BrStav is -1 and nothing is saved; only
            ' a fresh array is created for the group.
            If StavKl <> b Then
                If BrStav > -1 Then
                    StavSedBSt = BrStav
                    ReDim Preserve StavKListi(StavSedBSt)
                    Dim BrKLS As Integer = 0
                    ' VnesiKLista sets BrKLS through ByRef. Only numbers from saves that succeeded
                    ' are appended to StavSedTabBK, whose bound grows by 100.
                    If VnesiKLista(BrKLS, StavKListi, StavKl) Then
                        StavSedStK = StavSedStK + 1
                        If StavSedStK > StavSedBTab Then
                            StavSedBTab = StavSedBTab + 100
                            ReDim Preserve StavSedTabBK(StavSedBTab)
                        End If
                        StavSedTabBK(StavSedStK) = BrKLS
                    End If
                End If
                ' Each new group starts with 101 slots, and the bound grows by 50 when a group
                ' goes past it.
                BrStav = -1
                StavSedBSt = 100
                ReDim StavKListi(StavSedBSt)
                StavKl = b
            End If
            BrStav = BrStav + 1
            If BrStav > StavSedBSt Then
                StavSedBSt = StavSedBSt + 50
                ReDim Preserve StavKListi(StavSedBSt)
            End If
            StavKListi(BrStav).AnIDF = StavZaK(l).AnIDF
            StavKListi(BrStav).AnIDU = StavZaK(l).AnIDU
            StavKListi(BrStav).BrojFak = StavZaK(l).BrojFak
            StavKListi(BrStav).Ekster = StavZaK(l).Ekster
            StavKListi(BrStav).Iznos = StavZaK(l).Iznos
            StavKListi(BrStav).DatFak = StavZaK(l).DatFak
            StavKListi(BrStav).Rok = StavZaK(l).Rok
            StavKListi(BrStav).DatDosp = StavZaK(l).DatDosp
            StavKListi(BrStav).DatUpl = StavZaK(l).DatUpl
        Next

        ' The loop saves a group only when the code changes, so the last group is still pending
        ' here and is saved the same way.
        If BrStav > -1 Then
            StavSedBSt = BrStav
            ReDim Preserve StavKListi(StavSedBSt)

            Dim BrKLS1 As Integer = 0
            If VnesiKLista(BrKLS1, StavKListi, StavKl) Then
                StavSedStK = StavSedStK + 1
                If StavSedStK > StavSedBTab Then
                    StavSedBTab = StavSedBTab + 100
                    ReDim Preserve StavSedTabBK(StavSedBTab)
                End If
                StavSedTabBK(StavSedStK) = BrKLS1
            End If
        End If
        ' StavKl is reused here to hold the list text that is passed to every print call.
        StavKl = txtBrQualerexLista.Text.Trim


        ' Trims the list of saved numbers to its real size. If no list was saved the upper bound
        ' is -1 and nothing gets printed.
        StavSedBSt = StavSedStK
        ReDim Preserve StavSedTabBK(StavSedBSt)

        For k = 0 To StavSedBSt
            ' Each saved list is printed once, in the order it was saved, with the same surcharge
            ' and the same text from txtBrQualerexLista.
            IzvMater.PecKLista(KadeIzv, StavSedTabBK(k), Konv.ObjVoDec(txtZgol.Text), StavKl)
        Next

    End Sub

    ''' <summary>
    ''' BrojKLista is set from BazaKLista.SledenBroj before the state check, so the caller receives
    ''' a number even when the save is skipped. The result is Zacuvaj's result only when the object
    ''' is DefiniranNov; in any other state a message names the partner and False is returned.
    ''' </summary>
    Private Function VnesiKLista(ByRef BrojKLista As Integer, ByVal StavKlista() As KLista, ByVal Sifra_Kup As String) As Boolean
        Dim gres As Greski
        Dim BazaKLis As New BazaKLista
        BrojKLista = BazaKLista.SledenBroj
        BazaKLis.BrojQualerexLista = BrojKLista
        BazaKLis.Sifra_Kup = Sifra_Kup
        If BazaKLis.SostObj = SostDataObj.DefiniranNov Then
            BazaKLis.StavkiKLista = StavKlista
            Return BazaKLis.Zacuvaj(gres)
        Else
            MessageBox.Show("Ne e vnesena kamata za " & Sifra_Kup)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Together with the handler below, this leaves at most one of the organisational unit and unit
    ''' group filled in after validation.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub

    Private Sub optPlateni_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPlateni.CheckedChanged
        Const Vistinito As Boolean = True
        If optPlateni.Checked = Vistinito Then
            lblDatQualerex.Visible = False
            txtDatQualerex.Visible = False
        Else
            lblDatQualerex.Visible = True
            txtDatQualerex.Visible = True
        End If
    End Sub

    Private Sub optSite_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optSite.CheckedChanged
        Const Vistinito As Boolean = True
        If optSite.Checked = Vistinito Then
            lblDatQualerex.Visible = False
            txtDatQualerex.Visible = False
        Else
            lblDatQualerex.Visible = True
            txtDatQualerex.Visible = True
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Returns five menu keys, in a fixed order, for the left-hand menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Meni(4) As String
        Meni(0) = "a-kstapki"
        Meni(1) = "a-klistad"
        Meni(2) = "a-klpokart"
        Meni(3) = "a-pecklisti"
        Meni(4) = "a-anal_kamlisti"
        DefMeniLevo = Meni
    End Function


    ''' <summary>
    ''' Shows the three currency controls only while the checkbox is ticked. This matches DrugoLoad
    ''' hiding them at start and the check in IzvrsiPrikaz that a currency code is filled in.
    ''' </summary>
    Private Sub chkDaliDevizno_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDaliDevizno.CheckedChanged
        If chkDaliDevizno.Checked = True Then
            txtValuta.Visible = True
            lblValuta.Visible = True
            lblImeValuta.Visible = True
        Else
            txtValuta.Visible = False
            lblValuta.Visible = False
            lblImeValuta.Visible = False
        End If
    End Sub
End Class
